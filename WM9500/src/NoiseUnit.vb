' Converts measured values between related units and maps unit-group enums to the display strings
' used for them. Decibel power and current units are converted by adding or subtracting fixed
' offsets, with dBm as the pivot: ConvertPowerUnit sends any source unit through ConvertTodBm and
' then ConvertFromDbm. Field-strength units are converted through an intermediate V/m value, and
' flux units by a factor of 10000. The Series enum picks one of the shared string arrays, and the
' position of a string in that array is the unit index that GetUnitStr and GetUnitIndex exchange.
Option Compare Text

Public Class NoiseUnit
    ''' <summary>
    ''' The three offsets agree with each other: 106.99 - 73.01 = 33.98, so converting dBm to dBuV
    ''' and then dBuV to dBuA gives the same result as the direct dBm to dBuA step.
    ''' </summary>
    Private Const dBm2dBuV As Double = 106.99
    Private Const dBm2dBuA As Double = 73.01
    Private Const A2V As Double = 33.98

#Region " Type 열거 "
    ''' <summary>
    ''' Member order in each of these enums matches the order of the same group's string array
    ''' below, so an enum value cast to Integer is a valid index into that array; for example
    ''' DbmType.dBuA is 2 and selects "dBuA".
    ''' </summary>
    Public Enum DbmType
        dBm
        dBuV
        dBuA
    End Enum

    Enum TeslaType
        T
    End Enum

    Enum PercentType
        Percent
    End Enum

    Enum VmType
        V_m
        A_m
        W_m
        W_cm
    End Enum

    Enum THMType
        T
        GAUS
    End Enum

    Enum NRAType
        dBm
        dBV
        dBmV
        dBuV
        dBV_m
        dBmV_m
        dBuV_m
        dBA_m
    End Enum
    Enum VoltType
        V
    End Enum

    Enum diffType
        dB
        etc
    End Enum

    ''' <summary>
    ''' None is -1, so the remaining members count up from 0, with dBm at 0 and diff at 7.
    ''' </summary>
    Public Enum Series
        None = -1
        dBm
        Tesla
        Percent
        Vm
        THM
        NRA
        Volt
        diff
    End Enum
#End Region

#Region " Type 변환 문자열 배열 "
    Public Shared DbmTypeStr As String() = {"dBm", "dBuV", "dBuA"}
    Public Shared TeslaTypeStr As String() = {"T"}
    Public Shared PercentTypeStr As String() = {"%"}
    Public Shared VmTypeStr As String() = {"V/m", "A/m", "W/m^2", "W/cm^2"}
    Public Shared THMTypeStr As String() = {"T", "GAUS"}
    Public Shared NRATypeStr As String() = {"dBm", "dBV", "dBmV", "dBuV", "dBV/m", "dBmV/m", "dBuV/m", "dBA/m"}
    Public Shared VoltTypeStr As String() = {"V"}
    ''' <summary>
    ''' The second entry is empty, so the etc member has no unit text.
    ''' </summary>
    Public Shared diffTypeStr As String() = {"dB", ""}

#End Region





    ''' <summary>
    ''' DBm To V,V/m To dB
    ''' </summary>
    ''' <param name="val"></param>
    ''' <param name="unit"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function OtherToDbm(val As Double, unit As String) As Double
        ' Delegates entirely to ConvertTodBm, so the same unit strings are recognised and an
        ' unrecognised one returns val unchanged.
        Return ConvertTodBm(val, unit)

    End Function


    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '   함수 명 : ConvertUnit
    '   내  용  : 단위변환 
    '   입력값  : NowValue
    '             NowUnit
    '             CvtUnit
    '   출력값  : Double
    '   작성일  :  2006-06-01
    '   최종수정일 : 2006-06-01
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Shared Function ConvertUnit(ByVal NowValue As Double, ByVal NowUnit As DbmType, ByVal CvtUnit As DbmType)

        ' Every pair of distinct DbmType members has a branch below, so for valid enum values the
        ' 0.0 starting value is always overwritten; for example -30 dBm to dBuV gives -30 + 106.99
        ' = 76.99. With no As clause the result reaches callers typed as Object.
        If NowUnit = CvtUnit Then
            Return NowValue
        End If
        Dim rtnValue As Double = 0.0
        Select Case NowUnit
            Case DbmType.dBm
                Select Case CvtUnit
                    Case DbmType.dBuV
                        rtnValue = NowValue + dBm2dBuV
                    Case DbmType.dBuA
                        rtnValue = NowValue + dBm2dBuA
                End Select
            Case DbmType.dBuV
                Select Case CvtUnit
                    Case DbmType.dBm
                        rtnValue = NowValue - dBm2dBuV
                    Case DbmType.dBuA
                        rtnValue = NowValue - A2V
                End Select

            Case DbmType.dBuA
                Select Case CvtUnit
                    Case DbmType.dBm
                        rtnValue = NowValue - dBm2dBuA
                    Case DbmType.dBuV
                        rtnValue = NowValue + A2V
                End Select
        End Select
        Return rtnValue
    End Function

    ''' <summary>
    ''' 측정단위로  변환
    ''' </summary>
    ''' <param name="NowValue">측정값</param>
    ''' <param name="NowUnit">입력단위</param>
    ''' <param name="CvtUnit">바꿀단위</param>
    ''' <returns>변환값</returns>

    Public Shared Function ConvertPowerUnit(ByVal NowValue As Double, ByVal NowUnit As String, ByVal CvtUnit As String)
        ' Under Option Compare Text these string matches ignore case, so "DBM" is handled like
        ' "dBm". Identical units are caught first; otherwise the value goes to dBm and then to the
        ' target, so 76.99 dBuV becomes -30 dBm and then 1E-06 W. A unit that neither helper
        ' recognises passes through unchanged on its side.
        Select Case NowUnit
            Case CvtUnit
                Return NowValue
            Case "dBm" 'Power
                Return ConvertFromDbm(NowValue, CvtUnit)
            Case Else
                Return ConvertFromDbm(ConvertTodBm(NowValue, NowUnit), CvtUnit)
        End Select
    End Function
    ''' <summary>
    ''' W,mW,dBm,dBV,dBuV,dBA,dBuA,dBmV,dBmA단위를 바꾼다. 절대값이므로 주의
    ''' </summary>
    ''' <param name="NowValue">측정값</param>
    ''' <param name="ToUnit">입력단위</param>
    ''' <returns>변환값</returns>
    Public Shared Function ConvertFromDbm(ByVal NowValue As Double, ByVal ToUnit As String) As Double
        ' Logarithmic targets are fixed offsets from the dBuV or dBuA value, 120 for the base unit
        ' and 60 for the milli unit; for example 0 dBm gives 106.99 - 120 = -13.01 dBV. Linear
        ' targets exponentiate: 20 dBm gives 10^(-1) = 0.1 W or 100 mW. Any unlisted unit returns
        ' the input as is.
        Select Case ToUnit
            Case "dBm"
                Return NowValue
            Case "W"
                Return 10 ^ ((NowValue - 30) / 10)
            Case "mW"
                Return 10 ^ ((NowValue) / 10)
            Case "dBV"                       'dBm측정이라고 가정할때
                Return NowValue + dBm2dBuV - 120
            Case "dBmV"
                Return NowValue + dBm2dBuV - 60
            Case "dBuV"
                Return NowValue + dBm2dBuV
            Case "dBA"
                Return NowValue + dBm2dBuA - 120
            Case "dBmA"
                Return NowValue + dBm2dBuA - 60
            Case "dBuA"
                Return NowValue + dBm2dBuA
            Case Else
                Return NowValue
        End Select
    End Function

    ''' <summary>
    ''' 측정단위에서 Dbm으로 변환
    ''' </summary>
    ''' <param name="NowValue">측정값</param>
    ''' <param name="FromUnit">입력단위</param>
    ''' <returns>변환값</returns>
    Public Shared Function ConvertTodBm(ByVal NowValue As Double, ByVal FromUnit As String) As Double
        ' Each listed unit is the exact inverse of its ConvertFromDbm branch, so the two functions
        ' round-trip; for example 0.1 W gives 10 * -1 + 30 = 20 dBm. For W and mW, Math.Log10
        ' returns negative infinity at zero and NaN for negative input, and those values reach
        ' callers as is.
        Select Case FromUnit
            Case "dBm"
                Return NowValue
            Case "W"
                Return 10 * Math.Log10(NowValue) + 30
            Case "mW"
                Return 10 * Math.Log10(NowValue)
            Case "dBV"                      'dBm측정이라고 가정할때
                Return NowValue - dBm2dBuV + 120
            Case "dBmV"
                Return NowValue - dBm2dBuV + 60
            Case "dBuV"
                Return NowValue - dBm2dBuV
            Case "dBA"
                Return NowValue - dBm2dBuA + 120
            Case "dBmA"
                Return NowValue - dBm2dBuA + 60
            Case "dBuA"
                Return NowValue - dBm2dBuA
            Case Else
                Return NowValue
        End Select
    End Function

    ''' <summary>
    ''' Human 에서 다른단위로 변환
    ''' </summary>
    ''' <param name="uT"></param>
    ''' <param name="unit"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>


    Public Shared Function UtToOther(uT As Double, unit As String) As Double
        ' Only "T" is passed through; every other unit string yields 0.
        Select Case unit
            Case "T"
                Return uT
            Case Else
                Return 0
        End Select
    End Function
    Public Shared Function OtherToUt(val As Double, unit As DbmType) As Double
        ' Only DbmType.dBm passes the value through; dBuV and dBuA yield 0.
        Select Case unit
            Case DbmType.dBm

                Return val

            Case Else
                Return 0

        End Select

    End Function
    ''' <summary>
    ''' Series값에서 해당 유닛 값얻어오기
    ''' </summary>
    ''' <param name="sers">그룹단위</param>
    ''' <param name="type">그룹 내 단위 인덱스</param>
    ''' <returns>문자열 값</returns>
    Public Shared Function GetUnitStr(ByVal sers As Series, ByVal type As Integer) As String
        Dim val As String = ""
        ' The type argument is used directly as an array index, so a value outside the chosen
        ' array throws IndexOutOfRangeException. Series.None and Series.NRA have no branch and
        ' give an empty string.
        Select Case sers
            Case Series.dBm
                val = DbmTypeStr(type)
            Case Series.Tesla
                val = TeslaTypeStr(type)
            Case Series.Percent
                val = PercentTypeStr(type)
            Case Series.Vm
                val = VmTypeStr(type)
            Case Series.THM
                val = THMTypeStr(type)
            Case Series.Volt
                val = VoltTypeStr(type)
            Case Series.diff
                val = diffTypeStr(type)
        End Select
        Return val
    End Function

    Public Shared Function GetTypeStr(ByVal sers As Series) As String()
        Dim val As String() = {""}
        ' The shared arrays themselves are returned, not copies, so writing into the result
        ' changes the tables used by every other method. Series.NRA has no branch and falls back
        ' to the single empty entry.
        Select Case sers
            Case Series.None
                val = {""}
            Case Series.dBm
                val = DbmTypeStr
            Case Series.Tesla
                val = TeslaTypeStr
            Case Series.Percent
                val = PercentTypeStr
            Case Series.Vm
                val = VmTypeStr
            Case Series.THM
                val = THMTypeStr
            Case Series.Volt
                val = VoltTypeStr
            Case Series.diff
                val = diffTypeStr
        End Select
        Return val
    End Function

    Public Shared Function GetUnitIndex(ByVal sers As Series, ByVal Unit As String) As Integer
        Dim uArr As String() = GetTypeStr(sers)
        Dim index As Integer = 0
        If Not IsNothing(TeslaTypeStr) AndAlso uArr.Length > 0 Then
            ' Array.IndexOf uses exact equality and is not affected by Option Compare Text, so
            ' matching here is case-sensitive, unlike the Select Case blocks above.
            index = Array.IndexOf(uArr, Unit)
        End If
        ' A unit that is not found maps to 0, the same index as the group's first unit; for
        ' Series.Vm, "W/m^2" gives 2 but "w/m^2" gives 0.
        If index < 0 Then index = 0
        Return index
    End Function
    Public Shared Function ConvertUnitNBM(ByVal MeasVal As Double, ByVal MeasUnit As String, ByVal CvtUnit As String)
        If CvtUnit = MeasUnit Then
            Return MeasVal
        End If
        If CvtUnit = MeasUnit Then Return MeasVal
        ' The sign is set aside and only the magnitude is converted, so the square roots below
        ' never receive a negative argument; the sign is applied again at the end.
        Dim sign As Integer = IIf(MeasVal >= 0, 1, -1)
        MeasVal = Math.Abs(MeasVal)           ' 부호변수 저장

        Dim rtn As Double = MeasVal

        Dim vol As Double = 0.0
        Dim Z As Double = 377.0028275212064               ' Ohm

        ' Every source unit is first expressed as a V/m value: A/m is multiplied by Z, and power
        ' densities use the square root of S times Z, with W/cm^2 also scaled by 10000. An
        ' unlisted source unit leaves vol at 0.
        Select Case MeasUnit
            Case "V/m"
                vol = MeasVal                             ' V
            Case "A/m"
                vol = MeasVal * Z                         ' V
            Case "W/m^2"
                vol = Math.Sqrt(MeasVal * Z)              ' V
            Case "W/cm^2"
                vol = Math.Sqrt(MeasVal * Z * 10000)      ' V
        End Select

        ' Each target is computed back from that value; for example 1 V/m gives 1 / 377.0028,
        ' about 0.0026525, in both A/m and W/m^2, and one ten-thousandth of that in W/cm^2. An
        ' unlisted target keeps rtn at the input magnitude.
        Select Case CvtUnit
            Case "V/m"
                rtn = vol
            Case "A/m"
                rtn = vol / Z
            Case "W/m^2"
                rtn = vol * vol / Z
            Case "W/cm^2"
                rtn = vol * vol / Z / 10000
        End Select
        rtn = sign * rtn                       ' 부호변수 곱하기

        Return rtn
    End Function

    Public Shared Function ConvertUnitTHM(ByVal MeasVal As Double, ByVal MeasUnit As String, ByVal CvtUnit As String)
        If CvtUnit = MeasUnit Then
            Return MeasVal
        End If
        Dim rtn As Double = MeasVal
        ' Only the source unit decides the direction: "T" is multiplied by 10000 and "GAUS" is
        ' divided by 10000, so 0.5 T gives 5000 and 5000 GAUS gives 0.5. An unlisted source unit
        ' returns the value unchanged.
        Select Case MeasUnit
            Case "T"
                rtn = MeasVal * 10000
            Case "GAUS"
                rtn = MeasVal / 10000
        End Select
        Return rtn
    End Function

End Class
