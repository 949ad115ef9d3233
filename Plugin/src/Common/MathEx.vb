' Shared numeric helpers for linear interpolation, rounding to a power-of-ten step (nearest, floor
' and a tolerant ceiling), swapping two variables, and folding angles in degrees into -180..+180;
' ValuePrefix holds an already scaled value with its prefix text. The three rounding functions use
' one scheme: divide by the step 10^Exponent, make a whole number, then multiply back by the step
' held as Decimal. AngleDiff relies on Angle180 for its range.
Option Strict On
Option Explicit On

Namespace Common

    ''' <summary>
    ''' 値と接頭語
    ''' </summary>
    Public Class ValuePrefix
        ''' <summary>
        ''' 値
        ''' </summary>
        Public value As Double
        ''' <summary>
        ''' 接頭語
        ''' </summary>
        Public prefix As String
    End Class

    ''' <summary>
    ''' 数学関係クラス
    ''' </summary>
    Public Class MathEx

        ' ------------------------
        '     補間処理
        ' ------------------------
        ''' <summary>
        ''' 補間処理
        ''' </summary>
        ''' <param name="X">入力点</param>
        ''' <param name="X1">点0のX座標</param>
        ''' <param name="X2">点1のX座標</param>
        ''' <param name="Y1">点0のY座標</param>
        ''' <param name="Y2">点1のY座標</param>
        ''' <returns>補間で求めたY座標</returns>
        Public Shared Function Interpolate( _
            ByVal X As Double, _
            ByVal X1 As Double, _
            ByVal X2 As Double, _
            ByVal Y1 As Double, _
            ByVal Y2 As Double) As Double

            ' When both points share an X the slope is undefined, so the first point's Y is
            ' returned instead of dividing by zero.
            If X2 - X1 = 0 Then
                Interpolate = Y1
            Else
                ' Line through both points evaluated at X; X outside X1..X2 extrapolates. Example:
                ' X=5 between (0,0) and (10,100) gives 100/10*5+0 = 50.
                Interpolate = (Y2 - Y1) / (X2 - X1) * (X - X1) + Y1
            End If

        End Function


        ' ------------------------
        '     数値処理(四捨五入/切り捨て/切り上げ)
        ' ------------------------
        ''' <summary>
        ''' 数値処理(四捨五入)
        ''' </summary>
        ''' <param name="Value">対象となる値</param>
        ''' <param name="Exponent">何桁丸めるか</param>
        ''' <returns>四捨五入して求めた値</returns>
        Public Shared Function Round(ByVal Value As Double, ByVal Exponent As Integer) As Double
            Dim Coef As Decimal

            ' Exponent sets the step: 2 rounds to hundreds, -2 to hundredths.
            Coef = CDec(10 ^ Exponent)
            ' Format "0" turns the quotient into the nearest whole number. Example: Value 1234,
            ' Exponent 2 gives 12.34, then "12", then 1200.
            Round = CDec((Value / CDbl(Coef)).ToString("0")) * Coef
        End Function

        ''' <summary>
        ''' 数値処理(切り捨て)
        ''' </summary>
        ''' <param name="Value">対象となる値</param>
        ''' <param name="Exponent">何桁丸めるか</param>
        ''' <returns>切り捨てして求めた値</returns>
        Public Shared Function RoundDown(ByVal Value As Double, ByVal Exponent As Integer) As Double
            Dim Coef As Decimal

            Coef = CDec(10 ^ Exponent)
            ' Int floors toward minus infinity, so negatives move away from zero: -1234 with
            ' Exponent 2 gives -13 steps, i.e. -1300.
            RoundDown = CDec(Int(Value / CDbl(Coef)).ToString("0")) * Coef
        End Function

        ''' <summary>
        ''' 数値処理(切り上げ)
        ''' </summary>
        ''' <param name="Value">対象となる値</param>
        ''' <param name="Exponent">何桁丸めるか</param>
        ''' <returns>切り上げして求めた値</returns>
        Public Shared Function RoundUp(ByVal Value As Double, ByVal Exponent As Integer) As Double
            Dim Dec As Decimal
            Dim Coef As Decimal

            Coef = CDec(10 ^ Exponent)
            ' Starts from the floored multiple, as RoundDown does.
            Dec = CDec(Int(Value / CDbl(Coef)).ToString("0"))
            Dec = Dec * Coef
            ' A step is added only when Value lies more than 1% of a step past the floored
            ' multiple. Example: 1234 is 34 above 1200 and becomes 1300, while 1200.5 is within 1
            ' and stays 1200.
            If System.Math.Abs(Value - CDbl(Dec)) > CDbl(Coef) * 0.01 Then
                Dec = Dec + Coef
            End If
            Return CDbl(Dec)
        End Function


        ' ------------------------
        '     値の入れ替え
        ' ------------------------
        ''' <summary>
        ''' 値の入れ替え
        ''' </summary>
        ''' <param name="Value1">値1</param>
        ''' <param name="Value2">値2</param>
        Public Shared Sub Swap(ByRef Value1 As Double, ByRef Value2 As Double)
            ' ByRef lets the caller's own variables trade values; the temporary keeps the first
            ' value while it is overwritten.
            Dim Tmp As Double
            Tmp = Value1
            Value1 = Value2
            Value2 = Tmp
        End Sub

        ''' <summary>
        ''' 値の入れ替え
        ''' </summary>
        ''' <param name="Value1">値1</param>
        ''' <param name="Value2">値2</param>
        Public Shared Sub Swap(ByRef Value1 As Integer, ByRef Value2 As Integer)
            Dim Tmp As Integer
            Tmp = Value1
            Value1 = Value2
            Value2 = Tmp
        End Sub


        ' ------------------------
        '     角度の差＆角度を±180°の範囲に収める
        ' ------------------------
        ''' <summary>
        ''' 角度の差
        ''' </summary>
        ''' <param name="Angle1">1つめの角度</param>
        ''' <param name="Angle2">2つめの角度</param>
        ''' <returns>角度の差</returns>
        ''' <remarks>-180°～+180°で返す</remarks>
        Public Shared Function AngleDiff(ByVal Angle1 As Double, ByVal Angle2 As Double) As Double
            ' Signed turn from Angle1 to Angle2, for example 350 to 10 gives -340, which is folded
            ' to +20.
            AngleDiff = Angle180(Angle2 - Angle1)
        End Function

        ''' <summary>
        ''' 角度を±180°の範囲に収める
        ''' </summary>
        ''' <param name="Angle360">対象となる角度</param>
        ''' <returns>±180°の範囲</returns>
        Public Shared Function Angle180(ByVal Angle360 As Double) As Double
            Dim Angle As Double
            ' Mod keeps the dividend's sign, so the remainder lies in -360..360: 370 gives 10,
            ' while -190 stays -190.
            Angle = Angle360 Mod 360

            ' 190 becomes -170; exactly 180 is left as is.
            If 180 < Angle Then
                Angle = Angle - 360
            End If
            ' -190 becomes 170; -180 is kept, so both ends of the range can come back.
            If Angle < -180 Then
                Angle = Angle + 360
            End If

            Angle180 = Angle
        End Function
    End Class

End Namespace
