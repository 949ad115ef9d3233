' Wraps one magnetic-field tester plugin so that callers get a single object to work with. Open
' finds and instantiates every plugin, keeps the first one whose model list holds the model, and
' connects it over a serial port or an address string. Initialize must follow in live mode,
' because it reads the device identity and builds the mode names and spectrum lines that
' SpecLineSave and ICNIRP_Year rely on. Most other members forward to the selected plugin (TsObj)
' only when it reports live mode, so without a live connection they return 0, False or Nothing.
Option Compare Text

Imports System.Runtime.InteropServices.Marshal
Imports Plugin.Driver
Imports Plugin.Common
Imports System.IO
Imports System.Text

Public Class PluginTester

    ''' <summary>
    ''' Plugins holds one instance per discovered plugin, and TsObj points at the entry chosen by
    ''' ModelIndex; nearly every member below goes through TsObj.
    ''' </summary>
    Dim Plugins() As IMagneticFieldTester
    Dim ModelIndex As Integer = -1
    Dim TsObj As IMagneticFieldTester

    ''' <summary>
    ''' Keeps this placeholder until a live Initialize finds a year in the first matching mode name.
    ''' </summary>
    Dim _ICNIRP_Year As String = "xxxx"

    ''' <summary>
    ''' オープン中のIPアドレスを引き当てる
    ''' </summary>
    ''' <remarks></remarks>
    Dim IpandPortValue As String = ""

    ''' <summary>
    ''' ModeItem and ModeItemSpec are filled in step by Initialize, so index n of each describes the
    ''' same mode; ModeItemSpec stays Nothing until Initialize runs in live mode.
    ''' </summary>
    Dim ModeItem As New List(Of String)
    Dim ModeItemSpec As List(Of List(Of PointF))
    Dim _CheckBatt As Integer
    Private Sub FindPlugins(ByVal Model As String)
        'プラグインの検索
        Dim foundPlugins As PluginTesterInfo() = PluginTesterInfo.FindPlugins()

        '見つかったプラグインのインスタンスを作成する
        ReDim Preserve Plugins(foundPlugins.Length - 1)
        Dim i As Integer
        ' Every call creates fresh instances. If no plugins are found, the array is resized to
        ' Length 0 (upper bound -1), this loop does not run, and FindModel leaves ModelIndex at
        ' -1.
        For i = 0 To Plugins.Length - 1
            Plugins(i) = foundPlugins(i).CreateInstance()
        Next

        Call FindModel(Model)
    End Sub

    Private Sub FindModel(ByVal Model As String)

        ' Exit For leaves only the inner loop, so when several plugins list the same model, the
        ' last one wins. Names compare case-insensitively under Option Compare Text. ModelIndex
        ' is reset first, so it stays -1 when no plugin lists the model.
        ModelIndex = -1
        For i As Integer = 0 To Plugins.Length - 1
            For id As Integer = 0 To Plugins(i).ModelCount - 1
                If Model = Plugins(i).ModelNameList(id) Then
                    ModelIndex = i
                    Exit For
                End If
            Next
        Next
    End Sub

    Property IsAbort As Boolean
        Get
            ' With no tester selected yet, reading gives False and writing is ignored.
            If Not (IsNothing(TsObj)) Then
                Return (TsObj.IsAbort)
            Else
                Return (False)
            End If
        End Get
        Set(ByVal value As Boolean)
            If Not (IsNothing(TsObj)) Then
                TsObj.IsAbort = value
            End If
        End Set
    End Property
    Public ReadOnly Property LiveMode As Boolean
        Get
            Dim RetB As Boolean = False
            ' False before any Open selects a tester, which turns every live-gated member below
            ' into a no-op.
            If Not (IsNothing(TsObj)) Then
                RetB = TsObj.LiveMode
            End If
            Return (RetB)
        End Get
    End Property

    ''' <summary>
    '''Icnirpの年代情報
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property [ICNIRP_Year] As String
        Get
            Return _ICNIRP_Year
        End Get
    End Property

    ''' <summary>
    ''' 磁界テスタとのオープン
    ''' </summary>
    ''' <param name="Model"></param>
    ''' <param name="PortNo"></param>
    ''' <param name="MsgStr"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Open(ByVal Model As String, ByVal PortNo As Integer, ByVal LiveMode As Boolean, Optional ByRef MsgStr As String = "") As Integer
        Dim RetI As Integer = 0

        Call FindPlugins(Model)
        ' An unknown model returns -1 before any connection is tried, leaving TsObj and IsOpen_ as
        ' they were.
        If ModelIndex < 0 Then
            Return (-1)
        End If

        TsObj = Plugins(ModelIndex)

        'テスタへの接続
        Dim ResourceText As String
        ' The serial resource is built from the port number, and the line settings are fixed here
        ' rather than passed in.
        ResourceText = InstDriver.CreateResourceStringForRs232c(PortNo)

        Dim OptionText As String
        OptionText = "19200/8/1/None/None"

        ' Each step runs only while RetI stays 0, so the first nonzero code from the plugin's Open
        ' or Initialize is returned and the later steps are skipped; Port is recorded only on
        ' success, and the serial ReOpen compares against it.
        If RetI = 0 Then
            RetI = TsObj.Open(ResourceText, OptionText, LiveMode)
        End If

        'テスタの初期化
        If RetI = 0 Then
            RetI = TsObj.Initialize()
        End If

        'RS232COM port set
        If RetI = 0 Then
            TsObj.Port = PortNo
        End If
        IsOpen_ = (RetI = 0)
        Return (RetI)

    End Function


    ''' <summary>
    ''' 磁界テスタとのオープン
    ''' </summary>
    ''' <param name="Model"></param>
    ''' <param name="IPandPort"></param>
    ''' <param name="MsgStr"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Open(ByVal Model As String, ByVal IPandPort As String, ByVal LiveMode As Boolean, Optional ByRef MsgStr As String = "") As Integer
        Dim RetI As Integer = 0
        ' Any exception is logged and turned into -1; the early -1 for an unknown model leaves
        ' through the Try without updating IsOpen_.
        Try
            'プラグインの検索
            Logging.Write("ELT-400+7904A : プラグインの検索", Logging.Level.Msg)
            FindPlugins(Model)
            If ModelIndex < 0 Then
                Return (-1)
            End If
            'テスタ操作オブジェクトの設定
            Logging.Write("ELT-400+7904A : テスター操作オブジェクトの設定", Logging.Level.Msg)
            TsObj = Plugins(ModelIndex)
            Logging.Write("ELT-400+7904A : オープン", Logging.Level.Msg)
            If RetI = 0 Then
                ' This overload passes the model name as the first argument, where the serial
                ' overload passes a resource string.
                RetI = TsObj.Open(Model, IPandPort, LiveMode)
            End If
            ' Saved so the address-based ReOpen can reconnect without being given it again.
            IpandPortValue = IPandPort

            RetI = 0
        Catch ex As Exception
            Call Logging.LogError(ex)
            RetI = -1
        End Try

        IsOpen_ = (RetI = 0)
        Return (RetI)
    End Function


    ''' <summary>
    ''' 磁界テスタとのクローズ
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Close() As Integer
        Dim RetI As Integer = 0
        Try
            Logging.Write("ELT-400+7904A : クローズ", Logging.Level.Msg)
            ' The plugin's Close is called only in live mode, but IsOpen_ is cleared in every
            ' case, even when that Close fails.
            If Me.LiveMode = True Then
                RetI = TsObj.Close()
            End If

        Catch ex As Exception
            Call Logging.LogError(ex)
            RetI = -1
        End Try

        IsOpen_ = False
        Return (RetI)
    End Function

    ''' <summary>
    ''' スペクトラム波形データのCSV保存
    ''' </summary>
    ''' <param name="Path"></param>
    ''' <remarks></remarks>
    Public Sub SpecLineSave(ByVal Path As String, ByVal ModeNo As Integer)

        Try
            ' This needs a live Initialize to have run first; otherwise ModeItemSpec is Nothing
            ' and the exception is caught and logged. A ModeNo at or beyond the count silently
            ' writes nothing. Each point becomes one "X,Y" line formatted in the current culture,
            ' written in the system default encoding.
            If ModeNo < ModeItemSpec.Count Then
                Dim Params As New List(Of String)
                For Each i As PointF In ModeItemSpec(ModeNo)
                    Params.Add(i.X.ToString() + "," + i.Y.ToString())
                Next
                System.IO.File.WriteAllLines(Path, Params.ToArray(), System.Text.Encoding.Default)

            End If
        Catch ex As Exception
            Logging.LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' 磁界テスタの初期化
    ''' 精密級の確認・１個目のモード一覧
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Initialize() As Integer
        ' Return codes are -1 when the identity query fails or its reply contains "ERR", -2 when
        ' the config file cannot be read, and -3 when no mode matches or the first mode names no
        ' known year. Outside live mode it returns 0 and leaves the mode lists untouched.
        Dim RetI As Integer

        'テスタの初期化
        Logging.Write("ELT-400+7904A : 初期化", Logging.Level.Msg)

        If Me.LiveMode = True Then
            Dim RStr As String
            Try
                RStr = TsObj.GetIDN()
            Catch ex As Exception
                Logging.LogError(ex)
                Return (-1)
            End Try
            Logging.Write("ELT-400+7904A : " + RStr, Logging.Level.Msg)
            If (RStr.ToUpper().IndexOf("ERR")) >= 0 Then
                Return (-1)
            End If
            Dim Dev() As String
            ' The third comma-separated field of the identity reply is the key that selects config
            ' lines, so the reply must have at least three fields.
            Dev = RStr.Split(CType(",", String))

            '計測モードは１個目とケーブルのみを考慮する
            ModeItem = New List(Of String)
            ModeItemSpec = New List(Of List(Of PointF))
            Dim Path_ As String = System.IO.Path.Combine(ApplicationInfo.ExecSystemFolder, "ModeItems.cnf")
            Dim CsvList As String() = New String() {}
            Try
                CsvList = System.IO.File.ReadAllLines(Path_, System.Text.Encoding.Default)
            Catch ex As Exception
                Logging.LogError(ex)
                Return (-2)
            End Try

            For Each CsvItem As String In CsvList
                ' Expected line form is key=mode:freq,field,freq,field and so on. For
                ' "K=ModeA:50Hz,200uT", the mode name is "ModeA" and one point is made from "50"
                ' and "200u", each passed through UnitEx.RemoveSubUnit before conversion to
                ' Single.
                Dim ags As String() = CsvItem.Split(CType("=", String))
                If ags(0).Trim() = Dev(2) Then
                    Dim ProbeSpec As String() = ags(1).Split(CType(":", String))
                    ModeItem.Add(ProbeSpec(0).Trim())

                    Logging.Write("Mode & Spec =" + CsvItem, Logging.Level.Msg)

                    Dim Line As New List(Of PointF)
                    If ProbeSpec.Length >= 2 Then
                        Dim Params As String() = ProbeSpec(1).Split(",")
                        ' The Double bound drops an unpaired trailing value: with 5 parameters the
                        ' bound is 5/2-1 = 1.5, so i takes 0 and 1 and only four values are read.
                        For i As Double = 0 To (Params.Length / 2 - 1)
                            Dim f As String = Params(CInt(i * 2)).ToString()
                            Dim b As String = Params(CInt(i * 2 + 1)).ToString()
                            f = CStr(f).Replace("Hz", "")
                            b = CStr(b).Replace("T", "")
                            Line.Add(New PointF(CSng(UnitEx.RemoveSubUnit(f)), CSng(UnitEx.RemoveSubUnit(b))))
                        Next
                    Else
                        ' A mode with no ":" part still gets an empty line, which keeps
                        ' ModeItemSpec index-aligned with ModeItem.
                        Line.Clear()
                    End If
                    ModeItemSpec.Add(Line)
                End If
            Next

            ' Records whether any year was recognized; if none was, Initialize fails with -3.
            Dim OptionSw = False
            If ModeItem.Count = 0 Then
                Return (-3)
            End If
            ' When no config line matched, -3 is returned above. Only the first
            ' matching mode decides the year, and when its name holds several years, the later
            ' check in this order wins.
            If ModeItem(0).Contains("1998") Then
                _ICNIRP_Year = "1998"
                OptionSw = True
            End If
            If ModeItem(0).Contains("2010") Then
                _ICNIRP_Year = "2010"
                OptionSw = True
            End If
            If ModeItem(0).Contains("1988") Then
                _ICNIRP_Year = "1998"
                OptionSw = True
            End If

            If OptionSw = False Then
                Return (-3)
            End If
        End If

        RetI = 0

        Return (RetI)
    End Function

    ''' <summary>
    ''' Set only by Open (true on success) and Close (always false).
    ''' </summary>
    Private IsOpen_ As Boolean = False

    ''' <summary>
    ''' 磁界テスタと再接続
    ''' </summary>
    ''' <param name="Model"></param>
    ''' <param name="PortNo"></param>
    ''' <param name="MsgStr"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ReOpen(ByVal Model As String, ByVal PortNo As Integer, ByVal LiveMode As Boolean, ByRef MsgStr As String) As Integer
        Dim RetI As Integer = 0
        Dim FlgT As Boolean = False

        ' LiveMode here is the argument, not the property, so TsObj must already be set by an
        ' earlier Open. A live reopen on the same port returns 0 without touching the connection.
        If LiveMode Then
            If TsObj.Port <> PortNo Then
                FlgT = True
            End If

            If FlgT = False Then
                Return (RetI)
            End If
        End If

        If RetI = 0 Then
            RetI = Close()
        End If

        If RetI = 0 Then
            ' Open is reached only if Close returned 0, so a failed close leaves the old state in
            ' place and returns its code.
            RetI = Open(Model, PortNo, LiveMode, MsgStr)
        End If

        Return (RetI)
    End Function


    ''' <summary>
    ''' 磁界テスタと再接続
    ''' </summary>
    ''' <param name="Model"></param>
    ''' <param name="MsgStr"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ReOpen(ByVal Model As String, ByVal LiveMode As Boolean, ByRef MsgStr As String) As Integer
        Dim RetI As Integer = 0

        ' Always closes, then reconnects with the address saved by the last address-based Open.
        RetI = Close()

        If RetI = 0 Then
            RetI = Open(Model, IpandPortValue, LiveMode, MsgStr)
        End If

        Return (RetI)
    End Function

    ''' <summary>
    ''' 磁界テスタのエラーを読み出し
    ''' </summary>
    ''' <param name="code"></param>
    ''' <param name="msg"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ReadError(ByRef code As Integer, ByRef msg As String) As Integer
        Dim RetI As Integer = 0

        ' In non-live mode it returns 0, and code and msg keep whatever the caller passed in.
        If LiveMode = True Then
            RetI = TsObj.ReadError(code, msg)
            Logging.Write("ELT-400+7904A : エラー Code=" + code.ToString + " Msg=" + msg, Logging.Level.Msg)
        End If

        Return (RetI)
    End Function

    ''' <summary>
    ''' 磁界テスタのエラーを読み出し(オーバーロード)
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CheckError() As Integer
        Dim RetI As Integer = 0


        Dim Msg As String = ""

        If LiveMode = True Then
            Try
                ' The device error code is written straight into RetI, so it becomes the return
                ' value. Only when it is 0 does the battery value decide the result.
                TsObj.ReadError(RetI, Msg)
                Logging.Write("ELT-400+7904A : エラー Code=" + RetI.ToString + " Msg=" + Msg, Logging.Level.Msg)
                If RetI = 0 Then
                    RetI = CheckBatt
                End If
            Catch ex As Exception
                ' On an exception the result is the error number from the Visual Basic Err object.
                RetI = Err.Number
            End Try
        Else
            RetI = 0
        End If

        Return (RetI)
    End Function

    ''' <summary>
    ''' 磁界テスタのセットアップ
    ''' </summary>
    ''' <param name="prm"></param>
    ''' <param name="flg"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Setup(ByVal prm As FieldTesterParameter, Optional ByRef flg As Boolean = False) As Integer
        Dim RetI As Integer = 0
        Logging.Write("ELT-400+7904A : セットアップ", Logging.Level.Msg)
        If LiveMode = True Then
            ' flg is forwarded by reference, so the plugin can report a value back to the caller.
            RetI = TsObj.Setup(prm, flg)
        End If

        Return (RetI)
    End Function
    ''' <summary>
    ''' 測定スタート
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub MeasureOne()
        Logging.Write("ELT-400+7904A : MEASURE-TRIG", Logging.Level.Msg)
        If LiveMode = True Then
            TsObj.MeasureOne()
        End If

    End Sub
    ''' <summary>
    ''' 測定スタート
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub MeasureStart(ByVal Prm As Integer)
        Logging.Write("ELT-400+7904A : MEASURE-START=" + Prm.ToString(), Logging.Level.Msg)
        ' Unlike its neighbours, this call is not gated on LiveMode, so TsObj must already be set
        ' even outside live mode.
        TsObj.MeasureStart(Prm)

    End Sub
    ''' <summary>
    ''' 測定停止
    ''' </summary>
    ''' <remarks></remarks>
    Sub MeasureStop()
        Logging.Write("ELT-400+7904A : MEASURE-STOP", Logging.Level.Msg)
        If LiveMode = True Then
            TsObj.MeasureStop()
        End If

    End Sub
    ''' <summary>
    ''' パネルのキーをロック・アンロック
    ''' </summary>
    ''' <param name="OnOff"></param>
    ''' <remarks></remarks>
    Sub KeyLock(ByVal OnOff As Boolean)
        Logging.Write("ELT-400+7904A : KeyLock-" + OnOff.ToString(), Logging.Level.Msg)

        If LiveMode = True Then
            TsObj.SetKeyLock(OnOff)
        End If
    End Sub
    ''' <summary>
    ''' 電池チェック
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property CheckBatt As Integer
        Get
            Return (_CheckBatt)
        End Get
    End Property

    ''' <summary>
    ''' トレースデータ受信フラグ
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property [RcvTraceData] As Boolean
        Get
            Dim RV As Boolean = False
            If LiveMode = True Then
                RV = TsObj.RcvTraceData
                ' While no trace has arrived, a pending alarm code is logged and then reset to 0,
                ' so each alarm is logged only once per reading.
                If RV = False Then
                    Dim Err As Integer = TsObj.RcvAlarm
                    If Err <> 0 Then
                        Logging.Write("ELT-400+7904A : AlarmCode-" + Err.ToString(), Logging.Level.Msg)
                        TsObj.RcvAlarm = 0
                    End If
                End If
            End If
            Return (RV)
        End Get
        Set(ByVal value As Boolean)
            If LiveMode = True Then
                TsObj.RcvTraceData = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' DATAコマンドデータ獲得
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetData() As StringBuilder
        ' Returns Nothing when not live or when no trace data has arrived, so callers must check
        ' for Nothing. The received flag is not cleared here.
        If LiveMode = True Then
            If TsObj.RcvTraceData Then
                Logging.Write("ELT-400+7904A : GetData - ", Logging.Level.Msg)
                Return (TsObj.GetData())
            End If
        End If
        Return (Nothing)
    End Function

    Public ReadOnly Property IsOpen As Boolean
        Get
            Return (IsOpen_)
        End Get
    End Property

End Class
