' Holds the settings for one spectrum-analyzer measurement and saves them to, and loads them from,
' a comma-separated text section. Fixed fields cover frequency span, level, attenuation, RBW/VBW,
' sweep time, detector and trace mode. Instruments that SaModelName sorts into OtherInst use a
' free-form list of definition items instead: DefParam holds the items and DefParamVal holds their
' current values. InstType decides which section Write emits and whether SetDefaults, CopyFrom and
' CopyTo touch those arrays. Read matches item names already loaded by SetDefparam, and appends
' unknown names only when IsDataRead is True.
Imports System.IO
Imports System.Math

Namespace Driver
    '================================================================
    ' スペクトラムアナライザーの設定項目と実行頻度
    '================================================================
    Partial Public Class SaParameter
        ''' <summary>
        ''' Scale factors for the converting properties. FreqStartMhz and FreqStopMhz divide by
        ''' Mega, RbwKhz and VbwKhz by Killo, and SweepTimeMs by Milli.
        ''' </summary>
        Public Const Giga As Double = 1000000000
        Public Const Mega As Double = 1000000
        Public Const Killo As Double = 1000
        Public Const Milli As Double = 0.001

        Dim YaxisUnitValue As String       ' Y軸単位  dBm,dBmV,dBmA,V,W,A

        ''' <summary>
        ''' Frequencies are stored as whole hertz in a Long, and the MHz properties convert on every
        ''' access. A Long avoids the Integer limit of about 2.1 GHz.
        ''' </summary>
        Dim FreqStartHzValue As Long       ' 開始周波数を示します
        Dim FreqStopHzValue As Long        ' 終了周波数を示します

        Dim ReferenceLevelValue As Double  ' 基準レベル
        Dim ReferenceLevelOffsetValue As Double ' 基準レベルオフセット
        Dim AttDbValue As Integer          ' Att.[dB]
        Dim AttAutoValue As Boolean        ' Att [Auto/Man]

        Dim RbwHzValue As Integer          ' RBW
        Dim RbwAutoValue As Boolean        ' RBW [Auto/Man]

        Dim VbwHzValue As Integer          ' VBW
        Dim VbwAutoValue As Boolean        ' VBW [Auto/Man]

        Dim SweepTimeSValue As Double      ' SweepTime
        Dim SweepTimeAutoValue As Boolean  ' SweepTime [Auto/Man]

        Dim DetectorValue As DetectorType  ' Detector
        Dim TraceModeValue As TraceModeType ' TraceMode
        Dim SweepCountValue As Integer     'SweepCount
        Dim PreAmpValue As String          ' PreAmp [ON/OFF]
        ''' <summary>
        ''' SetDefaults gives 501 points. For OtherInst instruments it is forced to 1, and the value
        ''' is written under the key DataPoints instead of TracePoints.
        ''' </summary>
        Dim TracePointsValue As Integer
        ''' <summary>
        ''' Has no public property. It is only reset, copied, written as WaitSec and read back.
        ''' </summary>
        Dim WaitSecValue As Double         ' ウェイト時間
        Dim _NRAUnitStr As String          ' NRA Antenna UNIT名
        Dim _NRAAntType As String          ' NRA Antenna Type文字列

        ''' <summary>
        ''' Short label for the stored detector. An alias member has the same value as its
        ''' first-declared member, so a detector set as Peak still gives "Pos". EMIPeak and MILPeak
        ''' have no case and give an empty string.
        ''' </summary>
        Public ReadOnly Property DetectorShortStr() As String
            Get
                Dim Result As String = ""
                Select Case DetectorValue
                    Case DetectorType.Normal
                        Result = "Norm"
                    Case DetectorType.Positive
                        Result = "Pos"
                    Case DetectorType.Negative
                        Result = "Neg"
                    Case DetectorType.Sample
                        Result = "Smpl"
                    Case DetectorType.Average
                        Result = "Avg"
                    Case DetectorType.RMS
                        Result = "RMS"
                    Case DetectorType.QuasiPeak
                        Result = "QPeak"
                    Case DetectorType.EMIAverage
                        Result = "EMIAvg"
                    Case DetectorType.RMSAverage     '(RMS 平均として確極的な使い方)  5.10az
                        Result = "RMSAvg"
                    Case DetectorType.RMS_Avg
                        Result = "RMSAvg"
                    Case DetectorType.Volt_Avg
                        Result = "VltAvg"
                    Case DetectorType.DOFF
                        Result = "OFF"
                    Case DetectorType.CISPRPeak
                        Result = "CPeak"
                End Select
                Return Result
            End Get
        End Property

        ''' <summary>
        ''' Takes the mode as an argument instead of reading TraceModeValue. Normal has ClearWrite's
        ''' value 0, so Select Case matches the ClearWrite case first and returns "Write".
        ''' MinMaxHold (8) has no case and gives "".
        ''' </summary>
        Public Function TraceModeShortStr(ByVal mode As TraceModeType) As String
            Dim Result As String = ""
            Select Case mode
                Case TraceModeType.ClearWrite
                    Result = "Write"
                Case TraceModeType.MaxHold
                    Result = "Max"
                Case TraceModeType.MinHold
                    Result = "Min"
                Case TraceModeType.Average
                    Result = "Avg"
                Case TraceModeType.VideoAvg
                    Result = "VAvg"
                Case TraceModeType.PowerAvg
                    Result = "PAvg"
                Case TraceModeType.Normal
                    Result = "Nml"
                Case TraceModeType.AvgLog
                    Result = "Avgl"
            End Select
            Return Result
        End Function

        Public Property NRAUnitStr() As String   ' NRA用　UNIT名
            Get
                Return _NRAUnitStr
            End Get
            Set(ByVal Value As String)
                _NRAUnitStr = Value
            End Set
        End Property
        Public Property NRAAntType() As String   ' NRA用　Antena名、NALガイドではa_typeに相当
            Get
                Return _NRAAntType
            End Get
            Set(ByVal Value As String)
                _NRAAntType = Value
            End Set
        End Property

        ''' <summary>
        ''' Starts True. Clear, SetDefaults, the copy methods, Write and Read never touch it, so it
        ''' keeps its value through all of them.
        ''' </summary>
        Dim _FreqLinear As Boolean = True
        Property FreqLinear() As Boolean
            Get
                Return _FreqLinear
            End Get
            Set(Value As Boolean)
                _FreqLinear = Value
            End Set
        End Property

        '=== 汎用拡張用の定義パラメータ関連
        Public Structure DefParamItem
            ''' <summary>
            ''' One definition item, parsed by SetDefparam from a comma-separated line: Name, Colm,
            ''' Type, Unit, DefValue, then fields that depend on Type.
            ''' </summary>
            Public Name As String           ' 項目の名前
            Public Colm As Integer          ' このパラメターがデータの何列目に該当するか
            ''' <summary>
            ''' SetDefparam handles the codes L, LV, CB, N, T, C and BT. Write and DefParamValue
            ''' treat "L" as a constant and always report its DefValue.
            ''' </summary>
            Public Type As String           ' 制御の方法 コンボボックス なら CB にする。
            Public Unit As String           ' 単位
            Public DefValue As String       ' デフォルト値
            ''' <summary>
            ''' Filled only for CB items, from the sixth field of the definition line onward.
            ''' </summary>
            Public SelItems() As String     ' コンボボックスにつかう選択肢
            ''' <summary>
            ''' RngStart is set for N, C and BT items. RngStop and RngStep are set only for N items.
            ''' </summary>
            Public RngStart As String       ' 入力の範囲  開始
            Public RngStop As String        ' 入力の範囲  終了
            Public RngStep As String        ' 入力の範囲  ステップ
        End Structure
        ''' <summary>
        ''' Parallel arrays: element i of _DefParamVal holds the current value of item i here. Both
        ''' start as empty arrays rather than Nothing, so Length checks and For loops over them work
        ''' before any items are loaded.
        ''' </summary>
        Dim _DefParam() As DefParamItem = {}     ' コンボボックス項目設定文字列
        Public Property DefParam() As DefParamItem()
            Get
                Return _DefParam
            End Get
            Set(ByVal Value As [DefParamItem]())
                _DefParam = Value
            End Set
        End Property
        ''' <summary>
        ''' Each method in this class that resizes one of the two arrays also resizes the other.
        ''' </summary>
        Dim _DefParamVal() As String = {}     ' コンボボックスに現在選択されている値
        Public Property DefParamVal() As String()
            Get
                Return _DefParamVal
            End Get
            Set(ByVal Value As String())
                _DefParamVal = Value
            End Set
        End Property
        Dim SaModelName_ As String = ""
        ''' <summary>
        ''' A non-empty name also sets InstType by the tests below, checked in order. An empty name
        ''' leaves InstType as it was. For example, "ELT-400 x" contains "ELT-400" and becomes
        ''' OtherInst, and a name that matches no test becomes NormalSA.
        ''' </summary>
        Public Property SaModelName() As String
            Get
                Return SaModelName_
            End Get
            Set(ByVal value As String)
                SaModelName_ = value

                If value <> "" Then
                    If value.Contains("NBM") Then     'NRA系は　NRA Plugin本体で制御するので直接収集
                        InstType = OtherInst
                    ElseIf value.Contains("THM") Then '波高計/THM0 用
                        InstType = OtherInst
                    ElseIf value.Contains("ELT-400") Then '波高計/ELT400 用
                        InstType = OtherInst
                    ElseIf value.Contains("w7904A") Then  '波高計/ELT-Hostでの制御用
                        InstType = ELTw7904
                    ElseIf value = "Narda EHP-50F" Then
                        InstType = OtherInst
                    ElseIf value = "RFNet RF001" Then
                        InstType = OtherInst
                    ElseIf value.Contains("MXR") Then     'NSG マルチリンクコントローラ　（Allen Telecom / Rayteck）
                        InstType = OtherInst
                    Else
                        InstType = NormalSA
                    End If
                End If
            End Set
        End Property
        ''' <summary>
        ''' InstType decides which section Write emits and whether SetDefaults, CopyFrom and CopyTo
        ''' touch the definition arrays. Those methods test for OtherInst.
        ''' </summary>
        Dim InstType As Integer = NormalSA ' 通常のSA制御として実行する
        ''' <summary>
        ''' ELTw7904 is not OtherInst, so Write, SetDefaults and the copy methods handle it exactly
        ''' like NormalSA, because they test only for OtherInst.
        ''' </summary>
        Const NormalSA As Integer = 0      ' 通常のSA制御として実行する

        '=== v3.1.7　汎用デバイス用 (今のところELT-400しかいない)
        Const ELTw7904 As Integer = 1      ' ELT-Hostバッチ用　暫定的に分離

        Const OtherInst As Integer = 2

        Dim _DcCoupling As Boolean

        Public Property DcCoupling() As Boolean
            Get
                Return _DcCoupling
            End Get
            Set(ByVal Value As Boolean)
                _DcCoupling = Value
            End Set
        End Property


        Public Property YaxisUnit() As String
            Get
                Return YaxisUnitValue
            End Get
            Set(ByVal value As String)
                YaxisUnitValue = value
            End Set
        End Property

        Public Property FreqStartHz() As Long
            Get
                Return FreqStartHzValue
            End Get
            Set(ByVal value As Long)
                FreqStartHzValue = value
            End Set
        End Property
        ''' <summary>
        ''' The getter rounds to three decimals, which is whole kHz. The setter rounds to whole
        ''' hertz, so 123.4567 is stored as 123456700 Hz and read back as 123.457.
        ''' </summary>
        Public Property FreqStartMhz() As Double
            Get
                Return Round(FreqStartHzValue / Mega, 3)
            End Get
            Set(ByVal value As Double)
                FreqStartHzValue = CLng(value * Mega)
            End Set
        End Property
        Public Property FreqStopHz() As Long
            Get
                Return FreqStopHzValue
            End Get
            Set(ByVal value As Long)
                FreqStopHzValue = value
            End Set
        End Property
        Public Property FreqStopMhz() As Double
            Get
                Return Round(FreqStopHzValue / Mega, 3)
            End Get
            Set(ByVal value As Double)
                FreqStopHzValue = CLng(value * Mega)
            End Set
        End Property
        Public Property ReferenceLevel() As Double
            Get
                Return ReferenceLevelValue
            End Get
            Set(ByVal value As Double)
                ReferenceLevelValue = value
            End Set
        End Property
        Public Property ReferenceLevelOffset() As Double
            Get
                Return ReferenceLevelOffsetValue
            End Get
            Set(ByVal value As Double)
                ReferenceLevelOffsetValue = value
            End Set
        End Property
        Public Property AttDb() As Integer
            Get
                Return AttDbValue
            End Get
            Set(ByVal value As Integer)
                AttDbValue = value
            End Set
        End Property
        Public Property AttAuto() As Boolean
            Get
                Return AttAutoValue
            End Get
            Set(ByVal value As Boolean)
                AttAutoValue = value
            End Set
        End Property

        Public Property RbwHz() As Integer
            Get
                Return RbwHzValue
            End Get
            Set(ByVal value As Integer)
                RbwHzValue = value
            End Set
        End Property
        ''' <summary>
        ''' CInt rounds half to even, so RbwHz 1500 reads as 2 and 2500 also reads as 2. Setting 3
        ''' stores 3000 Hz. The setter throws OverflowException when value times 1000 exceeds the
        ''' Integer range.
        ''' </summary>
        Public Property RbwKhz() As Integer
            Get
                Return CInt(RbwHzValue / Killo)
            End Get
            Set(ByVal value As Integer)
                RbwHzValue = CInt(value * Killo)
            End Set
        End Property
        Public Property RbwAuto() As Boolean
            Get
                Return RbwAutoValue
            End Get
            Set(ByVal value As Boolean)
                RbwAutoValue = value
            End Set
        End Property

        Public Property VbwHz() As Integer
            Get
                Return VbwHzValue
            End Get
            Set(ByVal value As Integer)
                VbwHzValue = value
            End Set
        End Property
        ''' <summary>
        ''' Same conversion and rounding as RbwKhz, applied to VBW.
        ''' </summary>
        Public Property VbwKhz() As Integer
            Get
                Return CInt(VbwHzValue / Killo)
            End Get
            Set(ByVal value As Integer)
                VbwHzValue = CInt(value * Killo)
            End Set
        End Property
        Public Property VbwAuto() As Boolean
            Get
                Return VbwAutoValue
            End Get
            Set(ByVal value As Boolean)
                VbwAutoValue = value
            End Set
        End Property
        Public Property SweepTimeS() As Double
            Get
                Return SweepTimeSValue
            End Get
            Set(ByVal value As Double)
                SweepTimeSValue = value
            End Set
        End Property
        ''' <summary>
        ''' Divides by Milli (0.001), so 0.1 s reads as roughly 100 ms. Setting 250 stores 0.25 s.
        ''' </summary>
        Public Property SweepTimeMs() As Double
            Get
                Return SweepTimeSValue / Milli
            End Get
            Set(ByVal value As Double)
                SweepTimeSValue = value * Milli
            End Set
        End Property
        Public Property SweepTimeAuto() As Boolean
            Get
                Return SweepTimeAutoValue
            End Get
            Set(ByVal value As Boolean)
                SweepTimeAutoValue = value
            End Set
        End Property

        ''' <summary>
        ''' The first-declared members run from Normal = 0 to CISPRPeak = 14 in order. Every member
        ''' after CISPRPeak is an alias equal to one of them, so comparisons and Select Case treat
        ''' an alias as its first-declared member.
        ''' </summary>
        Public Enum DetectorType
            Normal
            Positive
            Negative
            Sample
            Average
            RMS
            QuasiPeak
            ' 04/3/1　「EMI」Detectorを追加
            EMIAverage  '平均値検波 (03/2/24 標準処理定義) 5.10az　固定値
            RMSAverage  '(RMS 平均として確極的な使い方) 　 5.10az　固定値
            ''' <summary>
            ''' There is no DetectorShortStr case for EMIPeak or MILPeak, and none of their aliases
            ''' get one either.
            ''' </summary>
            EMIPeak     '**** usesr defineed detector
            MILPeak     '**** ユーザーによる定義
            RMS_Avg
            Volt_Avg
            DOFF
            CISPRPeak
            ' Other spellings of the members above, used by the drivers and by WM9500. They come
            ' after the members they name, because Write stores the first name of a value
            ' (MemberName).
            AUTO_PEAK = Normal
            ''' <summary>
            ''' Enum.Parse in Read accepts these names exactly as spelled, because it is
            ''' case-sensitive by default. A file line "Detector, Peak," therefore loads as
            ''' Positive.
            ''' </summary>
            AutoPeak = Normal
            Norm = Normal
            NormalOrVideo = Normal
            Peak = Positive
            PosPeak = Positive
            PosPk = Positive
            PositivePeak = Positive
            PEAK_POS = Positive
            PPos = Positive
            NegPeak = Negative
            NegPk = Negative
            NegativePeak = Negative
            PEAK_NEG = Negative
            PNeg = Negative
            Samp = Sample
            SampleRms = Sample
            Avg = Average
            Qpeak = QuasiPeak
            EAverage = EMIAverage
            Epositve = EMIPeak
            ETERP = EMIPeak
            Minpos = MILPeak
            MT1p5KHzETERP = MILPeak
            VAverage = Volt_Avg
            Off = DOFF
        End Enum
        Public Property Detector() As DetectorType
            Get
                Return DetectorValue
            End Get
            Set(ByVal value As DetectorType)
                DetectorValue = value
            End Set
        End Property
        Public Enum TraceModeType
            ClearWrite
            MaxHold
            MinHold
            Average
            VideoAvg
            PowerAvg
            ''' <summary>
            ''' Normal = 0 duplicates ClearWrite. AvgLog = 7 restarts the numbering, so MinMaxHold
            ''' becomes 8, and the value 6 has no member.
            ''' </summary>
            Normal = 0  '0 Add
            AvgLog = 7  '1 add
            MinMaxHold
            ' Other spellings, as in DetectorType. Every average that WM9500 or a driver offers
            ' (VideoAverage, HP's SingleSweep, RIGOL's Video and RMAvg) is Average, the one that
            ' most drivers act on.
            Write = ClearWrite
            Clear = ClearWrite
            Clear_write = ClearWrite
            Clr_Write = ClearWrite
            TM_CLEAR_WRITE = ClearWrite
            WriteThrough = ClearWrite
            Live = ClearWrite
            ''' <summary>
            ''' Brackets are needed because Single is a Visual Basic keyword.
            ''' </summary>
            [Single] = ClearWrite
            Unknown = ClearWrite
            Actual = ClearWrite
            MAX_HOLD = MaxHold
            Max = MaxHold
            Maximum = MaxHold
            AverageHold = MaxHold
            MIN_HOLD = MinHold
            Min = MinHold
            Minimum = MinHold
            VideoAverage = Average
            SingleSweep = Average
            Video = Average
            RMAvg = Average
            Power = PowerAvg
        End Enum
        Public Property TraceMode() As TraceModeType
            Get
                Return TraceModeValue
            End Get
            Set(ByVal value As TraceModeType)
                TraceModeValue = value
            End Set
        End Property

        Public Property SweepCount() As Integer
            Get
                Return SweepCountValue
            End Get
            Set(ByVal value As Integer)
                SweepCountValue = value
            End Set
        End Property

        Public Property PreAmp() As String
            Get
                Return PreAmpValue
            End Get
            Set(ByVal value As String)
                PreAmpValue = value
            End Set
        End Property
        Public Property TracePoints() As Integer
            Get
                Return TracePointsValue
            End Get
            Set(ByVal value As Integer)
                TracePointsValue = value
            End Set
        End Property

        ''' <summary>
        ''' Numeric fields start at their type defaults, and every string except the model name
        ''' starts as Nothing. InstType starts at its initializer NormalSA. Clear or SetDefaults
        ''' gives the values that Write and the other methods expect.
        ''' </summary>
        Public Sub New()
            SaModelName_ = ""
        End Sub

        ''' <summary>
        ''' CopyFrom takes the definition arrays only when Param is OtherInst. InstType itself is
        ''' not copied; it follows from the SaModelName assignment at the end of CopyFrom.
        ''' </summary>
        Public Sub New(ByVal Param As SaParameter)
            CopyFrom(Param)
        End Sub


        ''' <summary>
        ''' Zeroes every numeric setting, sets every Auto flag to True and sets Detector to
        ''' Positive. Unlike SetDefaults, it ignores InstType and resets the definition values
        ''' whenever any items exist. Read calls it first, so keys missing from a file keep these
        ''' values.
        ''' </summary>
        Public Sub Clear()
            YaxisUnitValue = "dBm"
            FreqStartHzValue = 0
            FreqStopHzValue = 0
            ReferenceLevelValue = 0
            ReferenceLevelOffsetValue = 0
            AttDbValue = 0
            AttAutoValue = True
            RbwHzValue = 0
            RbwAutoValue = True
            VbwHzValue = 0
            VbwAutoValue = True
            SweepTimeSValue = 0
            SweepTimeAutoValue = True

            DetectorValue = DetectorType.Positive
            TraceModeValue = TraceModeType.ClearWrite
            SweepCountValue = 0

            TracePointsValue = 0
            WaitSecValue = 0

            PreAmpValue = ""
            NRAUnitStr = ""
            NRAAntType = "None"
            DcCoupling = False

            ' With items loaded, TracePoints becomes 1 and each value returns to its DefValue. The
            ' loop reads DefParamVal at the same indexes as DefParam.
            If DefParam.Length > 0 Then
                TracePointsValue = 1
                For i As Integer = 0 To DefParam.Length - 1
                    DefParamVal(i) = DefParam(i).DefValue
                Next
            End If
        End Sub

        '========================================================
        ' デフォルト設定
        ' 設定　.INIファイルがない場合、アイコン配置中など
        '========================================================
        Public Sub SetDefaults()
            ' The defaults are a 100 to 500 MHz span, a -10 reference level, 10 dB attenuation, 1
            ' MHz RBW and VBW, a 0.1 s sweep and 501 points.
            YaxisUnitValue = "dBm"
            FreqStartHzValue = 100000000 '  (NRA Antena だと最低100Mらしい)
            FreqStopHzValue = 500000000
            ReferenceLevelValue = -10
            ReferenceLevelOffsetValue = 0
            AttDbValue = 10
            AttAutoValue = True
            RbwHzValue = 1000000
            RbwAutoValue = True
            VbwHzValue = 1000000
            VbwAutoValue = True
            SweepTimeSValue = 0.1
            SweepTimeAutoValue = True

            DetectorValue = DetectorType.Positive
            TraceModeValue = TraceModeType.ClearWrite
            SweepCountValue = 1
            TracePointsValue = 501

            WaitSecValue = 0

            PreAmpValue = ""
            NRAUnitStr = ""
            NRAAntType = "None"
            DcCoupling = False

            ' Only OtherInst instruments reset the definition values here. Setting TracePoints to
            ' 1 replaces the 501 set above.
            If InstType = OtherInst Then
                TracePointsValue = 1
                For i As Integer = 0 To DefParam.Length - 1
                    DefParamVal(i) = DefParam(i).DefValue
                Next
            End If
        End Sub


        ''' <summary>
        ''' Copies field by field from Param, which is not changed. DefParamItem is a Structure, so
        ''' assigning an element copies its scalar fields, but the SelItems array reference is
        ''' shared between both objects.
        ''' </summary>
        Public Sub CopyFrom(ByVal Param As SaParameter)
            YaxisUnitValue = Param.YaxisUnitValue
            FreqStartHzValue = Param.FreqStartHzValue
            FreqStopHzValue = Param.FreqStopHzValue
            ReferenceLevelValue = Param.ReferenceLevelValue
            ReferenceLevelOffsetValue = Param.ReferenceLevelOffsetValue

            AttDbValue = Param.AttDbValue
            AttAutoValue = Param.AttAutoValue
            RbwHzValue = Param.RbwHzValue
            RbwAutoValue = Param.RbwAutoValue
            VbwHzValue = Param.VbwHzValue
            VbwAutoValue = Param.VbwAutoValue
            SweepTimeSValue = Param.SweepTimeSValue
            SweepTimeAutoValue = Param.SweepTimeAutoValue

            DetectorValue = Param.DetectorValue
            TraceModeValue = Param.TraceModeValue
            SweepCountValue = Param.SweepCountValue

            TracePointsValue = Param.TracePointsValue
            WaitSecValue = Param.WaitSecValue
            PreAmpValue = Param.PreAmpValue

            NRAUnitStr = Param.NRAUnitStr
            NRAAntType = Param.NRAAntType
            DcCoupling = Param.DcCoupling

            ' For an OtherInst source, both arrays are reallocated to Param's item count and
            ' earlier items are dropped. With zero items, ReDim to -1 gives empty arrays. For any
            ' other source, the arrays here stay as they were.
            If Param.InstType = OtherInst Then

                ReDim DefParam(Param.DefParam.Length - 1)
                ReDim DefParamVal(Param.DefParam.Length - 1)

                If Param.DefParam.Length > 0 Then

                    For i As Integer = 0 To Param.DefParam.Length - 1
                        DefParam(i) = Param.DefParam(i)
                        DefParamVal(i) = Param.DefParamVal(i)
                    Next

                End If
            End If

            ' Assigned last and through the property rather than the field, so InstType is
            ' recomputed from the copied name.
            SaModelName = Param.SaModelName
        End Sub

        ''' <summary>
        ''' Mirror of CopyFrom that writes this object's fields into Param.
        ''' </summary>
        Public Sub CopyTo(ByRef Param As SaParameter)
            Param.YaxisUnitValue = YaxisUnitValue
            Param.FreqStartHzValue = FreqStartHzValue
            Param.FreqStopHzValue = FreqStopHzValue
            Param.ReferenceLevelValue = ReferenceLevelValue
            Param.ReferenceLevelOffsetValue = ReferenceLevelOffsetValue

            Param.AttDbValue = AttDbValue
            Param.AttAutoValue = AttAutoValue
            Param.RbwHzValue = RbwHzValue
            Param.RbwAutoValue = RbwAutoValue
            Param.VbwHzValue = VbwHzValue
            Param.VbwAutoValue = VbwAutoValue
            Param.SweepTimeSValue = SweepTimeSValue
            Param.SweepTimeAutoValue = SweepTimeAutoValue

            Param.DetectorValue = DetectorValue
            Param.TraceModeValue = TraceModeValue
            Param.SweepCountValue = SweepCountValue


            Param.TracePointsValue = TracePointsValue
            Param.WaitSecValue = WaitSecValue

            Param.PreAmpValue = PreAmpValue
            Param.NRAUnitStr = NRAUnitStr
            Param.NRAAntType = NRAAntType
            Param.DcCoupling = DcCoupling
            ' The target arrays are allocated only when they are empty. Otherwise the existing
            ' arrays are written in place, index by index, for this object's item count.
            If Me.InstType = OtherInst Then
                If Param.DefParam.Length = 0 Then
                    ReDim Param.DefParam(DefParam.Length - 1)
                    ReDim Param.DefParamVal(DefParam.Length - 1)
                End If

                For i As Integer = 0 To DefParam.Length - 1
                    Param.DefParam(i) = DefParam(i)
                    Param.DefParamVal(i) = DefParamVal(i)
                Next
            End If

            Param.SaModelName = SaModelName
        End Sub

        ''' <summary>
        ''' Emits one bracketed section followed by a blank line. Read ends a section at the first
        ''' empty line after a header, so that blank line is what closes the section. Each line has
        ''' the form "key, value, unit", and booleans appear as True or False, which Boolean.Parse
        ''' accepts.
        ''' </summary>
        Public Sub Write(ByVal Strm As StreamWriter)
            If InstType <> OtherInst Then
                Strm.WriteLine("[SaParameter]")
                Strm.WriteLine("{0}, {1}, {2}", "YaxisUnit       ", YaxisUnitValue, "")
                Strm.WriteLine("{0}, {1}, {2}", "FreqStart       ", FreqStartHzValue, "Hz")
                Strm.WriteLine("{0}, {1}, {2}", "FreqStop        ", FreqStopHzValue, "Hz")
                Strm.WriteLine("{0}, {1}, {2}", "RefLevel        ", ReferenceLevelValue, YaxisUnitValue)
                Strm.WriteLine("{0}, {1}, {2}", "RefLevelOffset  ", ReferenceLevelOffsetValue, "dB")
                Strm.WriteLine("{0}, {1}, {2}", "Att             ", AttDbValue, "dB")
                Strm.WriteLine("{0}, {1}, {2}", "AttAuto         ", AttAutoValue, "")
                Strm.WriteLine("{0}, {1}, {2}", "Rbw             ", RbwHzValue, "Hz")
                Strm.WriteLine("{0}, {1}, {2}", "RbwAuto         ", RbwAutoValue, "")
                Strm.WriteLine("{0}, {1}, {2}", "Vbw             ", VbwHzValue, "Hz")
                Strm.WriteLine("{0}, {1}, {2}", "VbwAuto         ", VbwAutoValue, "")
                Strm.WriteLine("{0}, {1}, {2}", "SweepTime       ", SweepTimeSValue, "s")
                Strm.WriteLine("{0}, {1}, {2}", "SweepTimeAuto   ", SweepTimeAutoValue, "")

                ' MemberName writes the first-declared name, so an alias stored in the field never
                ' reaches the file.
                Strm.WriteLine("{0}, {1}, {2}", "Detector        ", MemberName(DetectorValue), "")
                Strm.WriteLine("{0}, {1}, {2}", "TraceMode       ", MemberName(TraceModeValue), "")
                Strm.WriteLine("{0}, {1}, {2}", "SweepCount      ", SweepCountValue, "")

                Strm.WriteLine("{0}, {1}, {2}", "PreAmp          ", PreAmpValue, "")
                Strm.WriteLine("{0}, {1}, {2}", "TracePoints     ", TracePointsValue, "")
                Strm.WriteLine("{0}, {1}, {2}", "WaitSec         ", WaitSecValue, "s")
                Strm.WriteLine("{0}, {1}, {2}", "NRAUnit         ", NRAUnitStr, "")
                Strm.WriteLine("{0}, {1}, {2}", "NRAAntType      ", NRAAntType, "")
                Strm.WriteLine("{0}, {1}, {2}", "DcCoupling      ", DcCoupling, "")

            Else
                ' その他の汎用入力
                Strm.WriteLine("[*SaParameter]")

                ' Each item's name is padded left-aligned to 16 characters; Read trims it off
                ' again. Constant L items write their DefValue, and every other item writes its
                ' current value.
                For i As Integer = 0 To DefParam.Length - 1
                    If DefParam(i).Type = "L" Then
                        Strm.WriteLine("{0,-16}, {1}, {2}", DefParam(i).Name, DefParam(i).DefValue, DefParam(i).Unit)  ' 定数
                    Else
                        Strm.WriteLine("{0,-16}, {1}, {2}", DefParam(i).Name, DefParamVal(i), DefParam(i).Unit)        ' 可変
                    End If
                Next
                ' Read loads DataPoints into TracePoints only when no definition item carries that
                ' name.
                Strm.WriteLine("{0}, {1}, {2}", "DataPoints      ", TracePointsValue, "")

            End If
            Strm.WriteLine()
        End Sub
        ''' <summary>
        ''' The first-declared name of an enum value, which Enum.Parse in Read accepts. The enums
        ''' also hold other spellings of the same values, and [Enum].ToString may give any of them.
        ''' </summary>
        Public Shared Function MemberName(ByVal value As [Enum]) As String
            ' Scans the enum's public static fields, which are its members, and returns the first
            ' one whose boxed value equals the argument. The Equals test compares both type and
            ' value.
            For Each f As Reflection.FieldInfo In value.GetType.GetFields(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static)
                If f.GetValue(Nothing).Equals(value) Then Return f.Name
            Next
            ' Reached only when no member has the value, for example a number cast into the enum.
            ' ToString then gives the digits.
            Return value.ToString
        End Function

        '***********************************************************************************
        ' サブルーチン名　:Read
        ' 機能概要　:スペクトラムアナライザーの設定項目と実行頻度ファイル「*.SP」読み込み
        ' 入力　　　:Strm, IsDataRead
        ' 出力　　　:なし
        '***********************************************************************************
        Public Sub Read(ByVal Strm As StreamReader, Optional ByVal IsDataRead As Boolean = False)
            ' InstType is not reset by Clear, so it keeps its value unless a "*SaParameter" header
            ' sets it to OtherInst.
            Clear()

            Dim ListName As String = ""
            While True

                Dim AllBuf As String = Strm.ReadLine
                If AllBuf Is Nothing Then Exit While
                ' Empty lines before the first header are skipped. The first empty line after a
                ' header stops reading, leaving the stream at the line that follows.
                If AllBuf.Length = 0 Then
                    If ListName = "" Then
                        Continue While
                    Else
                        Exit While
                    End If
                End If

                ' The line is trimmed only after the emptiness test, so a line of spaces does not
                ' end the section. After trimming, it has fewer than three fields and is ignored.
                AllBuf = AllBuf.Trim
                If AllBuf.StartsWith("#") Then Continue While
                ' The text inside the brackets becomes ListName. A later header switches the
                ' section without ending the read.
                If AllBuf.StartsWith("[") And AllBuf.EndsWith("]") Then
                    ListName = AllBuf.Substring(1, AllBuf.Length - 2)

                    ' Only this header changes InstType. A "[SaParameter]" header does not set it
                    ' back to NormalSA.
                    If ListName.CompareTo("*SaParameter") = 0 Then
                        InstType = OtherInst
                    End If

                Else
                    Dim OK As Boolean = True
                    ' A line needs at least three comma fields, key, value and unit, for example
                    ' "Rbw, 1000, Hz". Shorter lines are ignored, and a value that itself contains
                    ' a comma is split at that comma.
                    Dim CmdLine() As String = AllBuf.Split(","c)
                    If CmdLine.GetUpperBound(0) < 2 Then
                        OK = False
                    End If
                    If OK Then
                        Dim KeyCode As String = CmdLine(0).Trim
                        Dim NumStr As String = CmdLine(1).Trim
                        Dim UnitStr As String = CmdLine(2).Trim
                        If ListName.CompareTo("SaParameter") = 0 Then

                            ' A failed parse drops only the current line, and the field keeps its
                            ' cleared value. Unknown keys match no Case and change nothing.
                            Try
                                Select Case KeyCode
                                    Case "YaxisUnit" : YaxisUnitValue = NumStr
                                    Case "FreqStart" : FreqStartHzValue = Long.Parse(NumStr)
                                    Case "FreqStop" : FreqStopHzValue = Long.Parse(NumStr)
                                    Case "RefLevel" : ReferenceLevelValue = Double.Parse(NumStr)
                                    Case "RefLevelOffset" : ReferenceLevelOffsetValue = Double.Parse(NumStr)
                                    Case "Att" : AttDbValue = Integer.Parse(NumStr)
                                    Case "AttAuto" : AttAutoValue = Boolean.Parse(NumStr)
                                    Case "Rbw" : RbwHzValue = Integer.Parse(NumStr)
                                    Case "RbwAuto" : RbwAutoValue = Boolean.Parse(NumStr)
                                    Case "Vbw" : VbwHzValue = Integer.Parse(NumStr)
                                    Case "VbwAuto" : VbwAutoValue = Boolean.Parse(NumStr)
                                    Case "SweepTime" : SweepTimeSValue = Double.Parse(NumStr)
                                    Case "SweepTimeAuto" : SweepTimeAutoValue = Boolean.Parse(NumStr)
                                    ' Enum.Parse accepts alias names and digit strings. Write
                                    ' always stores the first-declared name.
                                    Case "Detector" : DetectorValue = CType([Enum].Parse(GetType(DetectorType), NumStr), DetectorType)
                                    Case "TraceMode" : TraceModeValue = CType([Enum].Parse(GetType(TraceModeType), NumStr), TraceModeType)
                                    Case "SweepCount" : SweepCountValue = Integer.Parse(NumStr)
                                    Case "PreAmp" : PreAmpValue = NumStr
                                    Case "TracePoints" : TracePointsValue = Integer.Parse(NumStr)
                                    Case "WaitSec" : WaitSecValue = Double.Parse(NumStr)
                                    Case "NRAUnit" : NRAUnitStr = NumStr
                                    Case "NRAAntType" : NRAAntType = NumStr
                                    Case "DcCoupling" : DcCoupling = Boolean.Parse(NumStr)

                                End Select

                            Catch
                            End Try

                        ElseIf ListName.CompareTo("*SaParameter") = 0 Then

                            '=== その他の入力後期条件の項目 === 上記以外のコマンドだった場合はこちらからチェック
                            Try
                                ' Probe and FieldType lines are skipped unless IsDataRead is True.
                                ' Continue While moves on to the next line from inside the Try.
                                If KeyCode <> "" Then
                                    '単位変更後にProbe、FieldType設定が走る関係で、本体起動中のPara変更的にはここで処理しないように修正
                                    If IsDataRead = False AndAlso KeyCode = "Probe" Then Continue While
                                    If IsDataRead = False AndAlso KeyCode = "FieldType" Then Continue While

                                    Dim stFlag As Boolean = False
                                    ' The first item with exactly this name takes the value. Later
                                    ' items with the same name are left alone.
                                    For j As Integer = 0 To DefParam.Length - 1
                                        If DefParam(j).Name = KeyCode Then
                                            DefParamVal(j) = NumStr
                                            stFlag = True
                                            Exit For
                                        End If
                                    Next

                                    ' Reached when no item has this name. When IsDataRead is True
                                    ' the key is appended as a new item, DataPoints included, even
                                    ' though it has already set TracePoints.
                                    If stFlag = False Then
                                        '定義リストにない場合
                                        If KeyCode = "DataPoints" Then TracePointsValue = Integer.Parse(NumStr)
                                        If IsDataRead Then
                                            ' ReDim Preserve to the old Length grows each array by
                                            ' exactly one element. The new item's Colm and Type
                                            ' stay at 0 and Nothing.
                                            ReDim Preserve DefParam(DefParam.Length)
                                            ReDim Preserve DefParamVal(DefParamVal.Length)
                                            DefParam(DefParam.Length - 1).Name = KeyCode
                                            DefParam(DefParam.Length - 1).DefValue = NumStr
                                            DefParamVal(DefParamVal.Length - 1) = NumStr
                                            DefParam(DefParam.Length - 1).Unit = UnitStr
                                        End If
                                    End If
                                End If
                            Catch
                            End Try
                        End If
                    End If
                End If
            End While
        End Sub


        '＝＝＝ 拡張用
        Public Sub SetDefparam(ByVal DefP() As String, Optional ByVal SetDefValue As Boolean = True)
            ' Each string defines one item. A Nothing argument leaves both arrays unchanged, while
            ' an empty array resizes both to zero items.
            If Not DefP Is Nothing Then
                ' DefParam is rebuilt from scratch, but DefParamVal keeps its old values by index
                ' because of Preserve. With SetDefValue False, those values remain for the indexes
                ' that still exist.
                ReDim Me.DefParam(DefP.Length - 1)
                ReDim Preserve DefParamVal(DefP.Length - 1)
                '' Name,20,CB,,3σ0.45dB(0-4GHz)|3σ0.5dB(4-6GHz)|3σ 0.7dB(8-18GHz),3σ0.45dB(0-4GHz),3σ0.5dB(4-6GHz),3σ 0.7dB(8-18GHz)
                For i As Integer = 0 To DefP.Length - 1
                    Dim DefPram() As String = DefP(i).Split(","c)
                    Me.DefParam(i).Name = DefPram(0).Trim
                    ' CInt throws when the column field is not a number. Nothing catches the
                    ' exception here, so the caller receives it.
                    Me.DefParam(i).Colm = CInt(DefPram(1).Trim)

                    Me.DefParam(i).Type = DefPram(2).Trim
                    Me.DefParam(i).Unit = DefPram(3).Trim
                    Me.DefParam(i).DefValue = DefPram(4).Trim

                    If SetDefValue Then DefParamVal(i) = DefParam(i).DefValue

                    Select Case DefParam(i).Type
                        Case "L"
                        Case "LV"
                        Case "CB"
                            '＝＝＝コンボボックスの選択肢
                            ReDim DefParam(i).SelItems(DefPram.Length - 5 - 1)
                            For n As Integer = 0 To DefPram.Length - 6 ''１個分ずれていることに注意
                                DefParam(i).SelItems(n) = DefPram(n + 5).Trim
                            Next
                        Case "N"
                            '＝＝＝数値入力時の範囲
                            Me.DefParam(i).RngStart = DefPram(5).Trim
                            Me.DefParam(i).RngStop = DefPram(6).Trim
                            Me.DefParam(i).RngStep = DefPram(7).Trim
                        Case "T"
                        Case "C"
                            Me.DefParam(i).RngStart = DefPram(5).Trim         '11/10
                        Case "BT"
                            Me.DefParam(i).RngStart = DefPram(5).Trim         '11/10
                    End Select
                Next
            End If
        End Sub

        ''' <summary>
        ''' As the Default property, obj("Name") reads or writes an item by name. Get returns the
        ''' first match's DefValue when the item is type L or has no value set, and its current
        ''' value otherwise. An unknown name returns "". Set writes every item with that name,
        ''' including L items whose value Get then ignores.
        ''' </summary>
        Default Public Property DefParamValue(ByVal Name As String) As String
            Get
                For i As Integer = 0 To DefParam.Length - 1
                    If Name = DefParam(i).Name Then
                        If DefParam(i).Type = "L" OrElse IsNothing(DefParamVal(i)) Then
                            Return DefParam(i).DefValue
                        Else
                            Return DefParamVal(i)
                        End If
                    End If
                Next
                Return ""
            End Get
            Set(ByVal Value As String)
                For i As Integer = 0 To DefParam.Length - 1
                    If Name = DefParam(i).Name Then
                        DefParamVal(i) = Value
                    End If
                Next
            End Set
        End Property


        ''' <summary>
        ''' Level unit names as YaxisUnit holds them, for a driver's Select Case on that string.
        ''' </summary>
        Public Class LevelUnit
            Public Const dBm As String = "dBm"
            Public Const dBmV As String = "dBmV"
            Public Const dBmA As String = "dBmA"
            Public Const V As String = "V"
            Public Const W As String = "W"
            Public Const A As String = "A"
            Public Const dBuV As String = "dBuV"
            Public Const dBuA As String = "dBuA"
        End Class

        ''' <summary>
        ''' The first eight members match the LevelUnit names. The remaining four members carry
        ''' other unit names.
        ''' </summary>
        Public Enum UnitType
            dBm
            dBmV
            dBmA
            V
            W
            A
            dBuV
            dBuA
            dBuV_m
            dBuA_m
            dBpT
            dBG
        End Enum


        ''' <summary>
        ''' Separate from TraceModeType. TraceType.Average is 1 while TraceModeType.Average is 3, so
        ''' converting one enum to the other by numeric value changes the meaning.
        ''' </summary>
        Public Enum TraceType
            Write      '0 :Write (Clear & Write)
            Average    '1 :Average (Video Average)
            MaxHold    '2 :Max Hold
            MinHold    '3 :Min Hold
            View       '4 :View
            Blank      '5 :Blank
            ' Other spellings, as in DetectorType.
            Normal = Write
            WriteRead = Write
            Writ = Write
            ClearWrite = Write
            Clr_Write = Write
            WriteThrough = Write
            Aver = Average
            VideoAverage = Average
            MAX_HOLD = MaxHold
            Maximum = MaxHold
            MIN_HOLD = MinHold
            Minimum = MinHold
        End Enum
    End Class
End Namespace
