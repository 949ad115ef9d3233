' Holds the program's file-name constants and ApplicationInfo, which keeps folder locations and
' startup settings loaded from a sectioned, comma-separated cnf file. Read resets some defaults,
' then walks the file line by line. It tracks the current [section] and routes each
' Item,Value,Comment line to a property or to DestinationSetting. GetValue instead pulls a single
' value straight from the file in SystemFolder, and CopyFrom duplicates one loaded instance into
' another. Option Compare Text makes = and Select Case comparisons here case-insensitive, while
' String methods such as CompareTo, StartsWith and Contains stay case-sensitive.
Option Compare Text

Public Class FileName
    Public Const TagInfo_csv As String = "TagInfo.csv"
    Public Const ConditionInfo_csv As String = "ConditionInfo.csv"
    Public Const DataLog_csv As String = "DataLog.csv"
    Public Const SepcLine As String = "SpecLine.csv"
End Class


Public Class ApplicationInfo

    ''' <summary>
    ''' Shared paths are computed once, when the type is first used. DocFolder is WM9500 under the
    ''' user's Documents folder, and SystemFolder inside it is both the default for Path and the
    ''' only folder GetValue reads.
    ''' </summary>
    Public Shared DocFolder As String = System.IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.Personal), "WM9500")
    Public Shared SystemFolder As String = System.IO.Path.Combine(DocFolder, "System")
    ''' <summary>
    ''' Parent directory of the running executable.
    ''' </summary>
    Public Shared ExecFolder As String = System.IO.Directory.GetParent(Application.ExecutablePath).ToString
    Public Shared ExecSystemFolder As String = System.IO.Path.Combine(ExecFolder, "System")
    Public Shared ProgFileFolder As String = System.Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)


    ''' <summary>
    ''' Inside ApplicationInfo this constant shadows the FileName class, so the name here always
    ''' means ApplicationInfo.cnf.
    ''' </summary>
    Public Const FileName As String = "ApplicationInfo.cnf"
    ''' <summary>
    ''' Default folder for Read; setting Path redirects it.
    ''' </summary>
    Private PathValue As String = SystemFolder

    Public Sub New()
    End Sub

    Public Property LiveTester As Boolean = False
    Public Property LiveSa As Boolean = True
    Public Property LiveDio As Boolean = True
    Public Property LiveWebCamera As Boolean = True
    Public Property LiveStereoCamera As Boolean = True
    Public Property ViewerMode As Boolean = False

    Public Property WakeupWithClearTag As Boolean = True

    ''' <summary>
    ''' Read maps unrecognized text to No, not to this Confirm default.
    ''' </summary>
    Public Property OpenWithInitSa As YesNoState = YesNoState.Confirm
    Public Property ExecuteWithInitSa As Boolean = False
    Public Property QueryErrorSa As Boolean = False

    Public Property CalibrationPoints As Integer = 2

    Public Property Language As String = ""

    Public Shared Property SupportInstSA As Boolean = True

    Public Enum YesNoState
        Yes
        No
        Confirm
        NoOpen
    End Enum

    Public Property SizeAdjust_x As Integer = 0
    Public Property SizeAdjust_y As Integer = 0
    Public Property DispYdirction As Boolean = True
    Public Property ExtMapImageFlag As Boolean = True
    Public Property CalinfoVal_min As Double = 0.1
    Public Property CalinfoVal_max As Double = 30
    Public Property FullScreen As Boolean = False
    Public Property HdRemain As Double = 0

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
            ' Joined with a literal backslash, e.g. a PathValue ending in WM9500\System gives
            ' WM9500\System\ApplicationInfo.cnf.
            Return String.Format("{0}\{1}", PathValue, FileName)
        End Get
    End Property

    ''' <summary>
    ''' Only the five Live flags are reset, all to True, so LiveTester ends up different from its
    ''' initializer. Every other setting keeps its prior value when the file leaves it out.
    ''' </summary>
    Public Sub SetDefault()
        Me.LiveTester = True
        Me.LiveSa = True
        Me.LiveDio = True
        Me.LiveWebCamera = True
        Me.LiveStereoCamera = True
    End Sub

    ''' <summary>
    ''' Copies PathValue and every instance setting. Shared members and the values Read stores in
    ''' DestinationSetting belong to no instance and are not copied.
    ''' </summary>
    Public Sub CopyFrom(Info As ApplicationInfo)
        PathValue = Info.PathValue
        LiveTester = Info.LiveTester
        LiveSa = Info.LiveSa
        LiveDio = Info.LiveDio
        LiveWebCamera = Info.LiveWebCamera
        LiveStereoCamera = Info.LiveStereoCamera

        ViewerMode = Info.ViewerMode
        WakeupWithClearTag = Info.WakeupWithClearTag

        OpenWithInitSa = Info.OpenWithInitSa
        ExecuteWithInitSa = Info.ExecuteWithInitSa
        QueryErrorSa = Info.QueryErrorSa

        CalibrationPoints = Info.CalibrationPoints
        Language = Info.Language


        SizeAdjust_x = Info.SizeAdjust_x
        SizeAdjust_y = Info.SizeAdjust_y
        DispYdirction = Info.DispYdirction
        ExtMapImageFlag = Info.ExtMapImageFlag

        CalinfoVal_min = Info.CalinfoVal_min
        CalinfoVal_max = Info.CalinfoVal_max
        FullScreen = Info.FullScreen
        HdRemain = Info.HdRemain

    End Sub

    ''' <summary>
    ''' Returns 0 on success. Any exception, such as a missing file or a value rejected by
    ''' Boolean.Parse, Integer.Parse or Double.Parse, ends the read at that line. Values already
    ''' assigned are kept, the message is shown if DispError is set, and the Err number is returned.
    ''' </summary>
    Public Function Read(DispError As Boolean) As Integer
        Dim RetVal As Integer
        Dim SR As IO.StreamReader = Nothing

        Try
            SetDefault()
            Dim CurSection As String = ""
            ' Encoding.Default reads the file in the system's default code page.
            SR = New IO.StreamReader(FileFullName, System.Text.Encoding.Default)
            While True
                Dim LineStr As String = SR.ReadLine
                If LineStr Is Nothing Then Exit While
                LineStr = LineStr.Trim
                If LineStr.Length = 0 Then Continue While
                If LineStr.StartsWith("#") Then Continue While
                ' A trimmed line such as [LiveMode] sets the section for the lines that follow,
                ' until the next header.
                If LineStr.StartsWith("[") And LineStr.EndsWith("]") Then
                    CurSection = LineStr.Substring(1, LineStr.Length - 2)
                    Continue While
                End If
                Dim NextReadFlg As Boolean = True
                ' Data lines need at least three comma-separated fields: "SA,True,x" is read but
                ' "SA,True" is skipped, and values cannot contain commas.
                Dim FieldStr() As String = LineStr.Split(",")
                If FieldStr.GetUpperBound(0) < 2 Then NextReadFlg = False
                If NextReadFlg Then
                    Dim Item As String = FieldStr(0).Trim
                    Dim Val As String = FieldStr(1).Trim
                    Dim Comment As String = FieldStr(2).Trim
                    ' Section names go through CompareTo, which is case-sensitive, while items in
                    ' Select Case follow Option Compare Text, so "sa" still matches "SA".
                    If CurSection.CompareTo("LiveMode") = 0 Then
                        Select Case Item
                            Case "Tester"
                                Me.LiveTester = Boolean.Parse(Val)
                            Case "SA"
                                Me.LiveSa = Boolean.Parse(Val)
                            Case "DIO"
                                Me.LiveDio = Boolean.Parse(Val)
                            Case "WebCamera"
                                Me.LiveWebCamera = Boolean.Parse(Val)
                            Case "StereoCamera"
                                Me.LiveStereoCamera = Boolean.Parse(Val)
                            Case "ViewerMode"
                                Me.ViewerMode = Boolean.Parse(Val)
                        End Select
                    End If
                    If CurSection.CompareTo("ClearTag") = 0 Then
                        Select Case Item
                            Case "WakeupWithClearTags"
                                Me.WakeupWithClearTag = Boolean.Parse(Val)
                        End Select
                    End If
                    If CurSection.CompareTo("Measurement") = 0 Then
                        Select Case Item
                            Case "OpenWithInitSa"
                                ' Because of Option Compare Text, "yes" also matches; unrecognized
                                ' text falls back to No.
                                Select Case Val
                                    Case "Yes"
                                        Me.OpenWithInitSa = YesNoState.Yes
                                    Case "No"
                                        Me.OpenWithInitSa = YesNoState.No
                                    Case "Confirm"
                                        Me.OpenWithInitSa = YesNoState.Confirm
                                    Case "NoOpen"
                                        Me.OpenWithInitSa = YesNoState.NoOpen
                                    Case Else
                                        Me.OpenWithInitSa = YesNoState.No
                                End Select
                            Case "ExecuteWithInitSa"
                                Me.ExecuteWithInitSa = Boolean.Parse(Val)
                            Case "QueryErrorSa"
                                Me.QueryErrorSa = Boolean.Parse(Val)
                        End Select
                    End If
                    If CurSection.CompareTo("Calibration") = 0 Then
                        Select Case Item
                            Case "CalibrationPoints"
                                Me.CalibrationPoints = Integer.Parse(Val)

                        End Select
                    End If

                    If CurSection.CompareTo("Destination") = 0 Then
                        Select Case Item
                            Case "Language"
                                Me.Language = Val
                        End Select
                    End If

                    'Make6071
                    If CurSection.CompareTo("Special processing") = 0 Then
                        Select Case Item
                            Case "Disp3CutsArrowMode"
                                ' These settings go to DestinationSetting's members rather than to
                                ' this instance.
                                DestinationSetting.Disp3CutsArrowMode = Boolean.Parse(Val)
                            Case "EnableQuasiPeak"
                                DestinationSetting.EnableQuasiPeak = Boolean.Parse(Val)
                            Case "EnableSaAlignCmd"
                                DestinationSetting.EnableSaAlignCmd = Boolean.Parse(Val)
                                ' サイズ調整用Factor
                            Case "SizeAdjust_W"
                                ' The string converts implicitly to Integer; non-numeric text
                                ' throws and ends the read like the other parse errors.
                                SizeAdjust_x = Val
                            Case "SizeAdjust_H"
                                SizeAdjust_y = Val
                            Case "DispYdirction"
                                DispYdirction = Boolean.Parse(Val)
                            Case "ExtMapImageFlag"
                                ExtMapImageFlag = Boolean.Parse(Val)

                                'MgrNVNE v1.4.4.7 add --->
                            Case "CalinfoVal_min"
                                CalinfoVal_min = Double.Parse(Val)
                            Case "CalinfoVal_max"
                                CalinfoVal_max = Double.Parse(Val)
                                'MgrNVNE v1.4.4.7 add <---

                                'MgrMERGE2 v3.0.12 add --->
                            Case "FullScreen"
                                FullScreen = Boolean.Parse(Val)

                            Case "HdRemain"
                                HdRemain = Double.Parse(Val)
                                'MgrMERGE2 v3.0.12 add <---



                        End Select
                    End If
                End If

            End While

        Catch ex As Exception
            If DispError Then
                MsgBox(ex.Message, MsgBoxStyle.Exclamation)
            End If
            RetVal = Err.Number
        Finally
            ' Runs on every path, so the file is closed even after a parse error.
            If SR IsNot Nothing Then SR.Close()
        End Try
        Return RetVal
    End Function
    Private Function CheckSeria(Serial As String) As Boolean
        ' True when Serial holds any non-whitespace character.
        Return Serial.Trim <> ""
    End Function
    ''' <summary>
    ''' Always reads from SystemFolder and ignores Path. Any exception, whether from a missing file
    ''' or from a matching line with no comma, is swallowed and ends in DefValue, as does finding no
    ''' match.
    ''' </summary>
    Public Shared Function GetValue(Section As String, Item As String, Optional DefValue As String = "") As String
        Section = "[" + Section + "]"
        Dim Phase As Integer = 0
        Try

            For Each line In System.IO.File.ReadAllLines(System.IO.Path.Combine(ApplicationInfo.SystemFolder, FileName), System.Text.Encoding.Default)
                ' Phase 0 waits for a line equal to [Section] in full, untrimmed and
                ' case-insensitive. Phase 1 returns on the first later line containing Item
                ' anywhere in its text. Phase never goes back to 0, so the search continues into
                ' later sections.
                Select Case Phase
                    Case 0 'Switch to SectionPhase
                        If line = Section Then Phase = 1
                    Case 1 'Read Phase
                        If line.Contains(Item) Then
                            ' For a line "Language, en ,x" found in this phase,
                            ' GetValue("Destination", "Language") returns "en".
                            Return line.Split(",")(1).Trim
                        End If
                End Select
            Next
        Catch ex As Exception

        End Try
        Return DefValue
    End Function
End Class
