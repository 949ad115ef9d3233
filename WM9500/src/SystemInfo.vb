Option Compare Text

Imports System.IO

''' <summary>
''' Settings from SystemInfo.cnf: the hardware models, the working folders and the display colours.
''' The file has the layout of ApplicationInfo.cnf: [Section] headers, "Item, Value, Comment" lines,
''' and blank lines and lines starting with # are ignored.
''' </summary>
Public Class SystemInfo
    Public Const FileName As String = "SystemInfo.cnf"
    ''' <summary>
    ''' The folder that holds SystemInfo.cnf, which Path can replace so that Read and Write use the
    ''' copy in another folder.
    ''' </summary>
    Private PathValue As String = ApplicationInfo.SystemFolder

    ''' <summary>
    ''' These defaults stay in force for any item the file lacks or gives an empty value, because
    ''' ReadFile skips such lines.
    ''' </summary>
    Public Property SensorModel As String = "MotiveTracker32"
    Public Property TesterModel As String = ""
    Public Property TesterPort As String = ""
    Public Property VisaResourceSa As String = ""

    Public Property FolderData As String = IO.Path.Combine(ApplicationInfo.DocFolder, "Data")
    Public Property FolderCond As String = IO.Path.Combine(ApplicationInfo.DocFolder, "Condition")
    Public Property FolderTemp As String = IO.Path.Combine(ApplicationInfo.DocFolder, "Temp")
    Public Property FolderTTPf As String = IO.Path.Combine(ApplicationInfo.DocFolder, "TTProject")

    ' Fields, because FormConfig.GetColor sets them ByRef.
    Public ColorGrid As Color = Color.Gray
    Public ColorMarker As Color = Color.Red
    Public ColorTargetOn As Color = Color.Lime
    Public ColorTargetOff As Color = Color.Red
    Public WidthGrid As Integer = 1
    Public WidthTarget As Integer = 3

    Public Property Path As String
        Get
            Return PathValue
        End Get
        Set(ByVal value As String)
            PathValue = value
        End Set
    End Property

    Public ReadOnly Property FileFullName As String
        Get
            ' Joined with a backslash instead of IO.Path.Combine, so a PathValue that already ends
            ' in a backslash gives a doubled one.
            Return String.Format("{0}\{1}", PathValue, FileName)
        End Get
    End Property

    ''' <summary>
    ''' 0 when model is the tester model of this system, otherwise -1.
    ''' </summary>
    Default Public ReadOnly Property ModelMode(ByVal model As String) As Integer
        Get
            ' Option Compare Text makes this comparison ignore case, so "abc" matches a
            ' TesterModel of "ABC"; an empty model matches the empty default.
            Return If(model = TesterModel, 0, -1)
        End Get
    End Property

    Public Sub CopyFrom(ByVal Info As SystemInfo)
        ' The path is copied as well, so Read and Write on the copy use the same file; colours and
        ' widths are value types and copy outright.
        PathValue = Info.PathValue
        SensorModel = Info.SensorModel
        TesterModel = Info.TesterModel
        TesterPort = Info.TesterPort
        VisaResourceSa = Info.VisaResourceSa
        FolderData = Info.FolderData
        FolderCond = Info.FolderCond
        FolderTemp = Info.FolderTemp
        FolderTTPf = Info.FolderTTPf
        ColorGrid = Info.ColorGrid
        ColorMarker = Info.ColorMarker
        ColorTargetOn = Info.ColorTargetOn
        ColorTargetOff = Info.ColorTargetOff
        WidthGrid = Info.WidthGrid
        WidthTarget = Info.WidthTarget
    End Sub

    ''' <summary>
    ''' Reads FileFullName. Returns 0 on success, otherwise Err.Number with the message in ErrMsg.
    ''' </summary>
    Public Function Read(Optional ByRef ErrMsg As String = "") As Integer
        Return ReadFile(FileFullName, ErrMsg)
    End Function

    ''' <summary>
    ''' Reads the given file. Items missing from it, or with an empty value, keep their values;
    ''' a value that fails to parse stops reading at that line.
    ''' </summary>
    Public Function ReadFile(ByVal FilePath As String, Optional ByRef ErrMsg As String = "") As Integer
        Dim RetVal As Integer = 0
        Dim SR As StreamReader = Nothing
        Try
            Dim CurSection As String = ""
            ' Write uses the same encoding, so folder names with non-ASCII characters read back as
            ' they were written.
            SR = New StreamReader(FilePath, System.Text.Encoding.Default)
            While True
                Dim LineStr As String = SR.ReadLine
                If LineStr Is Nothing Then Exit While
                LineStr = LineStr.Trim
                If LineStr.Length = 0 Then Continue While
                If LineStr.StartsWith("#") Then Continue While
                ' A line such as "[Folder]" sets the section for every line after it until the
                ' next header; lines under an unknown section are read but match nothing.
                If LineStr.StartsWith("[") And LineStr.EndsWith("]") Then
                    CurSection = LineStr.Substring(1, LineStr.Length - 2)
                    Continue While
                End If
                ' At least three fields are needed: "TesterPort, COM3" splits into two and is
                ' skipped, which is why Write always adds an empty third field; a value holding a
                ' comma is cut at that comma.
                Dim FieldStr() As String = LineStr.Split(","c)
                If FieldStr.GetUpperBound(0) < 2 Then Continue While
                Dim Item As String = FieldStr(0).Trim
                Dim Val As String = FieldStr(1).Trim
                If Val = "" Then Continue While
                ' String.CompareTo is culture-based and case-sensitive and is not affected by
                ' Option Compare Text, so "[hardware]" is not matched, while the Select Case on
                ' Item below does ignore case.
                If CurSection.CompareTo("Hardware") = 0 Then
                    Select Case Item
                        Case "SensorModel" : SensorModel = Val
                        Case "TesterModel" : TesterModel = Val
                        Case "TesterPort" : TesterPort = Val
                        Case "VisaResourceSa" : VisaResourceSa = Val
                    End Select
                End If
                If CurSection.CompareTo("Folder") = 0 Then
                    Select Case Item
                        Case "FolderData" : FolderData = Val
                        Case "FolderCond" : FolderCond = Val
                        Case "FolderTemp" : FolderTemp = Val
                        Case "FolderTTPf" : FolderTTPf = Val
                    End Select
                End If
                If CurSection.CompareTo("Indication") = 0 Then
                    Select Case Item
                        ' FromHtml reads the "#RRGGBB" or colour-name form that ToHtml writes; a
                        ' value it cannot parse, like a bad width for Integer.Parse, throws and
                        ' ends reading at that line.
                        Case "ColorGrid" : ColorGrid = ColorTranslator.FromHtml(Val)
                        Case "ColorMarker" : ColorMarker = ColorTranslator.FromHtml(Val)
                        Case "ColorTargetOn" : ColorTargetOn = ColorTranslator.FromHtml(Val)
                        Case "ColorTargetOff" : ColorTargetOff = ColorTranslator.FromHtml(Val)
                        Case "WidthGrid" : WidthGrid = Integer.Parse(Val)
                        Case "WidthTarget" : WidthTarget = Integer.Parse(Val)
                    End Select
                End If
            End While
        Catch ex As Exception
            ErrMsg = ex.Message
            ' Items read before the failing line keep their new values, because nothing is rolled
            ' back; the caller gets a nonzero code and the exception text.
            RetVal = Err.Number
        Finally
            ' Closing in Finally releases the file even when a parse fails partway through.
            If SR IsNot Nothing Then SR.Close()
        End Try
        Return RetVal
    End Function

    ''' <summary>
    ''' Overwrites FileFullName. Returns 0 on success, otherwise Err.Number after a message box.
    ''' </summary>
    Public Function Write() As Integer
        Dim RetVal As Integer = 0
        Dim SW As StreamWriter = Nothing
        Try
            ' False overwrites the file rather than appending; the sections and the three-field
            ' lines below are in the layout that ReadFile expects.
            SW = New StreamWriter(FileFullName, False, System.Text.Encoding.Default)
            SW.WriteLine("# SystemInfo")
            SW.WriteLine("[Hardware]")
            SW.WriteLine("{0}, {1}, {2}", "SensorModel", SensorModel, "")
            SW.WriteLine("{0}, {1}, {2}", "TesterModel", TesterModel, "")
            SW.WriteLine("{0}, {1}, {2}", "TesterPort", TesterPort, "")
            SW.WriteLine("{0}, {1}, {2}", "VisaResourceSa", VisaResourceSa, "")
            SW.WriteLine()
            SW.WriteLine("[Folder]")
            SW.WriteLine("{0}, {1}, {2}", "FolderData", FolderData, "")
            SW.WriteLine("{0}, {1}, {2}", "FolderCond", FolderCond, "")
            SW.WriteLine("{0}, {1}, {2}", "FolderTemp", FolderTemp, "")
            SW.WriteLine("{0}, {1}, {2}", "FolderTTPf", FolderTTPf, "")
            SW.WriteLine()
            SW.WriteLine("[Indication]")
            SW.WriteLine("{0}, {1}, {2}", "ColorGrid", ColorTranslator.ToHtml(ColorGrid), "")
            SW.WriteLine("{0}, {1}, {2}", "ColorMarker", ColorTranslator.ToHtml(ColorMarker), "")
            SW.WriteLine("{0}, {1}, {2}", "ColorTargetOn", ColorTranslator.ToHtml(ColorTargetOn), "")
            SW.WriteLine("{0}, {1}, {2}", "ColorTargetOff", ColorTranslator.ToHtml(ColorTargetOff), "")
            SW.WriteLine("{0}, {1}, {2}", "WidthGrid", WidthGrid, "")
            SW.WriteLine("{0}, {1}, {2}", "WidthTarget", WidthTarget, "")
        Catch ex As Exception
            RetVal = Err.Number
            ' Unlike ReadFile, this method reports the failure itself, with a message box that
            ' names the file, and returns only the code.
            MsgBox(String.Format(My.Resources.ResourceCommon.MsgSystemInfo1, FileFullName) & vbCrLf & ex.Message, MsgBoxStyle.Exclamation)
        Finally
            If SW IsNot Nothing Then SW.Close()
        End Try
        Return RetVal
    End Function

    ''' <summary>
    ''' Creates the four working folders where missing. Returns the number that could not be made.
    ''' </summary>
    Public Function CheckCreateFolder() As Integer
        Dim ErrCount As Integer = 0
        For Each Folder As String In {FolderData, FolderCond, FolderTemp, FolderTTPf}
            ' A nonzero result counts as one failure, and the loop goes on so that every folder is
            ' still tried; 0 means no call reported a failure.
            If FileEx.CreateFolder(Folder, False) <> 0 Then ErrCount += 1
        Next
        Return ErrCount
    End Function
End Class
