' Keeps the camera and LED measurement settings and saves them to, or loads them from, a text file
' under a [MeasurementControl] section, with one "key, value, note" line per setting. Read resets
' the defaults before parsing, so keys missing from the file keep their defaults. Write and Read
' return 0 on success or the VB error number instead of throwing. Option Compare Text makes the
' key matches in Read case-insensitive.
Option Compare Text

Imports System.IO

Public Class MeasureControlInfo
    Public Const FileName As String = "MeasureControlInfo.cnf" '簡易情報ファイル名 

    ''' <summary>
    ''' The folder defaults to ApplicationInfo.SystemFolder and can be changed through Path.
    ''' </summary>
    Private PathValue As String = ApplicationInfo.SystemFolder    '簡易情報ファイルパス2020.04 (Delete 2024.09.23 Rev3.0.0 System folderに置き変える)

    Property SwitchTriggerMode As Boolean
    Property MeasureAtUntrackable As Boolean
    Property LedOffMode As Boolean
    Property WaitTimeAfterLedOff As Integer
    Property DetectTimeAfterLedOn As Integer
    Property Exposure As Integer
    Property Threshold As Integer
    Property Intensity As Integer

    Property Path As String                              'ファイルパス 
        Set(value As String)
            PathValue = value
        End Set
        Get
            Return PathValue
        End Get
    End Property

    ReadOnly Property FileFullName As String                              'ファイルフルパス名   
        Get
            ' Path and name are joined with a backslash, so a Path that ends in a backslash gives
            ' a doubled one.
            FileFullName = String.Format("{0}\{1}", PathValue, FileName)
        End Get
    End Property

    Sub New()
        SetDefault()
    End Sub


    ''' <summary>
    ''' デフォルト値設定
    ''' </summary>
    Sub SetDefault()
        SwitchTriggerMode = False
        MeasureAtUntrackable = False
        LedOffMode = False
        WaitTimeAfterLedOff = 20
        DetectTimeAfterLedOn = 36
        Exposure = 100
        Threshold = 200
        Intensity = 10

    End Sub

    ''' <summary>
    ''' Copies the folder as well as every setting; Info must not be Nothing.
    ''' </summary>
    Sub CopyFrom(Info As MeasureControlInfo)
        Me.PathValue = Info.PathValue
        Me.SwitchTriggerMode = Info.SwitchTriggerMode
        Me.MeasureAtUntrackable = Info.MeasureAtUntrackable
        Me.LedOffMode = Info.LedOffMode
        Me.WaitTimeAfterLedOff = Info.WaitTimeAfterLedOff
        Me.DetectTimeAfterLedOn = Info.DetectTimeAfterLedOn
        Me.Exposure = Info.Exposure
        Me.Threshold = Info.Threshold
        Me.Intensity = Info.Intensity
    End Sub

    ''' <summary>
    ''' Overwrites the file with the section header and five of the settings. Exposure, Threshold
    ''' and Intensity are neither written nor read, so they change only through their properties,
    ''' SetDefault or CopyFrom.
    ''' </summary>
    Public Function Write() As Integer
        Dim sw As StreamWriter = Nothing
        Write = 0

        Try
            sw = New StreamWriter(FileFullName, False, System.Text.Encoding.Default)
            'section 
            sw.WriteLine("[MeasurementControl]")
            ' Keys are padded to one width and trimmed again by Read; the empty third field is
            ' written because Read ignores lines with fewer than three comma-separated fields.
            sw.WriteLine("{0}, {1}, {2}", "SwitchTriggerMode   ", SwitchTriggerMode, "")
            sw.WriteLine("{0}, {1}, {2}", "MeasureAtUntrackable", MeasureAtUntrackable, "")
            sw.WriteLine("{0}, {1}, {2}", "LedOffMode          ", LedOffMode, "")
            sw.WriteLine("{0}, {1}, {2}", "WaitTimeAfterLedOff ", WaitTimeAfterLedOff, "")
            sw.WriteLine("{0}, {1}, {2}", "DetectTimeAfterLedOn", DetectTimeAfterLedOn, "")

        Catch ex As Exception
            ' Inside a Catch the VB Err object holds the caught exception, so its number becomes
            ' the return code.
            Write = Err.Number

        Finally
            If sw IsNot Nothing Then
                sw.Close()
            End If
        End Try

    End Function

    ''' <summary>
    ''' 簡易情報読込み処理
    ''' </summary>
    ''' <param name="DispError">エラー時のメッセージ表示指示 True:表示　False:非表示</param>
    ''' <returns>0 : エラー無し　0以外 : エラー発生(エラーコードで返す)</returns>
    ''' <remarks></remarks>
    Public Function Read(ByVal DispError As Boolean) As Integer
        Dim sr As StreamReader = Nothing
        Read = 0

        Try
            SetDefault()

            Dim Section As String = ""

            ' A missing file throws here, and the error code is returned with every setting left
            ' at its default.
            sr = New StreamReader(FileFullName, System.Text.Encoding.Default)

            While True
                Dim LineBuf As String = sr.ReadLine
                If LineBuf Is Nothing Then
                    Exit While
                End If
                LineBuf = LineBuf.Trim
                If LineBuf.Length = 0 Then
                    Continue While
                End If
                ' Lines starting with # are comments.
                If LineBuf.StartsWith("#") Then
                    Continue While
                End If
                'セクション
                If ((LineBuf.StartsWith("[")) And (LineBuf.EndsWith("]"))) Then
                    ' The section name applies to the lines after it until the next header; only
                    ' MeasurementControl lines are used.
                    Section = LineBuf.Substring(1, LineBuf.Length - 2)
                    Continue While
                End If

                '項目
                Dim Result As Boolean = True
                Dim SplitBuf As String() = LineBuf.Split(",")
                ' An upper bound below 2 means fewer than three fields, and the line is ignored.
                If SplitBuf.GetUpperBound(0) < 2 Then
                    Result = False
                End If
                If Result Then
                    Dim Key As String = SplitBuf(0).Trim
                    Dim Item As String = SplitBuf(1).Trim
                    Dim Disc As String = SplitBuf(2).Trim 'disp only

                    ' String.CompareTo is not affected by Option Compare Text, so the section name
                    ' must match case-sensitively, unlike the Select Case keys.
                    If Section.CompareTo("MeasurementControl") = 0 Then
                        Select Case Key
                            Case "SwitchTriggerMode"
                                ' A value that fails to parse throws and stops the read; settings
                                ' parsed before it keep their values and the rest stay at
                                ' defaults.
                                SwitchTriggerMode = Boolean.Parse(Item)
                            Case "MeasureAtUntrackable"
                                MeasureAtUntrackable = Boolean.Parse(Item)
                            Case "LedOffMode"
                                LedOffMode = Boolean.Parse(Item)
                            Case "WaitTimeAfterLedOff"
                                WaitTimeAfterLedOff = Integer.Parse(Item)
                            Case "DetectTimeAfterLedOn"
                                DetectTimeAfterLedOn = Integer.Parse(Item)

                        End Select
                    End If
                End If
            End While

        Catch ex As Exception
            If DispError Then
                MsgBox(ex.Message, MsgBoxStyle.Exclamation)
            End If
            Read = Err.Number

        Finally
            If sr IsNot Nothing Then
                sr.Close()
            End If
        End Try

    End Function

End Class
