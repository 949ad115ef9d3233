' Stores eight text fields describing a tested unit, and saves or loads them as a "[Tag]" section
' of comma-separated lines. The file overloads of Write and Read open a stream and hand it to the
' stream overloads. They turn any exception into an Err.Number return, optionally shown in a
' message box. Read clears every field first, so keys missing from the input come back as empty
' strings. Key names and the "$(CrLf)" escape must match between Write and Read for a saved file
' to load back.
Option Compare Text
Option Strict Off
Option Explicit On

Public Class TagInfo
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Backing fields start as Nothing in a new instance; Clear and Read set them to empty strings
    ''' instead.
    ''' </summary>
    Private ModelValue As String
    Public Property Model() As String
        Get
            Return ModelValue
        End Get
        Set(ByVal Value As String)
            ModelValue = Value
        End Set
    End Property
    Private LotValue As String
    Public Property Lot() As String
        Get
            Return LotValue
        End Get
        Set(ByVal Value As String)
            LotValue = Value
        End Set
    End Property
    Private SerialValue As String
    Public Property Serial() As String
        Get
            Return SerialValue
        End Get
        Set(ByVal Value As String)
            SerialValue = Value
        End Set
    End Property
    Private CommentValue As String
    Public Property Comment() As String
        Get
            Return CommentValue
        End Get
        Set(ByVal Value As String)
            CommentValue = Value
        End Set
    End Property
    Private TestDateValue As String
    Public Property TestDate() As String
        Get
            Return TestDateValue
        End Get
        Set(ByVal Value As String)
            TestDateValue = Value
        End Set
    End Property
    Private TestOperatorValue As String
    Public Property TestOperator() As String
        Get
            Return TestOperatorValue
        End Get
        Set(ByVal Value As String)
            TestOperatorValue = Value
        End Set
    End Property
    Private TemperatureValue As String
    Public Property Temperature() As String
        Get
            Return TemperatureValue
        End Get
        Set(ByVal Value As String)
            TemperatureValue = Value
        End Set
    End Property
    Private HumidityValue As String
    Public Property Humidity() As String
        Get
            Return HumidityValue
        End Get
        Set(ByVal Value As String)
            HumidityValue = Value
        End Set
    End Property
    ''' <summary>
    ''' Empties every field; Read calls this first so values from an earlier load don't survive into
    ''' the next one.
    ''' </summary>
    Public Sub Clear()
        ModelValue = ""
        LotValue = ""
        SerialValue = ""
        CommentValue = ""
        TestDateValue = ""
        TestOperatorValue = ""
        TemperatureValue = ""
        HumidityValue = ""
    End Sub
    ''' <summary>
    ''' Copies each field from Value; a Nothing argument raises NullReferenceException before any
    ''' field changes.
    ''' </summary>
    Public Sub CopyFrom(Value As TagInfo)
        ModelValue = Value.ModelValue
        LotValue = Value.LotValue
        SerialValue = Value.SerialValue
        CommentValue = Value.CommentValue
        TestDateValue = Value.TestDateValue
        TestOperatorValue = Value.TestOperatorValue
        TemperatureValue = Value.TemperatureValue
        HumidityValue = Value.HumidityValue
    End Sub
    ''' <summary>
    ''' Returns 0 on success or the Err.Number of the caught exception; errors are silent unless
    ''' DispError is True.
    ''' </summary>
    Public Function Write(FileName As String, Optional DispError As Boolean = False) As Integer
        Dim Strm As System.IO.StreamWriter = Nothing
        Write = 0
        Try
            Strm = New System.IO.StreamWriter(FileName, False, System.Text.Encoding.Default)
            Write(Strm)
            ' Closing here flushes the text, and setting Strm to Nothing keeps Finally from
            ' closing it a second time. A failure before this point still gets the stream closed
            ' in Finally.
            Strm.Close()
            Strm = Nothing
        Catch ex As Exception
            Write = Err.Number
            If DispError Then MsgBox(ex.Message, MsgBoxStyle.Critical)
        Finally
            If Strm IsNot Nothing Then
                Strm.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' A Comment that is Nothing is written empty. Each line ends with an empty third field
    ''' because Read skips lines with fewer than three comma-separated parts. Read takes the last
    ''' part as the third field, so commas in a value are kept. The closing blank line ends the section for Read.
    ''' </summary>
    Public Sub Write(Strm As System.IO.StreamWriter)
        Strm.WriteLine("[Tag]")
        Strm.WriteLine("{0}, {1}, {2}", "Model           ", ModelValue, "")
        Strm.WriteLine("{0}, {1}, {2}", "Lot             ", LotValue, "")
        Strm.WriteLine("{0}, {1}, {2}", "Serial          ", SerialValue, "")
        ' Line breaks in the comment are escaped so the value stays on one line; a raw break could
        ' produce an empty line that stops Read early.
        Dim S As String = If(CommentValue, "").Replace(vbCrLf, "$(CrLf)")
        Strm.WriteLine("{0}, {1}, {2}", "Comment         ", S, "")
        Strm.WriteLine("{0}, {1}, {2}", "Date            ", TestDateValue, "")
        Strm.WriteLine("{0}, {1}, {2}", "Operator        ", TestOperatorValue, "")
        Strm.WriteLine("{0}, {1}, {2}", "Temperature     ", TemperatureValue, "")
        Strm.WriteLine("{0}, {1}, {2}", "Himidity        ", HumidityValue, "")
        Strm.WriteLine()
    End Sub
    ''' <summary>
    ''' Same return convention as the file Write, but errors are shown by default.
    ''' </summary>
    Public Function Read(FileName As String, Optional DispError As Boolean = True) As Integer
        Dim Strm As System.IO.StreamReader = Nothing
        Read = 0
        Try
            ' Uses the same Encoding.Default as Write, so text written by this class reads back
            ' with the same encoding.
            Strm = New System.IO.StreamReader(FileName, System.Text.Encoding.Default)
            Read(Strm)
        Catch ex As Exception
            Read = Err.Number
            If DispError Then MsgBox(ex.Message, MsgBoxStyle.Critical)
        Finally
            If Strm IsNot Nothing Then
                Strm.Close()
            End If
        End Try
    End Function

    Public Sub Read(Strm As System.IO.StreamReader)
        Clear()
        Dim CurrentSection As String = ""
        Do
            Dim S As String = Strm.ReadLine()
            ' Reading stops at the end of the stream or at the first empty line, so only the first
            ' block is parsed. A line of only spaces is not empty here; after trimming, it splits
            ' into one part and is skipped.
            If S Is Nothing OrElse S.Length = 0 Then Exit Do
            S = S.Trim
            If S.StartsWith("#") Then Continue Do
            ' A bracketed line switches the current section; keys are applied only while it is
            ' "Tag".
            If S.StartsWith("[") And S.EndsWith("]") Then
                CurrentSection = S.Substring(1, S.Length - 2)
            Else
                Dim ok As Boolean = True
                Dim Ss() As String = S.Split(","c)
                If Ss.GetUpperBound(0) < 2 Then ok = False
                If ok Then
                    Dim Variable As String = Ss(0).Trim
                    ' All parts between the key and the last part are rejoined with commas.
                    ' Example: "Comment , a, b, " splits into four parts; parts 1 to 2 join to "
                    ' a, b", which trims to "a, b".
                    Dim Value As String = String.Join(",", Ss, 1, Ss.Length - 2).Trim
                    Dim Comment As String = Ss(Ss.Length - 1).Trim
                    If CurrentSection.CompareTo("Tag") = 0 Then
                        ' Option Compare Text makes these Select Case keys match regardless of
                        ' case; unknown keys are ignored.
                        Select Case Variable
                            Case "Model"
                                ModelValue = Value
                            Case "Lot"
                                LotValue = Value
                            Case "Serial"
                                SerialValue = Value
                            Case "Comment"
                                ' Reverses the escape written by Write to restore the line breaks.
                                Dim S1 As String = Value.Replace("$(CrLf)", vbCrLf)
                                CommentValue = S1
                            Case "Date"
                                TestDateValue = Value
                            Case "Operator"
                                TestOperatorValue = Value
                            Case "Temperature"
                                TemperatureValue = Value
                            Case "Himidity"
                                HumidityValue = Value
                        End Select
                    End If
                End If
            End If
        Loop
    End Sub
End Class
