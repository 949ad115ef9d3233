' Drives a magnetic field tester through a helper application that this class starts and then
' reaches over a socket client. Open parses "host:port", closes any earlier session, launches the
' application, waits 18 seconds and connects. Setup, MeasureStart, MeasureOne, MeasureStop and
' SetKeyLock send text commands to the application. SocktNotice_event parses the replies into the
' Rcv properties, and GetData hands a stored long trace to the caller once. Every command method
' needs a successful live Open first, because SockCli stays Nothing until then.
Imports Plugin
Imports Plugin.Driver

Public Class Elt400w7904A
    Inherits InstDriver
    Implements IMagneticFieldTester

    ''' <summary>
    ''' Handle of the helper application started by Open; Close asks it to close its main window and
    ''' kills it if that request fails.
    ''' </summary>
    Private hProcess7904A As Process
    ''' <summary>
    ''' Declared WithEvents so SocktNotice_event receives its notices; Open creates it and Close
    ''' disposes it and sets it back to Nothing.
    ''' </summary>
    Private WithEvents SockCli As ClassSocktClient = Nothing
    ''' <summary>
    ''' Backing value for Port; Open takes its port from the VisaResource string instead.
    ''' </summary>
    Private PortNoValue As Integer = 1

    ''' <summary>
    ''' Set by the event handler on a disconnect (999 and "Disconnect"); ReadError returns both and
    ''' resets them.
    ''' </summary>
    Private ErNo As Integer = 0
    Private ErMsg As String = ""

    ''' <summary>
    ''' GetDataが有効かを表す
    ''' </summary>
    Public Property RcvTraceData As Boolean Implements IMagneticFieldTester.RcvTraceData

    ''' <summary>
    ''' アラーム情報
    ''' </summary>
    Public Property RcvAlarm As Integer Implements IMagneticFieldTester.RcvAlarm

    ''' <summary>
    ''' 測定時間
    ''' </summary>
    Public Property RcvTimeEx As DateTime Implements IMagneticFieldTester.RcvTimeEx

    ''' <summary>
    ''' トレース時間
    ''' </summary>
    Public Property RcvTimeT As DateTime Implements IMagneticFieldTester.RcvTimeT

    ''' <summary>
    ''' 測定値
    ''' </summary>
    Public Property RcvExposure As Double Implements IMagneticFieldTester.RcvExposure

    ''' <summary>
    ''' 単位
    ''' </summary>
    Public Property RcvExpoUnit As Integer Implements IMagneticFieldTester.RcvExpoUnit
    ''' <summary>
    ''' Replaced by a new builder for each long trace, so a builder already handed out through
    ''' GetData is not overwritten by later traces.
    ''' </summary>
    Private RcvData As Text.StringBuilder '取得データ


    ''' <summary>
    ''' 取得データ
    ''' </summary>
    Public ReadOnly Property GetData As Text.StringBuilder Implements IMagneticFieldTester.GetData
        Get
            ' Hands out the trace once: the first read after a trace clears the flag, and later
            ' reads return Nothing until the handler stores another trace.
            If RcvTraceData Then
                RcvTraceData = False
                Return RcvData
            End If
            Return Nothing
        End Get
    End Property


    ''' <summary>
    ''' Each reply is expected as "value,unit,alarm,...". The reply is parsed for the value, unit
    ''' and alarm, the value is scaled by the unit, and the results go into the Rcv properties.
    ''' </summary>
    Private Sub SocktNotice_event(ByVal sender As Object, ByVal e As SocktEventArgs) Handles SockCli.SocktNotice

        Dim DataParam As String = e.Command
        Dim ClientNo As Integer = e.ClientNo
        Dim Prm As Text.StringBuilder = e.Parameter

        Select Case DataParam
            Case "Disconnect"
                ' A disconnect records error 999 in both ErNo and RcvAlarm and returns before
                ' e.Recived is set.
                ErNo = 999 : ErMsg = DataParam : RcvAlarm = ErNo : Exit Sub
            Case "RCV"
                ' Messages longer than 270000 characters are treated as traces, and only their
                ' first 20 characters are split for the header. For "12.5,2,0,..." the exposure
                ' becomes 12.5 / 1000 = 0.0125, the unit is 2 and the alarm is 0.
                If Prm.Length > 270000 Then
                    Dim prm_ary As String() = Prm.ToString(0, 20).Split(CChar(","))
                    RcvAlarm = CInt(prm_ary(2))
                    ' A non-zero alarm is stored, but the previous exposure, times and trace are
                    ' left as they were.
                    If RcvAlarm = 0 Then
                        RcvTimeEx = Now : RcvTimeT = Now : RcvExposure = CDbl(prm_ary(0)) : RcvExpoUnit = CInt(prm_ary(1))
                        ' Unit 1 divides the value by 1,000,000 and unit 2 divides it by 1000.
                        ' Unit 0 and any other code leave the value unchanged.
                        Select Case RcvExpoUnit
                            Case 1
                                RcvExposure = RcvExposure / (1000 * 1000)
                            Case 2
                                RcvExposure = RcvExposure / 1000
                            Case 0
                                'nop
                        End Select
                        ' Copies the whole message, header included, into a buffer sized to its
                        ' length, then raises the flag that GetData checks.
                        RcvData = New Text.StringBuilder(Prm.Length)
                        RcvData.Append(Prm)
                        RcvTraceData = True
                    End If
                Else
                    ' Shorter messages are single readings. Here the whole string is split, and
                    ' only RcvTimeEx is refreshed, not RcvTimeT.
                    Dim prm_ary As String() = Prm.ToString.Split(CChar(","))
                    RcvAlarm = CInt(prm_ary(2))
                    If RcvAlarm = 0 Then
                        RcvExposure = CDbl(prm_ary(0)) : RcvExpoUnit = CInt(prm_ary(1))
                        Select Case RcvExpoUnit
                            Case 1
                                RcvExposure = RcvExposure / (1000 * 1000)
                            Case 2
                                RcvExposure = RcvExposure / 1000
                            Case 0
                                'nop
                        End Select
                        RcvTimeEx = Now
                    End If
                End If

            Case Else
        End Select

        ' Marks every notice except Disconnect as handled, including unrecognised commands.
        e.Recived = True

    End Sub

    ''' <summary>
    ''' アボート
    ''' </summary>
    Public Property IsAbort As Boolean Implements IMagneticFieldTester.IsAbort


    ''' <summary>
    ''' 通信の有無
    ''' </summary>
    Public ReadOnly Property LiveMode As Boolean Implements IMagneticFieldTester.LiveMode
        Get
            Return MyBase.LiveMode
        End Get
    End Property

    ''' <summary>
    ''' ドライバの表示名
    ''' </summary>
    Public ReadOnly Property ModelName As String Implements IMagneticFieldTester.ModelName
        Get
            Return MyBase.ModelName
        End Get
    End Property

    ''' <summary>
    ''' サポートする機種数
    ''' </summary>
    Public ReadOnly Property ModelCount As Integer Implements IMagneticFieldTester.ModelCount
        Get
            ' Matches ModelNameList, which has a name only at index 0.
            Return 1
        End Get
    End Property

    ''' <summary>
    ''' サポートする機種名称リスト
    ''' </summary>
    Public ReadOnly Property ModelNameList(index As Integer) As String Implements IMagneticFieldTester.ModelNameList
        Get
            Select Case index
                Case 0
                    Return "Narda ELT-400+7904A"
                Case Else
                    ' Any index other than 0 gives an empty string.
                    Return ""
            End Select
        End Get
    End Property

    Public Property Port As Integer Implements IMagneticFieldTester.Port
        Get
            Return PortNoValue
        End Get
        Set(value As Integer)
            PortNoValue = value
        End Set
    End Property


    ''' <summary>
    ''' 装置との接続をオープンします。
    ''' </summary>
    ''' <param name="Model">機種名（システムコントローラーと同じ機種名称を指定します）</param>
    ''' <param name="VisaResource">VISAアドレス</param>
    ''' <param name="Live">通信の有無(True:有り; False:無し)</param>
    ''' <returns>ステータス</returns>
    Public Overloads Function Open(Model As String, VisaResource As String, Live As Boolean) As Integer Implements IMagneticFieldTester.Open

        ' The model and live flag are stored before parsing. When Live is False no connection is
        ' made and the method returns 1.
        MyBase.ModelName = Model : MyBase.LiveMode = Live
        Dim ret As Integer = 1

        Try

            'Parse Visa Resource

            Dim VisaResource_ary As String() = VisaResource.Split(CChar(":"))
            ' For "host:5000" the host is "host" and the port is "5000". Without a colon the
            ' second index throws, and the exception is logged and rethrown.
            Dim IPAdrese As String = VisaResource_ary(0)
            Dim Port As String = VisaResource_ary(1)


            'ドライバオープン処理
            If Me.LiveMode Then

                ' Closing first means a repeated Open disposes the previous socket and ends the
                ' previous helper application before starting new ones.
                Close()

                SockCli = New ClassSocktClient
                ' Replies and commands are delimited by a carriage return.
                SockCli.NewLine = vbCr

                'ELT-400COMボードでアクセス
                hProcess7904A = Process.Start("7904A_WM9500_App.exe")

                'app立ち上げの時間待ち
                Wait(18000)

                'COMボードでアクセス
                SockCli.Connect(IPAdrese, CInt(Port)) : ret = 0

            End If

        Catch ex As Exception

            With Err()
                Dim ErNo As Integer = .Number
            End With

            'write to log
            Me.LogError(ex)

            ' Rethrows after logging, so the caller never receives the status 1 on failure.
            Throw ex

        End Try

        ' The status is 0 only after Connect returns in live mode.
        Return ret

    End Function

    ''' <summary>
    ''' 装置との接続をクローズします。
    ''' </summary>
    ''' <returns>ステータス</returns>
    Public Overloads Function Close() As Integer Implements IMagneticFieldTester.Close

        Dim ret As Integer = 0
        Dim sockEx As Exception = Nothing

        ' Socket cleanup and process cleanup are in separate Try blocks, so the application is
        ' still ended when the socket teardown throws.
        Try

            If IsNothing(SockCli) = False Then

                If Me.SockCli.IsConnect Then
                    Me.SockCli.DisConnect()
                End If

                Me.SockCli.Dispose() : Me.SockCli = Nothing
            End If

        Catch ex As Exception
            With Err()
                Dim ErNo As Integer = .Number
            End With

            'write to log
            Me.LogError(ex)

            ' Held back and rethrown only after the process has been dealt with.
            sockEx = ex

        End Try


        Try
            If IsNothing(hProcess7904A) = False Then
                ' CloseMainWindow returns False when the request could not be posted, for example
                ' when the process has no main window; the process is then killed.
                If (hProcess7904A.CloseMainWindow() = False) Then
                    hProcess7904A.Kill()
                End If
                hProcess7904A.Close() : hProcess7904A.Dispose() : hProcess7904A = Nothing
            End If

        Catch ex As Exception

            ' A process cleanup failure is logged and reported through the return value, not
            ' thrown.
            ret = Err.Number()

            'write to log
            Me.LogError(ex)

        End Try

        If IsNothing(sockEx) = False Then Throw sockEx

        Return ret

    End Function

    ''' <summary>
    ''' 装置を初期化します。
    ''' </summary>
    ''' <returns>ステータス</returns>
    Public Function Initialize() As Integer Implements IMagneticFieldTester.Initialize
        Dim ret As Integer = 0

        ' Returns 0 without sending anything to the device.
        Return ret
    End Function

    ''' <summary>
    ''' 測定条件を設定します。
    ''' </summary>
    ''' <param name="prm">測定条件</param>
    ''' <param name="flg">設定状態(True:前回と異なる設定を行った; False:前回と同じ設定のまま)</param>
    ''' <returns>ステータス</returns>
    Public Function Setup(prm As FieldTesterParameter, Optional ByRef flg As Boolean = False) As Integer Implements IMagneticFieldTester.Setup

        ' The command is "SET=" followed by a group flag, the mode, the detector, the low cut, the
        ' range and a trailing flag. Mode 2, detector 1, low cut 0 and range 3 give
        ' "SET=1,2,1,0,3,0". Mode 0 with the same values gives "SET=0,0,1,0,3,1".
        Dim cmd As String = "SET="
        Dim suffix1 As String
        If CInt(prm.OperatingMode) <= 1 Then
            cmd += "0," + CInt(prm.OperatingMode).ToString
            suffix1 = ",1"
        Else
            cmd += "1," + CInt(prm.OperatingMode).ToString
            suffix1 = ",0"
        End If

        cmd += "," + CInt(prm.Detector).ToString
        cmd += "," + CInt(prm.LowCutFreq).ToString
        cmd += "," + CInt(prm.Range).ToString + suffix1

        Try
            ' The current setting is read with a 1000 timeout and compared as exact text. The
            ' command is sent only when it differs or when the caller forces it with flg.
            Dim rcvvalue As String = SockCli.Query("SET?", 1000)

            If flg = True Or (cmd <> rcvvalue) Then
                ' flg is set to True only when the command is sent; otherwise it keeps the value
                ' the caller passed in.
                SockCli.Send0(cmd) : flg = True
            End If
            Return 0

        Catch ex As Exception
            'write to log
            Me.LogError(ex)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' 測定を実行します。
    ''' </summary>
    ''' <returns>ステータス</returns>
    ''' <param name="result">取得データ</param>
    ''' <param name="unit">単位</param>
    Public Overloads Function Measure(ByRef result As Double, ByRef unit As String) As Integer Implements IMagneticFieldTester.Measure
        Dim ret As Integer = 0

        ' Returns 0 in every case and leaves result and unit untouched.
        If LiveMode = False Then ret = 0 'Visualizerの無い開発用

        Return ret
    End Function

    ''' <summary>
    ''' 装置のエラーを取得します。
    ''' </summary>
    ''' <param name="code">装置のエラー番号</param>
    ''' <param name="message">装置のエラーメッセージ</param>
    ''' <returns>ステータス</returns>
    Public Overloads Function ReadError(ByRef code As Integer, ByRef message As String) As Integer Implements IMagneticFieldTester.ReadError
        Dim ret As Integer = 0

        ' Reading clears the error, so a second call returns 0 and an empty message until the next
        ' disconnect.
        code = ErNo : message = ErMsg : ErNo = 0 : ErMsg = ""

        Return ret
    End Function

    ''' <summary>
    ''' 取得完了を待ちます。
    ''' </summary>
    ''' <returns>ステータス</returns>
    Public Function WaitDone() As Integer Implements IMagneticFieldTester.WaitDone
        Dim ret As Integer = 0

        ' Returns 0 at once without waiting.
        Return ret
    End Function

    ''' <summary>
    ''' 装置の自己診断を実行します。
    ''' </summary>
    ''' <returns>ステータス</returns>
    Public Function UnitTest() As Integer Implements IMagneticFieldTester.UnitTest

        Dim ret As Integer = 0

        ' Returns 0 without running any test.
        Return ret
    End Function

    Public Sub MeasureOne() Implements IMagneticFieldTester.MeasureOne

        'マニュアルトリガコマンドを送信する
        If Me.LiveMode Then
            Try
                ' Cleared before the trigger, so GetData returns Nothing until the handler stores
                ' the trace that this trigger produces.
                RcvTraceData = False
                ' Nothing is sent when not live.
                SockCli.Send("TRIG=")

                'localでは、マニュアルトリガを行わない（マニュアルトリガすると内部メモリの中身が殺されてしまう）
            Catch ex As Exception
                Me.LogError(ex) '失敗した場合にはエラーログとしてたれ流し
                Throw ex
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Start trace
    ''' </summary>
    ''' <param name="Prm"></param>
    ''' <remarks>Strart command has retrun value so waiting response</remarks>
    Public Sub MeasureStart(Prm As Integer) Implements IMagneticFieldTester.MeasureStart
        If Me.LiveMode Then
            Try
                ' The integer argument is appended as text, so 5 gives "START=5".
                SockCli.Send("START=" + Prm.ToString)
            Catch ex As Exception
                Me.LogError(ex) '失敗した場合にはエラーログとしてたれ流し
                Throw ex
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Stop trace
    ''' </summary>
    ''' <remarks>Stop command has return value so waiting response</remarks>
    Public Sub MeasureStop() Implements IMagneticFieldTester.MeasureStop
        If Me.LiveMode Then
            Try
                SockCli.Send("STOP=")
            Catch ex As Exception
                Me.LogError(ex) '失敗した場合にはエラーログとしてたれ流し
                Throw ex
            End Try
        End If
    End Sub

    Public Sub SetKeyLock(status As Boolean) Implements IMagneticFieldTester.SetKeyLock
        If Me.LiveMode Then
            Try
                Dim str As String
                ' True sends KEYLOCK=0 and False sends KEYLOCK=1.
                If status Then
                    str = "KEYLOCK=0"
                Else
                    str = "KEYLOCK=1"
                End If
                SockCli.Send0(str)
            Catch ex As Exception
                Me.LogError(ex) '失敗した場合にはエラーログとしてたれ流し
                Throw ex
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Get battery status and strength
    ''' </summary>
    ''' <returns>1=low</returns>
    Public Function GetBatteryStatus() As Integer Implements IMagneticFieldTester.GetBatteryStatus
        If Me.LiveMode Then
            Try
                ' Takes the fifth character of the reply as the status. A reply beginning "BAT=1"
                ' yields 1. A reply shorter than five characters throws, and the exception is
                ' logged and rethrown.
                GetBatteryStatus = CInt(SockCli.Query("BAT?", 300).Substring(4, 1))
            Catch ex As Exception
                Me.LogError(ex) '失敗した場合にはエラーログとしてたれ流し
                Throw ex
            End Try
        Else
            ' Offline the battery is always reported as 0.
            GetBatteryStatus = 0
        End If
    End Function

    ''' <summary>
    ''' Return ID string
    ''' </summary>
    ''' <returns></returns>
    Public Function GetIDN() As String Implements IMagneticFieldTester.GetIDN
        If Me.LiveMode Then
            Try
                GetIDN = SockCli.Query("IDN?", 1000)
            Catch ex As Exception
                Me.LogError(ex) '失敗した場合にはエラーログとしてたれ流し
                Throw ex
            End Try
        Else
            ' Offline a fixed identification string is returned without any query.
            GetIDN = "NARDA-STS,ELT-400,2304/01,N-0318,SW-V2.2"
        End If
    End Function
End Class
