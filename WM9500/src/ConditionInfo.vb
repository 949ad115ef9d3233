Option Compare Text

Imports System.IO
Imports Plugin.Driver

''' <summary>
''' The measurement conditions: the sections [Tag], [Area]+[AreaEx], [SaParameter] (or
''' [*SaParameter]), [Condition]+[TesterParameter] and the sensor, in this order, each ended by a
''' blank line. Result.csv holds an empty [Tag] section followed by WriteExceptTag, so Read reads
''' both layouts.
''' </summary>
Public Class ConditionInfo
    Public Const LastCondFileName As String = "LastCondition.csv"

    Public Property SaParam As SaParameter
    Public Property Area As AreaInfo
    Public Property TesterParam As FieldTesterParameter
    Public Property Tag As TagInfo
    Public Property Sensor As SensorInfo
    Public Property IsGetTrace As Boolean = True

    Public Sub New()
        SaParam = New SaParameter
        Area = New AreaInfo
        TesterParam = New FieldTesterParameter
        Tag = New TagInfo
        ' Every field starts as an empty string.
        Tag.Clear()
        Sensor = New SensorInfo
    End Sub

    Public ReadOnly Property LastCondFileFullName As String
        Get
            Return String.Format("{0}\{1}", ApplicationInfo.SystemFolder, LastCondFileName)
        End Get
    End Property

    Public Sub CopyFrom(ByVal Value As ConditionInfo)
        SaParam.CopyFrom(Value.SaParam)
        Area.CopyFrom(Value.Area)
        With TesterParam
            .OperatingMode = Value.TesterParam.OperatingMode
            .Detector = Value.TesterParam.Detector
            .LowCutFreq = Value.TesterParam.LowCutFreq
            .Range = Value.TesterParam.Range
            .MaxHold = Value.TesterParam.MaxHold
            .MaxHoldCount = Value.TesterParam.MaxHoldCount
            .MaxHoldInterval = Value.TesterParam.MaxHoldInterval
            .WaitSec = Value.TesterParam.WaitSec
            .ICNIRP_Year = Value.TesterParam.ICNIRP_Year
        End With
        Tag.CopyFrom(Value.Tag)
        Sensor.CopyFrom(Value.Sensor)
        IsGetTrace = Value.IsGetTrace
    End Sub

    ' --------------------------------------------------
    ' ファイル入出力
    ' --------------------------------------------------
    ''' <summary>
    ''' Returns 0 on success, otherwise Err.Number. A message box appears only when DispError is set.
    ''' </summary>
    Public Function Write(ByVal FileName As String, Optional ByVal DispError As Boolean = False) As Integer
        Dim Strm As StreamWriter = Nothing
        Write = 0
        Try
            Strm = New StreamWriter(FileName, False, System.Text.Encoding.Default)
            Write(Strm)
        Catch ex As Exception
            Write = Err.Number
            If DispError Then MsgBox(ex.Message, MsgBoxStyle.Critical)
        Finally
            If Strm IsNot Nothing Then Strm.Close()
        End Try
    End Function

    Public Sub Write(ByVal Strm As StreamWriter)
        Tag.Write(Strm)
        WriteExceptTag(Strm)
    End Sub

    Public Sub WriteExceptTag(ByVal Strm As StreamWriter)
        Area.Write(Strm)
        SaParam.Write(Strm)
        Strm.WriteLine("[Condition]")
        Strm.WriteLine("{0}, {1}, {2}", "IsGetTrace      ", IsGetTrace, "")
        Strm.WriteLine("[TesterParameter]")
        Strm.WriteLine("{0}, {1}, {2}", "OperatingMode   ", TesterParam.OperatingMode.ToString, "")
        Strm.WriteLine("{0}, {1}, {2}", "Detector        ", TesterParam.Detector.ToString, "")
        Strm.WriteLine("{0}, {1}, {2}", "LowCutFreq      ", TesterParam.LowCutFreq.ToString, "")
        Strm.WriteLine("{0}, {1}, {2}", "Range           ", TesterParam.Range.ToString, "")
        Strm.WriteLine("{0}, {1}, {2}", "MaxHold         ", TesterParam.MaxHold, "")
        Strm.WriteLine("{0}, {1}, {2}", "MaxHoldCount    ", TesterParam.MaxHoldCount, "")
        Strm.WriteLine("{0}, {1}, {2}", "MaxHoldInterval ", TesterParam.MaxHoldInterval, "s")
        Strm.WriteLine("{0}, {1}, {2}", "WaitSec         ", TesterParam.WaitSec, "s")
        Strm.WriteLine("{0}, {1}, {2}", "ICNIRP_Year     ", TesterParam.ICNIRP_Year, "")
        Strm.WriteLine()
        Sensor.Write(Strm)
    End Sub

    ''' <summary>
    ''' Returns 0 on success, otherwise Err.Number. A message box appears only when DispError is set.
    ''' </summary>
    Public Function Read(ByVal FileName As String, Optional ByVal DispError As Boolean = True) As Integer
        Dim Strm As StreamReader = Nothing
        Read = 0
        Try
            Strm = New StreamReader(FileName, System.Text.Encoding.Default)
            Read(Strm, False)
        Catch ex As Exception
            Read = Err.Number
            If DispError Then MsgBox(ex.Message, MsgBoxStyle.Critical)
        Finally
            If Strm IsNot Nothing Then Strm.Close()
        End Try
    End Function

    ''' <summary>
    ''' Reads the sections in the order Write writes them and leaves the reader after them.
    ''' IsDataRead is passed to SaParameter.Read: True for measured data, whose [*SaParameter] keys
    ''' are kept even when the plug-in does not define them.
    ''' </summary>
    Public Sub Read(ByVal Strm As StreamReader, ByVal IsDataRead As Boolean)
        Tag.Read(Strm)
        Area.Read(Strm)
        SaParam.Read(Strm, IsDataRead)
        ReadCondition(Strm)
        Sensor.Read(Strm)
    End Sub

    Private Sub ReadCondition(ByVal Strm As StreamReader)
        TesterParam.Clear()
        IsGetTrace = True
        Dim SectionName As String = ""
        While True
            Dim Line As String = Strm.ReadLine
            If Line Is Nothing Then Exit While
            ' Blank lines before the first header are skipped; the first one after it ends the block.
            If Line.Length = 0 Then
                If SectionName = "" Then Continue While
                Exit While
            End If
            Line = Line.Trim
            If Line.StartsWith("#") Then Continue While
            If Line.StartsWith("[") And Line.EndsWith("]") Then
                SectionName = Line.Substring(1, Line.Length - 2)
                Continue While
            End If
            Dim Params() As String = Line.Split(","c)
            If Params.GetUpperBound(0) < 2 Then Continue While
            Dim Key As String = Params(0).Trim
            Dim Value As String = Params(1).Trim
            If SectionName.CompareTo("Condition") = 0 Then
                Select Case Key
                    Case "IsGetTrace" : IsGetTrace = Boolean.Parse(Value)
                End Select
            End If
            If SectionName.CompareTo("TesterParameter") = 0 Then
                With TesterParam
                    Select Case Key
                        Case "OperatingMode" : .OperatingMode = CType([Enum].Parse(GetType(FieldTesterParameter.OperatingModeType), Value), FieldTesterParameter.OperatingModeType)
                        Case "Detector" : .Detector = CType([Enum].Parse(GetType(FieldTesterParameter.DetectorMode), Value), FieldTesterParameter.DetectorMode)
                        Case "LowCutFreq" : .LowCutFreq = CType([Enum].Parse(GetType(FieldTesterParameter.LowCutFreqType), Value), FieldTesterParameter.LowCutFreqType)
                        Case "Range" : .Range = CType([Enum].Parse(GetType(FieldTesterParameter.RangeType), Value), FieldTesterParameter.RangeType)
                        Case "MaxHold" : .MaxHold = Boolean.Parse(Value)
                        Case "MaxHoldCount" : .MaxHoldCount = Integer.Parse(Value)
                        Case "MaxHoldInterval" : .MaxHoldInterval = Double.Parse(Value)
                        Case "WaitSec" : .WaitSec = Double.Parse(Value)
                        Case "ICNIRP_Year" : .ICNIRP_Year = Value
                    End Select
                End With
            End If
        End While
    End Sub

    ''' <summary>
    ''' Saves the conditions, tag included, as the last used ones in the system folder.
    ''' </summary>
    Public Function WriteLastCond() As Integer
        Return Write(LastCondFileFullName, False)
    End Function

    ''' <summary>
    ''' Returns 0 when the last used conditions were read; non-zero (no message) when there are none.
    ''' </summary>
    Public Function ReadLastCond() As Integer
        Return Read(LastCondFileFullName, False)
    End Function
End Class
