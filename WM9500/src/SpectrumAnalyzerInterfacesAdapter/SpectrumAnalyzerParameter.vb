' Adapts spectrum analyzer settings from a plugin driver into the ISpectrumAnalyzerParameter shape
' the host frame consumes, and wraps trace samples into a TraceParam. Convert copies a
' Driver.SaParameter field by field into a new instance, and its start/stop values then decide
' IsCenterSpan and IsZeroSpan. CreateTraceParam pairs the driver's detector and trace-mode short
' strings with a sample array. Both shared methods return Nothing instead of throwing when their
' input is missing.
Imports Plugin
Imports SpectrumAnalyzerInterfaces

Namespace SpectrumAnalyzerInterfacesAdapter

''' <summary>
''' SPがプラグインから渡してくるパラメータ
''' </summary>
Friend Class SpectrumAnalyzerParameter
    Implements SpectrumAnalyzerInterfaces.ISpectrumAnalyzerParameter
    ''' <summary>
    ''' Zero span is judged in whichever frequency form is active: with FreqCENT 1000000 and
    ''' FreqSPAN 0 it is True, and with FreqCENT 0, FreqSTAR 500 and FreqSTOP 500 the difference is
    ''' 0, so it is also True.
    ''' </summary>
    Public ReadOnly Property IsZeroSpan As Boolean Implements SpectrumAnalyzerInterfaces.ISpectrumAnalyzerParameter.IsZeroSpan
        Get
            If IsCenterSpan Then
                Return Me.FreqSPAN = 0
            Else
                Return Me.FreqSTOP - Me.FreqSTAR = 0
            End If
        End Get
    End Property
    ''' <summary>
    ''' Any nonzero center frequency selects the center/span form; instances built by Convert never
    ''' set FreqCENT, so they always use start/stop.
    ''' </summary>
    Public ReadOnly Property IsCenterSpan As Boolean Implements SpectrumAnalyzerInterfaces.ISpectrumAnalyzerParameter.IsCenterSpan
        Get
            Return Me.FreqCENT <> 0
        End Get
    End Property
    Public Property AutoATT() As Boolean Implements SpectrumAnalyzerInterfaces.ISpectrumAnalyzerParameter.AutoATT
    Public Property AutoRBW() As Boolean Implements SpectrumAnalyzerInterfaces.ISpectrumAnalyzerParameter.AutoRBW
    Public Property AutoVBW() As Boolean Implements SpectrumAnalyzerInterfaces.ISpectrumAnalyzerParameter.AutoVBW
    Public Property AutoSWT() As Boolean Implements SpectrumAnalyzerInterfaces.ISpectrumAnalyzerParameter.AutoSWT
    Public Property FreqSTAR() As Decimal Implements SpectrumAnalyzerInterfaces.ISpectrumAnalyzerParameter.FreqSTAR
    Public Property FreqSTOP() As Decimal Implements SpectrumAnalyzerInterfaces.ISpectrumAnalyzerParameter.FreqSTOP
    Public Property FreqCENT() As Decimal Implements SpectrumAnalyzerInterfaces.ISpectrumAnalyzerParameter.FreqCENT
    Public Property FreqSPAN() As Decimal Implements SpectrumAnalyzerInterfaces.ISpectrumAnalyzerParameter.FreqSPAN
    Public Property REF() As Decimal Implements SpectrumAnalyzerInterfaces.ISpectrumAnalyzerParameter.REF
    Public Property ATT() As Decimal Implements SpectrumAnalyzerInterfaces.ISpectrumAnalyzerParameter.ATT
    Public Property RBW() As Decimal Implements SpectrumAnalyzerInterfaces.ISpectrumAnalyzerParameter.RBW
    Public Property VBW() As Decimal Implements SpectrumAnalyzerInterfaces.ISpectrumAnalyzerParameter.VBW
    Public Property SWT() As Decimal Implements SpectrumAnalyzerInterfaces.ISpectrumAnalyzerParameter.SWT
    Public Property PTS() As Decimal Implements SpectrumAnalyzerInterfaces.ISpectrumAnalyzerParameter.PTS
    Public Property CNT() As Decimal Implements SpectrumAnalyzerInterfaces.ISpectrumAnalyzerParameter.CNT
    Public Property DET() As String() Implements SpectrumAnalyzerInterfaces.ISpectrumAnalyzerParameter.DET
    Public Property MODE() As String() Implements SpectrumAnalyzerInterfaces.ISpectrumAnalyzerParameter.MODE
    Public Property COUPLE() As String Implements SpectrumAnalyzerInterfaces.ISpectrumAnalyzerParameter.COUPLE
    Public Property PREAMP() As String Implements SpectrumAnalyzerInterfaces.ISpectrumAnalyzerParameter.PREAMP
    Public Property OFFSET() As Decimal Implements SpectrumAnalyzerInterfaces.ISpectrumAnalyzerParameter.OFFSET
    Public Property UNIT As String Implements SpectrumAnalyzerInterfaces.ISpectrumAnalyzerParameter.UNIT
    Public Property UNITOffset As Integer Implements SpectrumAnalyzerInterfaces.ISpectrumAnalyzerParameter.UNITOffset

    ''' <summary>
    ''' プラグイン独自のパラメータを本フレーム用にコンバートする
    ''' </summary>
    ''' <param name="obj"></param>
    ''' <returns></returns>
    Public Shared Function Convert(obj As Driver.SaParameter) As SpectrumAnalyzerParameter
        If obj Is Nothing Then
            Return Nothing
        End If
        ' Only the fields assigned below are filled; FreqCENT, FreqSPAN, CNT, COUPLE, PREAMP,
        ' OFFSET and UNITOffset keep their defaults of 0 or Nothing.
        Dim ret As New SpectrumAnalyzerParameter()
        ret.FreqSTAR = obj.FreqStartHz
        ret.FreqSTOP = obj.FreqStopHz
        ret.PTS = obj.TracePoints
        ret.ATT = obj.AttDb
        ret.REF = obj.ReferenceLevel
        ret.SWT = obj.SweepTimeS
        ret.RBW = obj.RbwHz
        ret.VBW = obj.VbwHz

        ret.AutoATT = obj.AttAuto
        ret.AutoSWT = obj.SweepTimeAuto
        ret.AutoRBW = obj.RbwAuto
        ret.AutoVBW = obj.VbwAuto

        ' The detector's integer value is implicitly converted to its text and wrapped in a
        ' one-element array, because DET is a String array.
        ret.DET = New String() {CInt(obj.Detector)}
        ret.MODE = New String() {obj.SaModelName}

        ret.UNIT = obj.YaxisUnit
        Return ret
    End Function

    Public Shared Function CreateTraceParam(p As Driver.SaParameter, s() As Double) As SpectrumAnalyzerInterfaces.TraceParam
        ' With no array, or fewer than two samples, the result is Nothing rather than a
        ' TraceParam.
        If s Is Nothing OrElse s.Length < 2 Then
            Return Nothing
        End If

        ' The null-conditional calls let p be Nothing; both strings then come back Nothing and get
        ' the placeholders below, as do blank strings from the driver.
        Dim dt As String = p?.DetectorShortStr
        Dim md As String = p?.TraceModeShortStr(p?.TraceMode)
        If String.IsNullOrWhiteSpace(dt) Then
            dt = "No detector."
        End If
        If String.IsNullOrWhiteSpace(md) Then
            md = "No mode."
        End If
        Return New SpectrumAnalyzerInterfaces.TraceParam(dt, md, s)
    End Function
End Class

End Namespace
