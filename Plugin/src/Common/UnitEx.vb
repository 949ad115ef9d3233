' Picks an SI prefix from p to T for a number from the power of ten of its magnitude, and converts
' between plain values, scaled value-and-prefix pairs and display text. SubUnit is the hub: it
' returns the prefix and, by ByRef, the exponent each formatter divides by, giving "?" and
' exponent 0 where no prefix fits, which formatters render in scientific notation. Parsing runs
' the other way: RemoveSubUnit finds the first prefix letter and scales with CoefSubUnit, while
' ConvertFromValuePrefix looks up the whole prefix with CoefPrefix.
Option Strict On
Option Explicit On

Namespace Common

    ''' <summary>
    ''' 単位関係クラス
    ''' </summary>
    Public Class UnitEx

#Region "Constractors"

        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        Public Sub New()
        End Sub

#End Region

#Region "Methods"

#Region "単位の整形系"

        ' 単位整形系
        ' ------------------------
        '     単位あり値取得
        ' ------------------------
        ''' <summary>
        ''' 値を接頭語と接頭語に合わせた値に分ける
        ''' </summary>
        ''' <param name="Value">値</param>
        ''' <returns>値と接頭語</returns>
        Public Shared Function ConvertToValuePrefix(ByVal Value As Double) As ValuePrefix
            Dim Expo As Integer
            Dim tmpValue As Double
            Dim tmpString As String

            ' SubUnit fills Expo, so it must run before the division. Example: 4700 gives "k" and
            ' 3, so the pair is 4.7 and "k".
            tmpString = SubUnit(Value, Expo)
            tmpValue = Value / (10 ^ Expo)
            Return New ValuePrefix With {.prefix = tmpString, .value = tmpValue}
        End Function

        ''' <summary>
        ''' 接頭語付きの値を接頭語なしの値に変換する
        ''' </summary>
        ''' <param name="vp">値と接頭語</param>
        ''' <returns>接頭語なしの値</returns>
        Public Shared Function ConvertFromValuePrefix(ByVal vp As ValuePrefix) As Double
            Dim Expo As Integer
            Dim tmpValue As Double

            ' A "?" prefix from SubUnit matches no case in CoefPrefix and maps to exponent 0, so
            ' the value comes back unscaled, as it was stored.
            Expo = CoefPrefix(vp.prefix)
            tmpValue = vp.value * (10 ^ Expo)
            Return tmpValue
        End Function

        ''' <summary>
        ''' 値に適切な単位文字列を結合する
        ''' </summary>
        ''' <param name="Value">値</param>
        ''' <param name="FormatStr">フォーマット文字列</param>
        ''' <returns>単位付き値文字列</returns>
        Public Shared Function AddSubUnit(ByVal Value As Double, Optional ByVal FormatStr As String = "") As String
            Dim ReturnValue As String
            Dim tmpStr As String
            Dim Expo As Integer

            tmpStr = SubUnit(Value, Expo)
            ' No prefix fits this magnitude, so the unscaled value is shown in scientific form and
            ' FormatStr is ignored.
            If tmpStr = "?" Then
                ReturnValue = Format(Value, "Scientific")
            Else
                If FormatStr <> "" Then
                    FormatStr.Trim()
                End If
                ' Example: 4700 with "0.0" gives "4.7k"; for values from 1 to 999 the prefix is
                ' empty and the number is unscaled.
                ReturnValue = Format(Value / (10 ^ Expo), FormatStr) & tmpStr
            End If
            Return ReturnValue
        End Function

        ''' <summary>
        ''' 値に適切な単位文字列を結合する(間に空白有り)
        ''' </summary>
        ''' <param name="Value">値</param>
        ''' <param name="FormatStr">フォーマット文字列</param>
        ''' <returns>単位付き値文字列</returns>
        Public Shared Function AddSubUnitWs(ByVal Value As Double, Optional ByVal FormatStr As String = "") As String
            Dim ReturnValue As String
            Dim tmpStr As String
            Dim Expo As Integer

            tmpStr = SubUnit(Value, Expo)
            If tmpStr = "?" Then
                ReturnValue = Format(Value, "Scientific")
            Else
                If FormatStr <> "" Then
                    FormatStr.Trim()
                End If
                ' Same as AddSubUnit but with a space before the prefix; with an empty prefix the
                ' text still ends in that space.
                ReturnValue = Format(Value / (10 ^ Expo), FormatStr) & " " & tmpStr
            End If
            Return ReturnValue
        End Function

        ' ------------------------
        '     接頭語付き値取得
        ' ------------------------
        ''' <summary>
        ''' 値に適切な接頭語を返す
        ''' </summary>
        ''' <param name="Value">値</param>
        ''' <param name="Expo">指数</param>
        ''' <returns>接頭語</returns>
        Public Shared Function SubUnit(ByVal Value As Double, ByRef Expo As Integer) As String
            '値が0の時(未設定対策)
            If (Value = 0) Then
                Expo = 0
            Else
                ' Floor of log10 of the magnitude: 4700 gives 3, and 0.00047 gives -4 because Int
                ' rounds down. Zero is handled above because its logarithm is undefined.
                Expo = CInt(Int(System.Math.Log10(System.Math.Abs(Value))))
            End If
            ' Cases run from the top, so each band takes the largest multiple of three not above
            ' Expo: -4 falls to "u" with -6, giving 470u for 0.00047. Expo of 15 or more, or below
            ' -12, yields "?".
            Select Case Expo
                Case Is >= 15
                    SubUnit = "?" '単位がないときは？を返す
                    Expo = 0
                Case Is >= 12
                    SubUnit = "T"
                    Expo = 12
                Case Is >= 9
                    SubUnit = "G"
                    Expo = 9
                Case Is >= 6
                    SubUnit = "M"
                    Expo = 6
                Case Is >= 3
                    SubUnit = "k"
                    Expo = 3
                Case Is >= 0
                    SubUnit = ""
                    Expo = 0
                Case Is >= -3
                    SubUnit = "m"
                    Expo = -3
                Case Is >= -6
                    SubUnit = "u"
                    Expo = -6
                Case Is >= -9
                    SubUnit = "n"
                    Expo = -9
                Case Is >= -12
                    SubUnit = "p"
                    Expo = -12
                Case Else
                    SubUnit = "?" '単位がないときは？を返す
                    Expo = 0
            End Select
        End Function

        ''' <summary>
        ''' 単位文字が単位文字かを返す
        ''' </summary>
        ''' <param name="UnitChar">単位文字が？</param>
        ''' <returns>単位文字かどうか</returns>
        Public Shared Function IsSubUnit(ByVal UnitChar As String) As Boolean
            Dim Index As Integer
            ' Only the first character is looked at, so UnitChar must not be empty. Upper-case "K"
            ' counts as kilo here as in CoefSubUnit, and "u" stands for micro.
            Index = "pnumkKMGT".IndexOf(UnitChar.Chars(0))
            IsSubUnit = (0 <= Index)
        End Function

        ' ------------------------
        ' 接頭語付き数値のデコード
        ' ------------------------
        ''' <summary>
        ''' 接頭語付き数値を単位なしの値に変換
        ''' </summary>
        ''' <param name="WithUnitValue">接頭語つき最大を含む値</param>
        ''' <returns>単位なし値</returns>
        Public Shared Function RemoveSubUnit(ByVal WithUnitValue As String) As Double
            Dim i As Integer
            Dim iExpo As Integer
            Dim WithUnitLength As Integer = 0
            Dim DblValue As Double
            Dim DblUnit As Double
            Dim ReturnValue As Double

            If Not IsNothing(WithUnitValue) Then
                WithUnitLength = WithUnitValue.Length
            End If
            ' Val reads the leading number and stops at the first character it cannot use, so text
            ' without a prefix letter is returned as that number.
            DblValue = Val(WithUnitValue)
            ReturnValue = DblValue
            ' Stops at the first prefix letter anywhere in the text. Example: "4.7k" finds 'k' at
            ' index 3, Val("4.7") = 4.7, times 10^3 gives 4700; "5 mV" finds 'm' and gives 0.005.
            For i = 0 To WithUnitLength - 1
                If IsSubUnit(WithUnitValue.Chars(i)) Then
                    DblUnit = Val(WithUnitValue.Substring(0, i))
                    iExpo = CoefSubUnit(WithUnitValue.Chars(i))
                    ReturnValue = DblUnit * (10 ^ iExpo)
                    Exit For
                End If
            Next
            Return ReturnValue
        End Function

        ''' <summary>
        ''' 単位の指数
        ''' </summary>
        ''' <param name="UnitChar">単位</param>
        ''' <returns>指数</returns>
        Public Shared Function CoefSubUnit(ByVal UnitChar As String) As Integer
            Dim Expo As Integer

            ' Nothing and empty text both mean no prefix and give exponent 0.
            If UnitChar = Nothing OrElse UnitChar = "" Then
                Return 0
            End If

            ' Only the first character decides, so "kHz" counts as kilo; the NUL character and any
            ' unknown letter also give 0.
            Select Case UnitChar.Chars(0)
                Case Is = "T"c
                    Expo = 12
                Case Is = "G"c
                    Expo = 9
                Case Is = "M"c
                    Expo = 6
                Case Is = "k"c, "K"c
                    Expo = 3
                Case Is = ChrW(0)
                    Expo = 0
                Case Is = "m"c
                    Expo = -3
                Case Is = "u"c
                    Expo = -6
                Case Is = "n"c
                    Expo = -9
                Case Is = "p"c
                    Expo = -12
                Case Else
                    Expo = 0
            End Select
            Return Expo
        End Function

        ''' <summary>
        ''' Unlike CoefSubUnit this matches the whole string, so "kV" is not recognised and falls to
        ''' 0, as does "?".
        ''' </summary>
        Public Shared Function CoefPrefix(ByVal prifix As String) As Integer
            Dim Expo As Integer

            Select Case prifix
                Case Is = "T"
                    Expo = 12
                Case Is = "G"
                    Expo = 9
                Case Is = "M"
                    Expo = 6
                Case Is = "k"
                    Expo = 3
                Case Is = "K"
                    Expo = 3
                Case Is = ""
                    Expo = 0
                Case Is = "m"
                    Expo = -3
                Case Is = "u"
                    Expo = -6
                Case Is = "n"
                    Expo = -9
                Case Is = "p"
                    Expo = -12
                Case Else
                    Expo = 0
            End Select
            Return Expo
        End Function


        ' ------------------------
        '     単位あり値取得(値丸め)
        ' ------------------------
        ''' <summary>
        ''' 適切なオーダーに値を丸める(省略可能)
        ''' </summary>
        ''' <param name="Value">値</param>
        ''' <param name="Exponent">桁数</param>
        ''' <param name="CutDown">切り捨て</param>
        ''' <returns>桁を丸めた値</returns>
        Public Shared Function RoundSubUnit(ByVal Value As Double, ByVal Exponent As Integer, Optional ByVal CutDown As Boolean = False) As Object
            Dim Expo As Integer
            Dim Temp As Double
            Dim SubUniObj As Object
            Dim ans As Double

            ' Only Expo is used from this call; it is the exponent of the prefix band the value
            ' falls in.
            SubUniObj = SubUnit(Value, Expo)
            ' The step is the prefix band plus Exponent. Example: 4567 is in the k band (3); with
            ' Exponent -1 the step is 100, giving 4600, or 4500 when cutting down.
            Temp = 10.0# ^ (Expo + Exponent)
            If CutDown Then
                ' Int floors, so with CutDown negative values move further from zero.
                ans = Int(Value / Temp) * Temp
            Else
                ' MathEx.Round with the same combined exponent uses the same step size.
                ans = MathEx.Round(Value, Expo + Exponent)
            End If
            Return ans
        End Function

        ' ------------------------
        '     数桁表示
        ' ------------------------
        ''' <summary>
        ''' 数値を指定の桁数で表示した文字列を返す
        ''' </summary>
        ''' <param name="Value">値</param>
        ''' <param name="keta">有効数字</param>
        ''' <returns>桁合わせされた文字列</returns>
        Public Shared Function RoundValue(ByVal Value As Double, ByVal keta As Integer) As String
            Dim FormatStr As String = "F0"
            Dim MinKeta As Integer = 0

            If Value <> 0 Then
                ' Number of digits before the decimal point: 123.4 gives 3, 4.7 gives 1, and 0.047
                ' gives -1 since the floor of its log10 is -2.
                MinKeta = CInt(Int(System.Math.Log10(System.Math.Abs(Value))) + 1)
            End If
            ' Decimals are added only to reach keta significant digits: 4.7 with 3 gives "F2" and
            ' "4.70", 0.047 gives "F4" and "0.0470". A value with keta or more integer digits
            ' keeps "F0", so 12345 stays "12345". Zero gives keta decimals.
            If MinKeta < keta Then
                FormatStr = "F" & (keta - MinKeta).ToString
            End If
            Return Value.ToString(FormatStr)
        End Function

        ''' <summary>
        ''' 接頭語を除いた数値に対して数字合わせする(SubStrが"?"の場合は桁合わせなし)
        ''' </summary>
        ''' <param name="Value">値</param>
        ''' <param name="keta">有効数字</param>
        ''' <param name="SubStr">単位</param>
        ''' <returns>桁合わせされた文字列</returns>
        Public Shared Function RoundValueWithoutSubStr(ByVal Value As Double, ByVal keta As Integer, ByRef SubStr As String) As String
            Dim Expo As Integer
            ' SubStr is ByRef, so the caller gets the prefix alongside the scaled text; "?" is
            ' cleared so callers can append it without checking.
            SubStr = SubUnit(Value, Expo)

            If SubStr = "?" Then
                SubStr = ""
                RoundValueWithoutSubStr = Format(Value, "Scientific")
            Else
                ' Example: 4700 with keta 3 gives "4.70", and SubStr is "k".
                RoundValueWithoutSubStr = RoundValue(Value / (10 ^ Expo), keta)
            End If
        End Function

        ''' <summary>
        ''' 接頭語を除いた数値に対して数字合わせし、接頭語を付ける
        ''' </summary>
        ''' <param name="Value">値</param>
        ''' <param name="keta">有効数字</param>
        ''' <returns>桁合わせされた文字列</returns>
        Public Shared Function RoundValueWithSubStr(ByVal Value As Double, ByVal keta As Integer) As String
            Dim SubStr As String = ""
            ' Empty SubStr starts the ByRef exchange; the result is, e.g., "4.70k", or scientific
            ' text alone when no prefix fits.
            RoundValueWithSubStr = RoundValueWithoutSubStr(Value, keta, SubStr) & SubStr
        End Function

        ''' <summary>
        ''' 指定の接頭語に合わせた数値に対して数字合わせし、接頭語を付ける
        ''' </summary>
        ''' <param name="Value">値</param>
        ''' <param name="keta">有効数字</param>
        ''' <param name="SubStr">単位</param>
        ''' <returns>桁合わせされた文字列</returns>
        Public Shared Function RoundValuehSubStr(ByVal Value As Double, ByVal keta As Integer, ByVal SubStr As String) As String
            Dim Expo As Integer
            ' The caller's prefix is used instead of the one SubUnit would choose; an unknown
            ' prefix scales by 1 but is still appended.
            Expo = CoefSubUnit(SubStr)

            ' Example: 4700 with keta 3 and "M" gives 0.0047, two leading-zero places, so "F5" and
            ' "0.00470M".
            RoundValuehSubStr = RoundValue(Value / (10 ^ Expo), keta) & SubStr
        End Function

        ''' <summary>
        ''' 単位の分割をするかどうかを返す
        ''' </summary>
        ''' <param name="Unit">単位文字</param>
        ''' <returns>単位を分割するかどうか</returns>
        Public Shared Function UseSubUnit(ByVal Unit As String) As Boolean
            ' IndexOf = 0 means the unit starts with "dB", so percent and decibel units are not
            ' split into prefixes; Unit must not be Nothing.
            UseSubUnit = Not (Unit = "%" OrElse (Unit.IndexOf("dB") = 0))
        End Function

#End Region ' 単位の整形系

#End Region ' Methods

    End Class

End Namespace
