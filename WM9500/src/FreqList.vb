''' <summary>
''' Builds a grid of 7591 frequencies from 10 Hz to 400 kHz plus a display position for each, and
''' converts between index, frequency and position. Init must run first; until then both tables hold
''' zeros. The step is 1 Hz up to 1 kHz, then 5, 50 and 100 Hz from 1, 10 and 100 kHz, so 400 kHz
''' lands on index 7590. Position is log10 of the frequency scaled to 0..1, so 1 kHz sits near
''' 0.435. Index lookups clamp to 0..7590. A frequency lookup rounds up to the next grid point, so
''' 1002 Hz gives index 991, which is 1005 Hz.
''' </summary>
Public Module FreqList

    Public Const Points As Integer = 7591

    Public Const FreqMinHz As Double = 10
    Public Const FreqMaxHz As Double = 400000
    'ˋ=LOG10($S$56)-LOG($S$55)
    Public XposMin As Double = Math.Log10(FreqMinHz)
    Public XposDeno As Double = Math.Log10(FreqMaxHz) - Math.Log10(FreqMinHz)

    Private ReadOnly FreqHz_ As Double() = New Double(Points - 1) {}
    Private ReadOnly DispPx_ As Double() = New Double(Points - 1) {}

    Public Function Idx2FreqHz(ByVal idx As Integer) As Double
        'prevent idx > 7590 or idx<0
        idx = IIf(idx < 0, 0, IIf(idx > 7590, 7590, idx))
        Return FreqHz_(idx)
    End Function

    Public Function Idx2DispPx(ByVal idx As Integer) As Double
        'prevent idx > 7590 or idx<0
        idx = IIf(idx < 0, 0, IIf(idx > 7590, 7590, idx))
        Return DispPx_(idx)
    End Function

    Public Function FreqHz2Idx(ByVal FreqHz As Double) As Integer
        Dim Idx As Integer = 0

        Select Case FreqHz
            Case <= FreqMinHz
                Idx = 0
            Case >= FreqMaxHz
                Idx = (Points - 1)
            Case Else
                Idx = Array.FindIndex(FreqHz_, Function(AryD As Double) AryD >= FreqHz)
        End Select

        Return Idx
    End Function

    '投影片座標
    Public Sub Init()
        '自動填入預設的10~400kHz.
        Dim NextIncrement As Integer = 1
        FreqHz_(0) = FreqMinHz
        DispPx_(0) = 0
        For i As Integer = 1 To FreqHz_.Length - 1
            FreqHz_(i) = FreqHz_(i - 1) + NextIncrement

            '投影片座標
            DispPx_(i) = (Math.Log10(FreqHz_(i)) - XposMin) / XposDeno

            '遞增值進位處理
            Select Case FreqHz_(i)
                Case 1000.0
                    NextIncrement = 5
                Case 10000.0
                    NextIncrement = 50
                Case 100000.0
                    NextIncrement = 100
                Case FreqMaxHz
                    Exit For
            End Select

        Next

    End Sub
End Module
