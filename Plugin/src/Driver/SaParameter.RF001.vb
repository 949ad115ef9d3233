Namespace Driver
    Partial Public Class SaParameter
        ''' <summary>
        ''' RFNet RF001: sets the standard members from its definition items (the DefParam of its
        ''' driver: Start Freq, SPan, RBW, Ref Level, ATT, Trace Mode, Sweep Count), which the
        ''' driver's sweep and the checks read.
        ''' </summary>
        Public Sub GetSetRF001()
            FreqStartHz = CLng(Common.UnitEx.RemoveSubUnit(DefParamValue("Start Freq")))
            FreqStopHz = FreqStartHz + CLng(Common.UnitEx.RemoveSubUnit(DefParamValue("SPan")))
            RbwHz = CInt(Common.UnitEx.RemoveSubUnit(DefParamValue("RBW")))
            ReferenceLevel = Val(DefParamValue("Ref Level"))
            AttDb = CInt(Val(DefParamValue("ATT")))
            TraceMode = [Enum].Parse(GetType(TraceModeType), DefParamValue("Trace Mode"))
            SweepCount = CInt(Val(DefParamValue("Sweep Count")))
            ' the driver's sweep takes one point per RBW step over the span
            TracePoints = CInt((FreqStopHz - FreqStartHz) / RbwHz) + 1
        End Sub
    End Class
End Namespace
