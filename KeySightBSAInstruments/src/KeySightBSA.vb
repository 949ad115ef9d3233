' Drives a swept spectrum analyzer over SCPI text commands through the inherited InstDriver Write
' and Read calls, and exposes it through the ISpectrumAnalyzer interface. Setup pushes an
' SaParameter to the instrument in a fixed order and keeps a copy in InstParams; ReadParams
' queries the instrument back into an SaParameter and refreshes the same copy. Sweep starts one
' acquisition and records a start time plus an estimated duration taken from that copy's sweep
' time, trace mode and count. CheckSweepComplete asks the instrument only after the estimate has
' passed, and GetTrace reads an ASCII trace whose buffer is sized from the cached point count. The
' public sequences guard each step on the previous status, so the first failed command makes every
' later command in that sequence be skipped.
Imports Plugin.Driver
Imports System.Threading

Public Class KeySightBSA
    Inherits InstDriver
    Implements ISpectrumAnalyzer

    ''' <summary>
    ''' Model name strings that callers pass to Open; ModelNameList also hands them out.
    ''' </summary>
    Public Const N9320B As String = "KeySight N9320B"
    Public Const N9322C As String = "KeySight N9322C"
    Public Const N9322C_TG As String = "KeySight N9322C_TG"

    ''' <summary>
    ''' Driver-side copy of the most recent parameters, updated through CopyFrom by Setup before any
    ''' command is sent and by ReadParams after reading, and filled by the parameterless
    ''' SetDefaults. GetTrace sizes its read buffer from its TracePoints, and CmdOpcStart2 derives
    ''' the sweep wait from its SweepTimeMs, TraceMode and SweepCount.
    ''' </summary>
    Dim InstParams As New SaParameter
    ''' <summary>
    ''' Frequency multipliers used to build defaults, e.g. 900 * MHz gives 900000000 Hz and 100 *
    ''' KHz gives 100000 Hz.
    ''' </summary>
    Public Const KHz As Double = 1000
    Public Const MHz As Double = 1000000
    Public Const GHz As Double = 1000000000
    Public Const ms As Double = 0.001

    '規定の周波数、レベル単位、各種LBW設定

    Private ReadOnly RbwItemsHzValue() As Long = {10, 30, 100, 300, 1000, 3000, 10000, 30000, 100000, 300000, 1000000}
    ''' <summary>
    ''' The RBW and VBW choice lists share the same eleven steps from 10 Hz to 1 MHz in a 1-3-10
    ''' progression, and the properties below return these arrays directly. Callers are offered only
    ''' three detector types, although SetDetector and GetDetector handle more.
    ''' </summary>
    Private ReadOnly VbwItemsHzValue() As Long = {10, 30, 100, 300, 1000, 3000, 10000, 30000, 100000, 300000, 1000000}
    Private ReadOnly DetectorItemsValue() As SaParameter.DetectorType = {SaParameter.DetectorType.Normal, SaParameter.DetectorType.Positive, SaParameter.DetectorType.Negative}
    Private ReadOnly PreampItemsValue() As String = {"Off", "On"}
    ''' <summary>
    ''' The trace length is fixed at 461 points. SetDefaults, ReadParams and GetSweepPoints each use it.
    ''' </summary>
    Private ReadOnly TracePointsMax As Integer = 461

    ''' <summary>
    ''' Index order here defines ModelNameList: indexes 0, 1 and 2 return the three constants above,
    ''' and ModelCount reports 3.
    ''' </summary>
    Private ReadOnly ModelNameArray() As String = {KeySightBSA.N9320B, KeySightBSA.N9322C, KeySightBSA.N9322C_TG}

    'Property

    Public ReadOnly Property DcCoupl As Boolean Implements ISpectrumAnalyzer.DcCoupl
        Get
            'このモデルではDC Coupleがない
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Callers receive Nothing here rather than an empty array.
    ''' </summary>
    Public ReadOnly Property DefParam As String() Implements ISpectrumAnalyzer.DefParam
        Get
            Return Nothing
        End Get
    End Property

    Public Property IsAbort As Boolean Implements ISpectrumAnalyzer.IsAbort

    ''' <summary>
    ''' LiveMode and ModelName re-expose the base values that Open assigns; LiveMode later decides
    ''' whether CheckOpc polls the instrument at all.
    ''' </summary>
    Public ReadOnly Property LiveMode As Boolean Implements ISpectrumAnalyzer.LiveMode
        Get
            Return MyBase.LiveMode
        End Get
    End Property

    Public ReadOnly Property ModelName As String Implements ISpectrumAnalyzer.ModelName
        Get
            Return MyBase.ModelName
        End Get
    End Property

    Public ReadOnly Property VisaResource As String Implements ISpectrumAnalyzer.VisaResource
        Get
            Return Me.VisaResourceStr
        End Get
    End Property

    Public ReadOnly Property ModelCount As Integer Implements ISpectrumAnalyzer.ModelCount
        Get
            Return ModelNameArray.Length()
        End Get
    End Property

    ''' <summary>
    ''' Indexes outside 0 to ModelCount - 1 return an empty string instead of throwing, so index -1
    ''' or 3 both give "".
    ''' </summary>
    Public ReadOnly Property ModelNameList(index As Integer) As String Implements ISpectrumAnalyzer.ModelNameList
        Get
            Dim str As String = ""
            If (index >= 0 And index < ModelNameArray.Length()) Then
                str = ModelNameArray(index)
            End If
            Return str

        End Get
    End Property

    Public ReadOnly Property RbwItemsHz As Long() Implements ISpectrumAnalyzer.RbwItemsHz
        Get
            Return RbwItemsHzValue
        End Get
    End Property

    Public ReadOnly Property VbwItemsHz As Long() Implements ISpectrumAnalyzer.VbwItemsHz
        Get
            Return VbwItemsHzValue
        End Get
    End Property

    Public ReadOnly Property DetectorItems As SaParameter.DetectorType() Implements ISpectrumAnalyzer.DetectorItems
        Get
            Return DetectorItemsValue
        End Get
    End Property

    Public ReadOnly Property PreampItems As String() Implements ISpectrumAnalyzer.PreampItems
        Get
            Return PreampItemsValue
        End Get
    End Property

    'Method

    Public Function Open(Model As String, VisaResource As String, Live As Boolean, Log As Plugin.Logging.Level) As Integer Implements ISpectrumAnalyzer.Open
        ' Model, live flag and log level are stored on the base driver before the connection is
        ' opened, and the base Open status is returned unchanged.
        MyBase.ModelName = Model
        MyBase.LiveMode = Live
        Me.LogLevel = Log

        Return MyBase.Open(VisaResource)
    End Function

    ''' <summary>
    ''' Shadows hides the base Close; the interface Close only forwards to it.
    ''' </summary>
    Public Shadows Function Close() As Integer Implements ISpectrumAnalyzer.Close
        Return MyBase.Close()
    End Function

    Public Function GoToLocal() As Integer Implements ISpectrumAnalyzer.GoToLocal
        '未実装
        Return r.OK
    End Function

    ''' <summary>
    ''' Reset and status-clear are sent together with *OPC?, and the following Read waits for that
    ''' reply, so the method returns only once the instrument answers. A failed write skips the
    ''' read.
    ''' </summary>
    Public Function Initialize() As Integer Implements ISpectrumAnalyzer.Initialize
        Dim ret As Integer = r.OK
        Dim res As String = ""

        If ret = r.OK Then
            ret = Write("*RST;*CLS;*OPC?")
        End If
        If ret = r.OK Then
            ret = Read(res, 0)
        End If
        Return ret

    End Function

    ''' <summary>
    ''' Fills Param with a 900 MHz to 1100 MHz span, -20 reference level, 20 dB attenuation, 100 kHz
    ''' RBW and VBW and a 0.125 s sweep time, all with auto on. It also sets positive-peak
    ''' detection, Write mode with one sweep, the fixed 461 points and preamp off. Nothing is sent
    ''' to the instrument; Setup must apply these values.
    ''' </summary>
    Public Function SetDefaults(ByRef Param As SaParameter) As Integer Implements ISpectrumAnalyzer.SetDefaults
        Param.FreqStartHz = 900 * MHz
        Param.FreqStopHz = 1100 * MHz
        Param.ReferenceLevel = -20.0
        Param.AttDb = 20
        Param.AttAuto = True
        Param.RbwHz = 100 * KHz
        Param.RbwAuto = True
        Param.VbwHz = 100 * KHz
        Param.VbwAuto = True
        Param.SweepTimeS = 0.125
        Param.SweepTimeAuto = True
        Param.Detector = SaParameter.DetectorType.Positive
        Param.TraceMode = SaParameter.TraceModeType.Write
        Param.SweepCount = 1
        Param.TracePoints = TracePointsMax
        Param.PreAmp = "Off"
        Return r.OK
    End Function

    ''' <summary>
    ''' Applies the defaults to the cached InstParams only. Sweep timing and GetTrace sizing use
    ''' them until Setup or ReadParams replaces the cache, and the instrument is not touched.
    ''' </summary>
    Public Function SetDefaults() As Integer Implements ISpectrumAnalyzer.SetDefaults
        SetDefaults(InstParams)
        Return r.OK
    End Function

    Public Function Setup(Param As SaParameter) As Integer Implements ISpectrumAnalyzer.Setup
        Dim ret As Integer = r.OK
        Dim res As String
        Dim cmd As String
        ' The cache is updated before any command goes out, so it holds the requested values even
        ' when a later step fails and Setup returns an error.
        InstParams.CopyFrom(Param)

        If ret = r.OK Then
            ' *CLS clears the status registers and error queue, so later status and error reads
            ' relate to this setup.
            ret = Write("*CLS")
        End If

        If ret = r.OK Then
            ret = SetLevelUnit(Param.YaxisUnit)
        End If

        ' Equal start and stop frequencies select zero span. For example, start = stop =
        ' 1000000000 sends ":FREQ:SPAN 0HZ" and then ":FREQ:CENT 1000000000HZ". The ZeroSpanMode
        ' flag set here makes SetRbw and SetSweepTime skip their auto-on commands later in this
        ' method.
        If Param.FreqStartHz = Param.FreqStopHz Then
            ZeroSpanMode = True
            If ret = r.OK Then
                ret = Write(":FREQ:SPAN 0HZ")
            End If
            cmd = String.Format(":FREQ:CENT {0}HZ", Param.FreqStartHz)
            If ret = r.OK Then
                ret = Write(cmd)
            End If
        Else
            ' Any other pair is sent as start and then stop, with the values passed exactly as
            ' given.
            ZeroSpanMode = False
            If ret = r.OK Then
                ret = SetStartFrequency(Param.FreqStartHz)
            End If
            If ret = r.OK Then
                ret = SetStopFrequency(Param.FreqStopHz)
            End If
        End If
        If ret = r.OK Then
            ret = SetDetector(Param.Detector)
        End If
        If ret = r.OK Then
            ret = SetTraceModeType(Param.TraceMode)
        End If

        ' SetTraceModeType sends Average as plain Write, so averaging is switched on here instead.
        ' The counter that a mode does not use is reset (count 0 means count 1 with state off) so
        ' that an earlier hold or average setting does not linger. For example, MaxHold with
        ' SweepCount 5 turns averaging off and then sends ":TRAC:HOLD:COUN 5" with hold state on.
        ' Trace modes outside these cases leave both counters untouched.
        Select Case Param.TraceMode
            Case SaParameter.TraceModeType.Write
                If ret = r.OK Then
                    ret = SetAverageCount(0)  ' 平均回数の設定
                End If
                If ret = r.OK Then
                    ret = SetHoldCount(0)  ' ホールド回数の設定
                End If
            Case SaParameter.TraceModeType.MaxHold, SaParameter.TraceModeType.MinHold
                If ret = r.OK Then
                    ret = SetAverageCount(0)  ' 平均回数の設定
                End If
                If ret = r.OK Then
                    ret = SetHoldCount(Param.SweepCount)  ' ホールド回数の設定
                End If
            Case SaParameter.TraceModeType.Average
                If ret = r.OK Then
                    ret = SetHoldCount(0)  ' ホールド回数の設定
                End If
                If ret = r.OK Then
                    ret = SetAverageCount(Param.SweepCount)  ' 平均回数の設定
                End If
        End Select

        ' The current preamp state is read first, and the write is skipped only when both the
        ' instrument and Param report "Off"; every other combination sends Param.PreAmp. This
        ' query's status is not folded into ret. A failed read leaves the reply empty, and
        ' GetInternalPreAmp maps that to "Off".
        res = ""
        GetInternalPreAmp(res)
        If res = "Off" And Param.PreAmp = "Off" Then
            'なにもしない。
        Else
            If ret = r.OK Then
                ret = SetInternalPreAmp(Param.PreAmp)
            End If
        End If

        ' アッテネータ・リファレンスレベルの設定
        If ret = r.OK Then
            ' The attenuator is put in auto before the reference level offset and reference level
            ' are written, so both are applied while attenuation is automatic. The requested
            ' attenuation is set only after them.
            ret = SetAttenuator(0, True)
        End If
        If ret = r.OK Then
            ret = SetReferenceLevelOffset(Param.ReferenceLevelOffset)  ' リファレンスレベルオフセットファクタの設定
        End If
        If ret = r.OK Then
            ret = SetReferenceLevel(Param.ReferenceLevel)  ' 基準レベルの設定
        End If

        If ret = r.OK Then
            ret = SetAttenuator(Param.AttDb, Param.AttAuto)  ' アッテネータの設定
        End If

        ' RBW, VBW and sweep time follow the attenuator. In zero span, an auto request for RBW or
        ' sweep time sends nothing and leaves the instrument's current value in place.
        If ret = r.OK Then
            ret = SetRbw(Param.RbwHz, Param.RbwAuto)
        End If

        If ret = r.OK Then
            ret = SetVbw(Param.VbwHz, Param.VbwAuto)
        End If

        If ret = r.OK Then
            ret = SetSweepTime(Param.SweepTimeS, Param.SweepTimeAuto)
        End If


        ' トレース点数の設定
        ' N9320B and N9322C : 461 points (fixed)

        Return ret
    End Function

    ''' <summary>
    ''' Only the count queries inside the trace-mode branch feed the return value; every other
    ''' getter's status is ignored. A field whose getter fails is left as that getter leaves it,
    ''' which is unchanged for frequencies and levels and zero for RBW, VBW, sweep time and
    ''' attenuation.
    ''' </summary>
    Public Function ReadParams(ByRef Param As SaParameter) As Integer Implements ISpectrumAnalyzer.ReadParams
        Dim ret As Integer = r.OK

        GetLevelUnit(Param.YaxisUnit)
        GetStartFrequency(Param.FreqStartHz)
        GetStopFrequency(Param.FreqStopHz)

        'リファレンスレベルオフセットファクタの設定
        GetReferenceLevelOffset(Param.ReferenceLevelOffset)
        'Reference Level
        GetReferenceLevel(Param.ReferenceLevel)
        ' Att
        GetAttenuator(Param.AttDb, Param.AttAuto)
        ' RBW
        GetRbw(Param.RbwHz, Param.RbwAuto)
        ' VBW
        GetVbw(Param.VbwHz, Param.VbwAuto)
        ' Sweep Time
        GetSweepTime(Param.SweepTimeS, Param.SweepTimeAuto)
        'Detector
        GetDetector(Param.Detector)
        'TraceMode
        GetTraceModeType(Param.TraceMode)
        '回数設定
        Select Case Param.TraceMode
            ' The instrument reports averaging under Write mode, so in that mode the averaging
            ' state is queried. Only a reply of exactly "1" switches the mode to Average and loads
            ' the average count into SweepCount. Otherwise SweepCount keeps the value Param
            ' already held.
            Case SaParameter.TraceModeType.Write
                Dim res As String = ""

                If ret = r.OK Then
                    ret = Write(":AVER:TRAC:STAT?")
                End If
                If ret = r.OK Then
                    ret = Read(res, 0)
                End If
                If res = "1" Then
                    '平均化中
                    Param.TraceMode = SaParameter.TraceModeType.Average
                    GetAverageCount(Param.SweepCount)
                End If
            ' Hold modes take SweepCount from the hold counter. When GetTraceModeType has already
            ' returned Average, no case matches and SweepCount is not read.
            Case SaParameter.TraceModeType.MaxHold, SaParameter.TraceModeType.MinHold
                If ret = r.OK Then
                    ret = GetHoldCount(Param.SweepCount)
                End If
        End Select

        ' Preamp
        GetInternalPreAmp(Param.PreAmp)
        ' Trace Points
        Param.TracePoints = TracePointsMax

        ' The cache is refreshed with what was read, including the fixed 461 points. A following
        ' Sweep therefore times itself from the instrument's actual sweep time and trace mode
        ' rather than from the last Setup.
        InstParams.CopyFrom(Param)
        Return ret
    End Function

    ''' <summary>
    ''' Starts one acquisition through StartSweep. The wait estimate comes from the cached
    ''' InstParams, so Setup or ReadParams should run first for CheckSweepComplete to wait the right
    ''' time. The expected order is Sweep, then repeated CheckSweepComplete calls until complete,
    ''' then GetTrace.
    ''' </summary>
    Public Function Sweep(Optional Mode As SaParameter.TraceModeType = SaParameter.TraceModeType.Write, Optional SweepCount As Integer = 1) As Integer Implements ISpectrumAnalyzer.Sweep
        Dim ret As Integer = r.OK

        If ret = r.OK Then
            ret = StartSweep()
        End If
        Return ret
    End Function

    Public Function CheckSweepComplete(ByRef Complete As Boolean) As Integer Implements ISpectrumAnalyzer.CheckSweepComplete
        ' When not live, CheckOpc reports completion immediately; otherwise it follows the timed
        ' polling described there.
        Return CheckOpc(Complete)
    End Function

    ''' <summary>
    ''' Reads one trace as ASCII text: the format command goes first, then the trace query. The read
    ''' allows 20 bytes per point, so 461 points give a 9220-byte limit. On any failed step Trace is
    ''' left as the caller passed it.
    ''' </summary>
    Public Function GetTrace(ByRef Trace() As Double, Optional ByVal Offset As Double = 0, Optional traceNum As Integer = 1) As Integer Implements ISpectrumAnalyzer.GetTrace
        Dim ret As Integer = r.OK
        Dim cmd As String = ""
        Dim res As String = ""

        ' 結果を受け取る形式として，ASCII形式を指定
        If ret = r.OK Then
            ret = Write(":FORM:TRAC:DATA ASC")
        End If

        '各ポイントの上限は最大２０バイトとなる。
        Dim len As Integer = 20 * (InstParams.TracePoints)

        ' traceNum selects the trace by name, e.g. traceNum 1 sends ":TRAC? TRACE1".
        cmd = String.Format(":TRAC? TRACE{0}", traceNum)

        If ret = r.OK Then
            ret = Write(cmd)
        End If

        If ret = r.OK Then
            ret = Read(res, len)
        End If

        If ret = r.OK Then
            ' The reply is split at commas, and each field is converted with CDbl and shifted by
            ' Offset. For example, "-50.5,-48.25" with Offset 10 gives {-40.5, -38.25}. The array
            ' length equals the number of fields returned, not TracePoints, and a non-numeric
            ' field makes CDbl throw.
            Dim d() As String = res.Split(CChar(","))
            'まとめてConvert
            Trace = Array.ConvertAll(d, New Converter(Of String, Double)(Function(str As String) CDbl(str) + Offset))
        End If

        Return ret
    End Function

    Public Function Alignment(State As Boolean) As Integer Implements ISpectrumAnalyzer.Alignment
        '未対応
        Return r.OK
    End Function

    Public Function SetContinuousSweep() As Integer Implements ISpectrumAnalyzer.SetContinuousSweep
        Return ContinuousSweep()
    End Function

    Public Function SetSingleSweep() As Integer Implements ISpectrumAnalyzer.SetSingleSweep
        Return SingleSweep()
    End Function

    Public Function Send(Sd As String) As Integer Implements ISpectrumAnalyzer.Send
        Return r.OK
    End Function

    Public Function SendRecive(Sd As String, ByRef Rd As String) As Integer Implements ISpectrumAnalyzer.SendRecive
        Return r.OK
    End Function

    ''' <summary>
    ''' Sends the error query and reads up to 256 characters. The return value is the number before
    ''' the first comma, so a reply of "-113,Undefined header" returns -113. If the write or read
    ''' fails, 0 is returned, the same as an empty error queue. A reply without a leading number
    ''' makes CInt throw.
    ''' </summary>
    Public Function QueryError(ByVal ErrMsg As String) As Integer Implements ISpectrumAnalyzer.QueryError
        Dim ret As Integer = r.OK
        Dim errcode As Integer = 0

        ret = Write("SYST:ERR?")
        If ret = r.OK Then
            ret = Read(ErrMsg, 256)
        End If
        If ret = r.OK Then
            errcode = CInt(ErrMsg.Split(CChar(","))(0))
        End If
        Return errcode
    End Function

    Public Function MultiFunction(func As String, ByRef obj1 As Object, ByRef obj2 As Object) As Integer Implements ISpectrumAnalyzer.MultiFunction
        Return r.OK
    End Function

    '-------------------------------------------------------------------------
    ' 機能     : スイープスタートする
    '             以降の Write/Read 系の関数は使用出来ない
    ' 返り値   : 成否
    '-------------------------------------------------------------------------
    '
    Private Function StartSweep() As Integer
        Dim ret As Integer = r.OK

        If ret = r.OK Then
            ' ":INIT:IMM" triggers one sweep. CmdOpcStart2 sends it without *OPC and arms the
            ' timer that CheckOpc reads.
            ret = CmdOpcStart2(":INIT:IMM")
        End If
        Return ret
    End Function


    '-------------------------------------------------------------------------
    ' 機能     : コマンドを送り，OPCビットを使ってオペレーション完了を確認
    '             以降の Write/Read 系の関数は使用出来ない
    ' 引き数   : command -- コマンド文字列
    ' 返り値   : 成否
    '-------------------------------------------------------------------------
    '
    Private Function CmdOpcStart(ByVal command As String)
        ' *ESE 1 enables only the operation-complete bit of the standard event status register,
        ' and reading *ESR? clears that register. The command is then sent with ";*OPC" appended,
        ' so the bit sets once the command has finished.
        Dim ret As Integer = r.OK
        Dim res As String = ""

        If ret = r.OK Then
            ret = Write("*CLS;*ESE 1;*ESR?") ' ESRレジスタをクリア
        End If
        If ret = r.OK Then
            ret = Read(res, 0)
        End If
        Dim cmd As String = String.Format("{0};*OPC", command)
        If ret = r.OK Then
            ret = Write(cmd) ' OPC　コマンドをセットして送信
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Fixed allowances in milliseconds: SweepWait1 is added once per start, and SweepWait2 once
    ''' per sweep in the multi-sweep trace modes.
    ''' </summary>
    Private SweepWait1 As Integer
    Private SweepWait2 As Integer

    Private Function CmdOpcStart2(ByVal command As String)
        Dim ret As Integer = r.OK

        Try
            '１回スイープに必要な時間を計算して保存。
            SweepWait1 = 200
            SweepWait2 = 150
            ' The estimate is in milliseconds. Write mode waits SweepTimeMs + 200, so 125 ms gives
            ' 325 ms. Every other mode, Average included, waits (SweepTimeMs + 150) * SweepCount +
            ' 200, so MaxHold with 125 ms and 3 sweeps gives (125 + 150) * 3 + 200 = 1025 ms.
            Ts = InstParams.SweepTimeMs
            If InstParams.TraceMode <> SaParameter.TraceModeType.Write Then
                Ts = (Ts + SweepWait2) * InstParams.SweepCount + SweepWait1
            Else
                Ts += SweepWait1
            End If

            '命令送信
            If ret = r.OK Then
                ret = Write(command)
            End If
            ' Opc is cleared and T0 is taken right after the command is written, so the wait runs
            ' from the sweep request. Any exception, including one from the write, becomes -1, and
            ' T0 is not updated in that case.
            Opc = False
            'スイープスタート
            T0 = Now()

        Catch ex As Exception
            ret = -1
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Opc, Ts and T0 carry the completion state from CmdOpcStart2 to CheckOpc. Opc latches a
    ''' confirmed completion, Ts is the wait estimate and T0 is the start time, which CheckOpc moves
    ''' to Date.MaxValue once the instrument has been asked.
    ''' </summary>
    Private Opc As Boolean
    Private Ts As Double 'スイープに必要な時間（ミリ秒）。
    Private T0 As Date
    Private Sub ThredRead()

    End Sub

    '-------------------------------------------------------------------------
    ' 機能     : OPCビットを読んでコマンドの完了を確認する（別関数でスイープ開始していること）
    '             以降の Write/Read 系の関数は使用出来ない
    ' 返り値   : 成否(TRUE:完了、FALSE:未完了、それ以外：読み込みエラーなど)
    '-------------------------------------------------------------------------
    '
    Private Function CheckOpc(ByRef Complete As Boolean)
        Dim ret As Integer = r.OK

        ' シミュレーションモードの場合
        If Not LiveMode Then
            Complete = True
            Return ret
        End If

        Dim res As String
        res = ""

        ' Until Ts milliseconds have passed since T0, no query is sent, and Complete returns Opc,
        ' which is False after a fresh start. With Ts = 325, a call at 100 ms returns False with
        ' r.OK, while a call at 400 ms sends *OPC? and reads the reply.
        Dim T As Date = Now()
        Dim dT As TimeSpan = T.Subtract(T0)

        '保存された時刻からスイープに必要な時間をミリ秒単位で計算して、その時間が過ぎていればOPCを聞く。
        If dT.TotalMilliseconds > Ts Then
            If ret = r.OK Then
                ret = Write("*OPC?")
            End If
            Thread.Sleep(1)

            '一応少しずらしてOPCを読む。
            ReadTrm2(res, 200)
            'SCPI通信コマンドなので２０文字は来ない。
            If res = "+1" Then
                Opc = True
            Else
                ret = -999
            End If
            ' Setting T0 to Date.MaxValue makes the elapsed time negative. Later calls skip the
            ' query and return the latched Opc until the next sweep start resets T0.
            T0 = Date.MaxValue
        End If
        Complete = Opc


        Return ret
    End Function


    '-------------------------------------------------------------------------
    ' 機能     : スタート周波数の設定を行う
    ' 引き数   : freqHz    -- スタート周波数[Hz]
    ' 返り値   : 成否
    '-------------------------------------------------------------------------
    '
    Private Function SetStartFrequency(ByVal freqHz As Double) As Integer
        Dim ret As Integer = r.OK
        ' The value is formatted with the current culture and an "HZ" suffix, e.g. 900000000 gives
        ' ":FREQ:STAR 900000000HZ".
        Dim cmd As String = String.Format(":FREQ:STAR {0}HZ", freqHz)
        If ret = r.OK Then
            ret = Write(cmd)
        End If
        Return ret
    End Function

    '-------------------------------------------------------------------------
    ' 機能     : スタート周波数の取得を行う
    ' 引き数   : freqHz    -- スタート周波数[Hz]
    ' 返り値   : 成否
    '-------------------------------------------------------------------------
    '
    Private Function GetStartFrequency(ByRef freqHz As Double) As Integer
        ' Val parses the leading numeric part of the reply, so "9.00000000E+08" yields 900000000.
        ' On a failed write or read, freqHz keeps its incoming value.
        Dim ret As Integer = r.OK
        Dim res As String = ""
        If ret = r.OK Then
            ret = Write(":FREQ:STAR?")
        End If
        If ret = r.OK Then
            ret = Read(res, 0)
        End If
        If ret = r.OK Then
            freqHz = Val(res)
        End If
        Return ret
    End Function

    '-------------------------------------------------------------------------
    ' 機能     : ストップ周波数の設定を行う
    ' 引き数   : freqHz    -- ストップ周波数[Hz]
    ' 返り値   : 成否
    '-------------------------------------------------------------------------
    '
    Private Function SetStopFrequency(ByVal freqHz As Double) As Integer
        Dim ret As Integer = r.OK
        Dim cmd As String = String.Format(":FREQ:STOP {0}HZ", freqHz)
        If ret = r.OK Then
            ret = Write(cmd)
        End If
        Return ret
    End Function

    '-------------------------------------------------------------------------
    ' 機能     : ストップ周波数の取得を行う
    ' 引き数   : freqHz    -- ストップ周波数[Hz]
    ' 返り値   : 成否
    '-------------------------------------------------------------------------
    '
    Private Function GetStopFrequency(ByRef freqHz As Double) As Integer
        ' Same pattern as GetStartFrequency; the output is not zeroed first, so a failure leaves
        ' the caller's value.
        Dim ret As Integer = r.OK
        Dim res As String = ""
        If ret = r.OK Then
            ret = Write(":FREQ:STOP?")
        End If
        If ret = r.OK Then
            ret = Read(res, 0)
        End If
        If ret = r.OK Then
            freqHz = Val(res)
        End If

        Return ret
    End Function

    '-------------------------------------------------------------------------
    ' 機能     : RBWの設定を行う
    ' 引き数   : rbwHz     -- RBW [Hz]
    '            auto -- TRUE:オート, FALSE:マニュアル
    ' 返り値   : 成否
    '-------------------------------------------------------------------------
    '

    Private Function SetRbw(ByVal rbwHz As Double, ByVal auto As Boolean) As Integer
        ' Auto sends ":BAND:AUTO ON" only outside zero span. Manual sends the value directly, e.g.
        ' 30000 gives ":BAND 30000HZ".
        Dim ret As Integer = r.OK

        If auto Then
            If Not ZeroSpanMode Then
                ' RBWオートをONにする
                If ret = r.OK Then
                    ret = Write(":BAND:AUTO ON")
                End If
            End If
        Else
            Dim cmd As String = String.Format(":BAND {0}HZ", rbwHz)
            If ret = r.OK Then
                ret = Write(cmd)
            End If
        End If

        Return ret
    End Function

    '-------------------------------------------------------------------------
    ' 機能     : RBWの取得を行う
    ' 引き数   : rbwHz     -- RBW (単位：Hz)
    '            auto  -- TRUE:オート, FALSE:マニュアル
    ' 返り値   : 成否
    '-------------------------------------------------------------------------
    '
    Private Function GetRbw(ByRef rbwHz As Double, ByRef auto As Boolean) As Integer
        ' The auto flag changes only for "ON"/"1" or "OFF"/"0" after trimming and upper-casing.
        ' Any other reply, including an empty one after a failed read, leaves auto unchanged.
        ' rbwHz is zeroed before its own query, so a failure at either step leaves 0.
        Dim result As String = ""
        Dim ret As Integer = r.OK
        If ret = r.OK Then
            ret = Write(":BAND:AUTO?")
        End If
        If ret = r.OK Then
            ret = Read(result, 0)
        End If

        Dim res = result.Trim.ToUpper

        Select Case res
            Case "ON", "1"
                auto = True
            Case "OFF", "0"
                auto = False
            Case Else
        End Select

        rbwHz = 0
        If ret = r.OK Then
            ret = Write(":BAND?")
        End If
        If ret = r.OK Then
            ret = Read(result, 0)
        End If
        If ret = r.OK Then
            rbwHz = Val(result)
        End If

        Return ret
    End Function

    '-------------------------------------------------------------------------
    ' 機能     : VBWの設定を行う
    ' 引き数   : vbwHz     -- VBW (単位：Hz)
    '            auto  -- TRUE:オート, FALSE:マニュアル
    ' 返り値   : 成否
    '-------------------------------------------------------------------------
    '
    Private Function SetVbw(ByVal vbwHz As Double, ByVal auto As Boolean) As Integer
        ' Unlike SetRbw, this sends auto-on even in zero span, because it does not check
        ' ZeroSpanMode.
        Dim ret As Integer = r.OK

        If auto Then
            If ret = r.OK Then
                ret = Write(":BAND:VID:AUTO ON")
            End If
        Else
            Dim cmd As String = String.Format(":BAND:VID {0}HZ", vbwHz)
            If ret = r.OK Then
                ret = Write(cmd)
            End If
        End If

        Return ret
    End Function

    '-------------------------------------------------------------------------
    ' 機能     : VBWの取得を行う
    ' 引き数   : vbwHz     -- VBW [Hz]
    '            auto  -- TRUE:オート, FALSE:マニュアル
    ' 返り値   : 成否
    '-------------------------------------------------------------------------
    '
    Private Function GetVbw(ByRef vbwHz As Double, ByRef auto As Boolean) As Integer
        ' Parses the same way as GetRbw: unrecognised auto replies leave the flag unchanged, and
        ' vbwHz ends at 0 if either query fails.
        Dim result As String = ""
        Dim ret As Integer = r.OK

        If ret = r.OK Then
            ret = Write(":BAND:VID:AUTO?")
        End If
        If ret = r.OK Then
            ret = Read(result, 0)
        End If

        Dim res = result.Trim.ToUpper

        Select Case res
            Case "ON", "1"
                auto = True
            Case "OFF", "0"
                auto = False
            Case Else
        End Select

        vbwHz = 0
        If ret = r.OK Then
            ret = Write(":BAND:VID?")
        End If
        If ret = r.OK Then
            ret = Read(result, 0)
        End If
        If ret = r.OK Then
            vbwHz = Val(result)
        End If

        Return ret
    End Function


    '-------------------------------------------------------------------------
    ' 機能     : ポイント数の設定を行う
    ' 引き数   : points	-- ポイント数
    ' 返り値   : 成否
    '-------------------------------------------------------------------------
    '
    Private Function SetSweepPoints(ByVal points As Integer) As Integer
        Return r.OK
    End Function

    '-------------------------------------------------------------------------
    ' 機能     : ポイント数の取得を行う
    ' 引き数   : points	-- ポイント数
    ' 返り値   : 成否
    '-------------------------------------------------------------------------
    '
    Private Function GetSweepPoints(ByRef points As Integer) As Integer
        Dim ret As Integer = r.OK
        ' Reports the fixed 461 without asking the instrument, matching the value SetDefaults and
        ' ReadParams store.
        points = TracePointsMax
        Return ret
    End Function

    ''' <summary>
    ''' Setup sets this from start == stop, and SetRbw and SetSweepTime read it. It keeps its last
    ''' value between Setup calls.
    ''' </summary>
    Private ZeroSpanMode As Boolean

    '-------------------------------------------------------------------------
    ' 機能     : スイープタイムの設定を行う
    ' 引き数   : timeSec	-- スイープタイム [sec] 
    '             auto -- TRUE:オート, FALSE:マニュアル
    ' 返り値   : 成否
    '-------------------------------------------------------------------------
    '
    Private Function SetSweepTime(ByVal timeSec As Double, ByVal auto As Boolean) As Integer
        ' In zero span, an auto request sends nothing. Manual first turns auto off and then sends
        ' the seconds with the invariant culture, so 0.125 goes out as ":SWE:TIME 0.125" with a
        ' decimal point in any locale.
        Dim ret As Integer = r.OK

        If auto Then
            If Not ZeroSpanMode Then
                If ret = r.OK Then
                    ret = Write(":SWE:TIME:AUTO ON")
                End If
            End If
        Else
            If ret = r.OK Then
                ret = Write(":SWE:TIME:AUTO OFF")
            End If
            Dim cmd As String = String.Format(Globalization.CultureInfo.InvariantCulture, ":SWE:TIME {0}", timeSec)
            If ret = r.OK Then
                ret = Write(cmd)
            End If
        End If

        Return ret
    End Function

    '-------------------------------------------------------------------------
    ' 機能     : スイープタイムの取得を行う
    ' 引き数   : timeSec	-- スイープタイム [sec]
    '             auto  -- TRUE:オート, FALSE:マニュアル
    ' 返り値   : 成否
    '-------------------------------------------------------------------------
    '
    Private Function GetSweepTime(ByRef timeSec As Double, ByRef auto As Boolean) As Integer
        ' The reply is in seconds and is parsed with Val. timeSec is zeroed before its query, and
        ' the auto flag follows the same ON/1 and OFF/0 mapping as GetRbw.
        Dim ret As Integer = r.OK
        Dim result As String = ""

        If ret = r.OK Then
            ret = Write(":SWE:TIME:AUTO?")
        End If
        If ret = r.OK Then
            ret = Read(result, 0)
        End If

        Dim res = result.Trim.ToUpper

        Select Case res
            Case "ON", "1"
                auto = True
            Case "OFF", "0"
                auto = False
            Case Else
        End Select

        timeSec = 0
        If ret = r.OK Then
            ret = Write(":SWE:TIME?")
        End If
        If ret = r.OK Then
            ret = Read(result, 0)
        End If
        If ret = r.OK Then
            timeSec = Val(result)
        End If

        Return ret
    End Function

    '-------------------------------------------------------------------------
    ' 機能     : ディテクタの設定を行う
    ' 引き数   : Detector  -- ディテクタ[Definition.DETECTOR*
    ' 返り値   : 成否
    '-------------------------------------------------------------------------
    '
    Private Function SetDetector(ByVal detector As SaParameter.DetectorType) As Integer
        ' Five detector types map to their mnemonics. Any other type, such as QuasiPeak, returns
        ' r.OK without sending anything, which leaves the instrument's detector as it was.
        Dim ret As Integer = r.OK
        Dim det As String = ""
        Dim cmd As String = ""

        Select Case detector
            Case SaParameter.DetectorType.Normal
                det = "NORM"
            Case SaParameter.DetectorType.Average
                det = "AVER"
            Case SaParameter.DetectorType.Positive
                det = "POS"
            Case SaParameter.DetectorType.Sample
                det = "SAMP"
            Case SaParameter.DetectorType.Negative
                det = "NEG"
            Case Else
                Return ret
        End Select

        cmd = String.Format(":DET {0}", det)
        If ret = r.OK Then
            ret = Write(cmd)
        End If

        Return ret
    End Function

    '-------------------------------------------------------------------------
    ' 機能     : ディテクタの取得を行う
    ' 引き数   : detector  -- ディテクタ[Definition.DETECTOR*
    ' 返り値   : 成否
    '-------------------------------------------------------------------------
    '
    Private Function GetDetector(ByRef detector As SaParameter.DetectorType) As Integer
        ' Eight mnemonics are recognised, and an unknown reply maps to Positive. A failed write or
        ' read leaves detector as the caller passed it.
        Dim ret As Integer = r.OK
        Dim result As String = ""

        If ret = r.OK Then
            ret = Write(":DET?")
        End If
        If ret = r.OK Then
            ret = Read(result, 0)
        End If
        If ret = r.OK Then
            Dim res = result.Trim.ToUpper

            Select Case res 'QPE:Quasi Peak
                Case "NORM"
                    detector = SaParameter.DetectorType.Normal
                Case "AVER"
                    detector = SaParameter.DetectorType.Average
                Case "POS"
                    detector = SaParameter.DetectorType.Positive
                Case "SAMP"
                    detector = SaParameter.DetectorType.Sample
                Case "NEG"
                    detector = SaParameter.DetectorType.Negative
                Case "QPE"
                    detector = SaParameter.DetectorType.QuasiPeak
                Case "EAV"
                    detector = SaParameter.DetectorType.EmiAverage
                Case "RAV"
                    detector = SaParameter.DetectorType.RmsAverage
                Case Else
                    detector = SaParameter.DetectorType.Positive
            End Select
        End If

        Return ret
    End Function


    '-------------------------------------------------------------------------
    ' 機能     : アッテネータの設定を行う。
    ' 引き数   : attDb	-- アッテネータ [dB]
    '            auto  -- TRUE:オート, FALSE:マニュアル
    ' 返り値   : 成否
    '-------------------------------------------------------------------------
    '
    Private Function SetAttenuator(ByVal attDb As Double, ByVal auto As Boolean) As Integer
        ' Auto sends only the auto-on command. Manual sends the dB value formatted with the
        ' current culture, e.g. 20 gives ":POW:ATT 20".
        Dim ret As Integer = r.OK

        If auto Then
            If ret = r.OK Then
                ret = Write(":POW:ATT:AUTO ON")
            End If
        Else
            Dim cmd As String = String.Format(":POW:ATT {0}", attDb)
            If ret = r.OK Then
                ret = Write(cmd)
            End If
        End If

        Return ret
    End Function

    '-------------------------------------------------------------------------
    ' 機能     : アッテネータの取得を行う
    ' 引き数   : attDb	-- アッテネータ [dB]
    '            auto  -- TRUE:オート, FALSE:マニュアル
    ' 返り値   : 成否
    '-------------------------------------------------------------------------
    '
    Private Function GetAttenuator(ByRef attDb As Double, ByRef auto As Boolean) As Integer
        ' The auto flag is parsed as in GetRbw, and attDb is zeroed before its query, so a failure
        ' at either step leaves 0.
        Dim result As String = ""
        Dim ret As Integer = r.OK

        If ret = r.OK Then
            ret = Write(":POW:ATT:AUTO?")
        End If
        If ret = r.OK Then
            ret = Read(result, 0)
        End If

        Dim res = result.Trim.ToUpper

        Select Case res
            Case "ON", "1"
                auto = True
            Case "OFF", "0"
                auto = False
            Case Else
        End Select

        attDb = 0
        If ret = r.OK Then
            ret = Write(":POW:ATT?")
        End If
        If ret = r.OK Then
            ret = Read(result, 0)
        End If
        If ret = r.OK Then
            attDb = Val(result)
        End If

        Return ret
    End Function

    '-------------------------------------------------------------------------
    ' 機能     : Reference Levelの設定を行う。
    ' 引き数   : level	-- Reference Level[dB]
    '
    ' 返り値   : 成否
    '-------------------------------------------------------------------------
    '
    Private Function SetReferenceLevel(ByVal level As Double, Optional traceNum As Integer = 1) As Integer
        ' traceNum fills the window index, and the level uses the invariant culture. For example,
        ' -20 with the default traceNum 1 gives ":DISP:WIND1:TRAC:Y:RLEV -20".
        Dim ret As Integer = r.OK

        Dim cmd As String = String.Format(Globalization.CultureInfo.InvariantCulture, ":DISP:WIND{0}:TRAC:Y:RLEV {1}", traceNum, level)
        If ret = r.OK Then
            ret = Write(cmd)
        End If
        Return ret
    End Function

    ''-------------------------------------------------------------------------
    ' 機能     : Reference Levelの取得を行う
    ' 引き数   : level	-- Reference Level[dB]
    ' 返り値   : 成否
    '-------------------------------------------------------------------------
    '
    Private Function GetReferenceLevel(ByRef level As Double, Optional traceNum As Integer = 1) As Integer
        ' The same window index as SetReferenceLevel is queried; on failure, level keeps its
        ' incoming value.
        Dim ret As Integer = r.OK
        Dim res As String = ""

        Dim cmd As String = String.Format(":DISP:WIND{0}:TRAC:Y:RLEV?", traceNum)
        If ret = r.OK Then
            ret = Write(cmd)
        End If
        If ret = r.OK Then
            ret = Read(res, 0)
        End If
        If ret = r.OK Then
            level = Val(res)
        End If
        Return ret
    End Function

    ''-------------------------------------------------------------------------
    ' 機能     : Reference Levelオフセットの設定を行う。
    ' 引き数   : level	-- Reference Levelオフセット[dB]
    '
    ' 返り値   : 成否
    '-------------------------------------------------------------------------
    '
    Private Function SetReferenceLevelOffset(ByVal level As Double, Optional traceNum As Integer = 1) As Integer
        ' Setup writes the offset before the reference level. For example, 2.5 with window 1 gives
        ' ":DISP:WIND1:TRAC:Y:RLEV:OFFS 2.5".
        Dim ret As Integer = r.OK

        Dim cmd As String = String.Format(Globalization.CultureInfo.InvariantCulture, ":DISP:WIND{0}:TRAC:Y:RLEV:OFFS {1}", traceNum, level)
        If ret = r.OK Then
            ret = Write(cmd)
        End If
        Return ret
    End Function

    ''-------------------------------------------------------------------------
    ' 機能     : Reference Levelオフセットの取得を行う
    ' 引き数   : level	-- Reference Levelオフセット[dB]
    ' 返り値   : 成否
    '-------------------------------------------------------------------------
    '
    Private Function GetReferenceLevelOffset(ByRef level As Double, Optional traceNum As Integer = 1) As Integer
        Dim ret As Integer = r.OK
        Dim res As String = ""

        Dim cmd As String = String.Format(":DISP:WIND{0}:TRAC:Y:RLEV:OFFS?", traceNum)
        If ret = r.OK Then
            ret = Write(cmd)
        End If
        If ret = r.OK Then
            ret = Read(res, 0)
        End If
        If ret = r.OK Then
            level = Val(res)
        End If
        Return ret
    End Function


    '-------------------------------------------------------------------------
    ' 機能     : アベレージ回数の設定を行う
    ' 引き数   : count	-- アベレージ回数
    ' 返り値   : 成否
    '-------------------------------------------------------------------------
    '
    Private Function SetAverageCount(ByVal count As Integer) As Integer
        ' A count above zero sets the count and then enables averaging, so 10 sends
        ' ":AVER:TRAC:COUN 10" and then state ON. Zero or a negative count sets the count to 1 and
        ' disables averaging, which Setup uses to clear averaging outside Average mode.
        Dim ret As Integer = r.OK

        Dim cmd As String
        If count > 0 Then
            cmd = String.Format(":AVER:TRAC:COUN {0}", count)
            If ret = r.OK Then
                ret = Write(cmd)
            End If

            cmd = String.Format(":AVER:TRAC:STAT ON")
            If ret = r.OK Then
                ret = Write(cmd)
            End If
        Else
            cmd = String.Format(":AVER:TRAC:COUN 1")
            If ret = r.OK Then
                ret = Write(cmd)
            End If

            cmd = String.Format(":AVER:TRAC:STAT OFF")
            If ret = r.OK Then
                ret = Write(cmd)
            End If
        End If

        Return ret
    End Function

    '-------------------------------------------------------------------------
    ' 機能     : アベレージ回数の取得を行う
    ' 引き数   : count	-- アベレージ回数
    ' 返り値   : 成否
    '-------------------------------------------------------------------------
    '
    Private Function GetAverageCount(ByRef count As Integer) As Integer
        ' count is zeroed first, so a failed query reports 0. Val followed by CInt turns a reply
        ' such as "10" into 10.
        Dim ret As Integer = r.OK
        Dim res As String = ""

        count = 0
        If ret = r.OK Then
            ret = Write(":AVER:TRAC:COUN?")
        End If
        If ret = r.OK Then
            ret = Read(res, 0)
        End If
        If ret = r.OK Then
            count = CInt(Val(res))
        End If

        Return ret
    End Function


    '-------------------------------------------------------------------------
    ' 機能     : ホールド回数の設定を行う
    ' 引き数   : count	-- ホールド回数
    ' 返り値   : 成否
    '-------------------------------------------------------------------------
    '
    Private Function SetHoldCount(ByVal count As Integer) As Integer
        ' Same pattern as SetAverageCount for the hold counter: a positive count sets and enables
        ' it, and anything else resets it to 1 and disables it.
        Dim ret As Integer = r.OK

        Dim cmd As String
        If count > 0 Then
            cmd = String.Format(":TRAC:HOLD:COUN {0}", count)
            If ret = r.OK Then
                ret = Write(cmd)
            End If

            cmd = String.Format(":TRAC:HOLD:COUN:STAT ON")
            If ret = r.OK Then
                ret = Write(cmd)
            End If
        Else
            cmd = String.Format(":TRAC:HOLD:COUN 1")
            If ret = r.OK Then
                ret = Write(cmd)
            End If

            cmd = String.Format(":TRAC:HOLD:COUN:STAT OFF")
            If ret = r.OK Then
                ret = Write(cmd)
            End If

        End If

        Return ret
    End Function

    '-------------------------------------------------------------------------
    ' 機能     : ホールド回数の取得を行う
    ' 引き数   : count	-- ホールド回数
    ' 返り値   : 成否
    '-------------------------------------------------------------------------
    '
    Private Function GetHoldCount(ByRef count As Integer) As Integer
        ' count is zeroed first, so a failed query reports 0. Otherwise the reply is converted
        ' with Val and CInt, as in GetAverageCount.
        Dim ret As Integer = r.OK
        Dim res As String = ""

        count = 0
        If ret = r.OK Then
            ret = Write(":TRAC:HOLD:COUN?")
        End If
        If ret = r.OK Then
            ret = Read(res, 0)
        End If
        If ret = r.OK Then
            count = CInt(Val(res))
        End If

        Return ret
    End Function


    '-------------------------------------------------------------------------
    ' 機能     : パラメータ[TRACE_MODE]を設定する
    ' 引き数   : typeNum	-- Write = 0, MaxHold = 1, MinHold = 2, Average = 3
    ' 返り値   : 成否
    '-------------------------------------------------------------------------
    '
    Private Function SetTraceModeType(ByVal type As SaParameter.TraceModeType) As Integer
        ' Write and Average both send "WRIT", and averaging is controlled separately through
        ' SetAverageCount. A mode outside the three cases leaves mode empty, and the command is
        ' then sent with no argument.
        Dim ret As Integer = r.OK
        Dim mode As String = ""
        Select Case type
            Case SaParameter.TraceModeType.Write, SaParameter.TraceModeType.Average
                mode = "WRIT"
            Case SaParameter.TraceModeType.MaxHold
                mode = "MAXH"
            Case SaParameter.TraceModeType.MinHold
                mode = "MINH"
        End Select

        Dim cmd = String.Format(":TRAC:MODE {0}", mode)
        If ret = r.OK Then
            ret = Write(cmd)
        End If

        Return ret
    End Function


    '-------------------------------------------------------------------------
    ' 機能     : パラメータ[TRACE_MODE]を取得する
    ' 引き数   : typeNum	-- Write = 0, MaxHold = 1, MinHold = 2, Average = 3
    ' 返り値   : 成否
    '-------------------------------------------------------------------------
    '
    Private Function GetTraceModeType(ByRef type As SaParameter.TraceModeType) As Integer
        ' Both short and long mnemonics are accepted, and an unknown reply maps to Write. A failed
        ' write or read leaves type as the caller passed it.
        Dim ret As Integer = r.OK
        Dim res As String = ""

        Dim cmd = String.Format(":TRAC:MODE?")
        If ret = r.OK Then
            ret = Write(cmd)
        End If
        If ret = r.OK Then
            ret = Read(res, 0)
        End If
        If ret = r.OK Then
            Dim mode = res.Trim.ToUpper

            Select Case mode
                Case "WRIT", "WRITE"
                    type = SaParameter.TraceModeType.Write
                Case "MAXH", "MAXHOLD"
                    type = SaParameter.TraceModeType.MaxHold
                Case "MINH", "MINHOLD"
                    type = SaParameter.TraceModeType.MinHold
                Case Else
                    type = SaParameter.TraceModeType.Write
            End Select
        End If

        ' Average has no trace-mode mnemonic, so a Write result is refined by querying the
        ' averaging state. Only an exact "ON" reply turns it into Average.
        If type = SaParameter.TraceModeType.Write Then
            '平均化が掛かっていない時に限る。
            If ret = r.OK Then
                ret = Write(":AVER:TRAC:STAT?")
            End If
            If ret = r.OK Then
                ret = Read(res, 0)
            End If

            If res = "ON" Then
                type = SaParameter.TraceModeType.Average
            End If
        End If


        Return ret
    End Function


    '-------------------------------------------------------------------------
    ' 機能     : 単位の設定を行う（表示単位）
    '             他の単位設定も連動して変わる
    ' 引き数   : unit	-- 単位（dBm, dBmV, dBuV, dBuVm, dBuA, dBuAm, dBpT, dBG)
    ' 返り値   : 成否
    '-------------------------------------------------------------------------
    '
    Private Function SetLevelUnit(ByVal unit As String) As Integer
        ' The unit is upper-cased before sending, e.g. "dBm" gives ":UNIT:POW DBM". A unit of
        ' Nothing throws at ToUpper.
        Dim ret As Integer = r.OK
        Dim u As String = unit.ToUpper
        Dim cmd As String = String.Format(":UNIT:POW {0}", u)
        If ret = r.OK Then
            ret = Write(cmd)
        End If

        Return ret
    End Function

    '-------------------------------------------------------------------------
    ' 機能     : 単位の取得を行う（表示単位）
    ' 引き数   : unit	-- 単位（dBm, dBmV, dBuV, dBuVm, dBuA, dBuAm, dBpT,dBG)
    ' 返り値   : 成否
    '-------------------------------------------------------------------------
    '
    Private Function GetLevelUnit(ByRef unit As String) As Integer
        ' Upper-case replies map back to mixed-case names, and field-strength units gain "/m", so
        ' "DBUVM" gives "dBuV/m". An unknown reply becomes "dBm", and a failed query leaves unit
        ' unchanged.
        Dim ret As Integer = r.OK
        Dim res As String = ""

        If ret = r.OK Then
            ret = Write(":UNIT:POW?")
        End If
        If ret = r.OK Then
            ret = Read(res, 0)
        End If
        If ret = r.OK Then
            Dim u = res.Trim.ToUpper
            Select Case u
                Case "DBM"
                    unit = "dBm"
                Case "DBMV"
                    unit = "dBmV"
                Case "DBMA"
                    unit = "dBmA"
                Case "V"
                    unit = "V"
                Case "W"
                    unit = "W"
                Case "A"
                    unit = "A"
                Case "DBUV"
                    unit = "dBuV"
                Case "DBUA"
                    unit = "dBuA"
                Case "DBUVM"
                    unit = "dBuV/m"
                Case "DBUAM"
                    unit = "dBuA/m"
                Case "DBPT"
                    unit = "dBpT"
                Case "DBG"
                    unit = "dBG"
                Case Else
                    unit = "dBm"
            End Select
        End If

        Return ret
    End Function


    '-------------------------------------------------------------------------
    ' 機能     : 連続スイープ設定を行う
    ' 返り値   : 成否
    '-------------------------------------------------------------------------
    '
    Private Function ContinuousSweep() As Integer
        ' Turns continuous initiation on, so the instrument keeps sweeping without ":INIT:IMM".
        Return Write(":INIT:CONT ON")
    End Function

    '-------------------------------------------------------------------------
    ' 機能     : 単発スイープ設定を行う
    ' 返り値   : 成否
    '-------------------------------------------------------------------------
    '
    Private Function SingleSweep() As Integer
        ' Turns continuous initiation off, so each ":INIT:IMM" sent by Sweep starts a single
        ' sweep.
        Return Write(":INIT:CONT OFF")
    End Function

    '-------------------------------------------------------------------------
    ' 機能     : アライメントのオート設定を行う
    ' 引き数   : auto ---- TRUE：オート，FALSE：マニュアル
    ' 返り値   : 成否
    '-------------------------------------------------------------------------
    '
    Private Function SetAutoAlignment(ByVal auto As Boolean) As Integer
        Return r.OK
    End Function

    '-------------------------------------------------------------------------
    ' 機能     : 内部プリアンプのON/OFFを設定する
    ' 引き数   : setting	-- 設定可能（"Off", "On"）
    ' 返り値   : 成否
    '-------------------------------------------------------------------------
    '
    Private Function SetInternalPreAmp(ByVal setting As String) As Integer
        ' Only the exact, case-sensitive strings "Off" and "On" send a gain command. Any other
        ' string sends nothing and returns r.OK.
        Dim ret As Integer = r.OK

        Select Case setting
            Case "Off"
                If ret = r.OK Then
                    ret = Write(":POW:GAIN OFF")
                End If
            Case "On"
                If ret = r.OK Then
                    ret = Write(":POW:GAIN ON")
                End If
            Case Else
        End Select

        Return ret
    End Function

    '-------------------------------------------------------------------------
    ' 機能     : 内部プリアンプのON/OFFの取得を行う
    ' 引き数   : setting  -- 設定値（"Off", "On"）
    ' 返り値   : 成否
    '-------------------------------------------------------------------------
    '
    Private Function GetInternalPreAmp(ByRef setting As String) As Integer
        ' If the write fails, the read is skipped and the reply stays empty. An empty or unknown
        ' reply maps to "Off", so a failed query reads as preamp off while ret carries the error.
        Dim ret As Integer = r.OK
        Dim result As String = ""

        Dim cmd As String = String.Format(":POW:GAIN?")
        If ret = r.OK Then
            ret = Write(cmd)
        End If
        If ret = r.OK Then
            ret = Read(result, 0)
        End If

        Dim res = result.Trim.ToUpper

        Select Case res
            Case "OFF", "0"
                setting = "Off"
            Case "ON", "1"
                setting = "On"
            Case Else
                setting = "Off"
        End Select

        Return ret
    End Function

    '-------------------------------------------------------------------------
    ' 機能     : インストルメントの状態を問い合わせる
    ' 引き数   : uncal -- TRUE：アンキャル状態，FALSE：キャル済み
    ' 返り値   : 成否
    '-------------------------------------------------------------------------
    '
    Private Function GetUncalState(ByRef uncal As Boolean)
        Return r.OK
    End Function

    '-------------------------------------------------------------------------
    ' 機能     : RFカップリングの設定
    ' 引き数   : setting	-- 設定値 "AC"/"DC"
    ' 返り値   : 成否
    '-------------------------------------------------------------------------
    Private Function SetRfCupling(ByVal setting As String) As Integer
        'このスペクトラムアナライザには、Rfカップリングの設定を行うコマンドがない。
        Return r.OK
    End Function

    '-------------------------------------------------------------------------
    ' 機能     : RFカップリングの取得
    ' 引き数   : setting	-- 設定値 "AC"/"DC"
    ' 返り値   : 成否
    '-------------------------------------------------------------------------
    Private Function GetRfCupling(ByRef setting As String) As Integer
        Dim ret As Integer = r.OK
        ' Always reports "-" without querying the instrument.
        setting = "-"

        Return ret
    End Function

End Class
