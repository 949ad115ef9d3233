Namespace Driver
    '================================================================
    ' 磁場測定器(ELT-400)の測定条件
    '================================================================
    Public Class FieldTesterParameter
        ''' <summary>動作モード (0,1:曝露[%] / 2以上:磁束密度[T])</summary>
        Public Enum OperatingModeType
            ''' <summary>
            ''' The order of these members matters: ExposureUnit treats every value up to
            ''' ExpsReadyFull as an exposure mode in %, and ModeToString uses the value as an index
            ''' into OperatingModeStr, so adding a member or reordering them shifts both.
            ''' </summary>
            ExpsReadyStd
            ExpsReadyFull
            Timer
            Continuous
        End Enum
        Public Enum DetectorMode
            Peak
            Rms
        End Enum
        ''' <summary>
        ''' Values 0 to 3 index LowCutFreqStr, so Low10Hz (2) is shown as "10" and no (0) as "No";
        ''' that list has to grow with any new member.
        ''' </summary>
        Public Enum LowCutFreqType
            no
            Low1Hz
            Low10Hz
            Low30Hz
        End Enum
        Public Enum RangeType
            no
            Low
            High
        End Enum

        ' 各リストの並びは列挙値の順と一致させる
        Public Shared ReadOnly DetectorStr As String() = {"Peak", "RMS"}
        Public Shared ReadOnly LowCutFreqStr As String() = {"No", "1", "10", "30"}
        Public Shared ReadOnly MaxHoldStr As String() = {"False", "True"}
        Public Shared ReadOnly RangeStr As String() = {"No", "Low", "High"}

        Public Property OperatingMode As OperatingModeType
        Public Property Detector As DetectorMode
        Public Property LowCutFreq As LowCutFreqType
        Public Property Range As RangeType
        Public Property MaxHold As Boolean
        Public Property MaxHoldCount As Integer
        Public Property MaxHoldInterval As Double
        Public Property WaitSec As Double
        Public Property ICNIRP_Year As String

        Public Sub New()
            Clear()
        End Sub

        ''' <summary>
        ''' New calls this too, so a fresh object and a cleared one both start in ExpsReadyStd with
        ''' Peak, no low cut, no range, max hold off with count 1, and ICNIRP "1998".
        ''' </summary>
        Public Sub Clear()
            OperatingMode = OperatingModeType.ExpsReadyStd
            Detector = DetectorMode.Peak
            LowCutFreq = LowCutFreqType.no
            Range = RangeType.no
            MaxHold = False
            MaxHoldCount = 1
            MaxHoldInterval = 0.1
            WaitSec = 0
            ICNIRP_Year = "1998"
        End Sub

        ''' <summary>動作モードの表示名 (曝露モードはICNIRPの年版付き)</summary>
        Public ReadOnly Property OperatingModeStr As String()
            Get
                ' Built again on every read, so a change of ICNIRP_Year shows at once; with the
                ' default "1998", ExpsReadyStd reads "Exposure STD (ICNIRP 1998)".
                Return {"Exposure STD (ICNIRP " & ICNIRP_Year & ")", "Exposure Full (ICNIRP " & ICNIRP_Year & ")", "Field Strength Timer", "Field Strength Continuous"}
            End Get
        End Property

        ''' <summary>測定値の単位 (曝露モードは%, それ以外はT)</summary>
        Public ReadOnly Property ExposureUnit As String
            Get
                ' Timer (2) and Continuous (3) are above ExpsReadyFull (1), so they give "T", and
                ' both exposure modes give "%".
                Return If(OperatingMode <= OperatingModeType.ExpsReadyFull, "%", "T")
            End Get
        End Property

        ''' <summary>
        ''' Each of these four converters indexes its list with the enum value, so a property
        ''' holding a number outside its enum throws IndexOutOfRangeException here.
        ''' </summary>
        Public Function ModeToString() As String
            Return OperatingModeStr(OperatingMode)
        End Function
        Public Function DetectorToString() As String
            Return DetectorStr(Detector)
        End Function
        Public Function LowCutToString() As String
            Return LowCutFreqStr(LowCutFreq)
        End Function
        Public Function RangeToString() As String
            Return RangeStr(Range)
        End Function
    End Class
End Namespace
