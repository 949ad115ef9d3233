' Holds one area-check setting: an enable flag, a start, stop, pitch and check range for each of
' X, Y and Z, and an optional angle check with a centre Direction and per-axis angle ranges. Clear
' restores the defaults, CopyFrom duplicates another instance, and Write and Read store the values
' as an "[AreaEx]" section of "key, value, unit" lines. Read calls Clear first, so keys missing
' from the stream keep their defaults. Option Compare Text makes the Select Case in Read match
' keys without regard to case.
Option Compare Text

Public Class AreaInfoEx

    ''' <summary>Display ON/OFF</summary>
    Public Property ExAreaEffect As Boolean = False

    ''' <summary>
    ''' X-axis values, written with an "mm" unit label, with pitch stored under key mXStep and check
    ''' range under mXCahekRange; Read must use the same spellings.
    ''' </summary>
    Public Property mXStart As Double = 0
    Public Property mXStop As Double = 0
    Public Property mXPitch As Double = 0
    Public Property mXCheckR As Double = 0

    ''' <summary>
    ''' Declared in X, Z, Y order but written in X, Y, Z order; Read matches by key, so the order of
    ''' lines in the file does not matter.
    ''' </summary>
    Public Property mZStart As Double = 0
    Public Property mZStop As Double = 0
    Public Property mZPitch As Double = 0
    Public Property mZCheckR As Double = 0

    Public Property mYStart As Double = 0
    Public Property mYStop As Double = 0
    Public Property mYPitch As Double = 0
    Public Property mYCheckR As Double = 0

    ''' <summary>Angle Check Range ON/OFF</summary>
    Public Property AngleCheck As Boolean = False

    ''' <summary>Angle</summary>
    Public Property Angle As New Direction(0.0, 0.0, 0.0)

    ''' <summary>AngleRange</summary>
    Public Property AgCheckR As New Direction(180.0, 180.0, 180.0)

    ''' <summary>Reset parameters to their default values.</summary>
    Public Sub Clear()
        ExAreaEffect = False

        mXStart = 0
        mXStop = 0
        mXPitch = 0
        mXCheckR = 0

        mZStart = 0
        mZStop = 0
        mZPitch = 0
        mZCheckR = 0

        mYStart = 0
        mYStop = 0
        mYPitch = 0
        mYCheckR = 0

        AngleCheck = False
        ' dSet changes the existing Direction objects rather than assigning new ones, so
        ' references to Angle and AgCheckR held elsewhere still point to this object's values.
        Angle.dSet(0, 0, 0)
        AgCheckR.dSet(180, 180, 180)
    End Sub

    ''' <summary>Copy source parameter to this object.</summary>
    ''' <param name="Source">source parameter</param>
    Public Sub CopyFrom(ByVal Source As AreaInfoEx)
        ' A Nothing Source throws a NullReferenceException here, before any value has changed.
        ExAreaEffect = Source.ExAreaEffect

        mXStart = Source.mXStart
        mXStop = Source.mXStop
        mXPitch = Source.mXPitch
        mXCheckR = Source.mXCheckR

        mZStart = Source.mZStart
        mZStop = Source.mZStop
        mZPitch = Source.mZPitch
        mZCheckR = Source.mZCheckR

        mYStart = Source.mYStart
        mYStop = Source.mYStop
        mYPitch = Source.mYPitch
        mYCheckR = Source.mYCheckR

        AngleCheck = Source.AngleCheck
        ' Calls CopyFrom on this object's own Direction instances rather than taking Source's
        ' references.
        Angle.CopyFrom(Source.Angle)
        AgCheckR.CopyFrom(Source.AgCheckR)

    End Sub

    ''' <summary>Write data into file.</summary>
    Public Sub Write(ByVal Strm As IO.StreamWriter)

        Strm.WriteLine("[AreaEx]")
        ' Flag and angle lines end with "{1}, ", so they still split into three fields (for
        ' example "ExAreaEffect, True, " gives an empty third field), which Read needs before it
        ' accepts a line.
        Strm.WriteLine("{0}, {1}, ", "ExAreaEffect", ExAreaEffect)
        Strm.WriteLine("{0}, {1}, {2}", "mXStart         ", mXStart, "mm")
        Strm.WriteLine("{0}, {1}, {2}", "mXStop          ", mXStop, "mm")
        Strm.WriteLine("{0}, {1}, {2}", "mXStep          ", mXPitch, "mm")
        Strm.WriteLine("{0}, {1}, {2}", "mXCahekRange    ", mXCheckR, "mm")
        Strm.WriteLine("{0}, {1}, {2}", "mYStart         ", mYStart, "mm")
        Strm.WriteLine("{0}, {1}, {2}", "mYStop          ", mYStop, "mm")
        Strm.WriteLine("{0}, {1}, {2}", "mYStep          ", mYPitch, "mm")
        Strm.WriteLine("{0}, {1}, {2}", "mYCahekRange    ", mYCheckR, "mm")
        Strm.WriteLine("{0}, {1}, {2}", "mZStart         ", mZStart, "mm")
        Strm.WriteLine("{0}, {1}, {2}", "mZStop          ", mZStop, "mm")
        Strm.WriteLine("{0}, {1}, {2}", "mZStep          ", mZPitch, "mm")
        Strm.WriteLine("{0}, {1}, {2}", "mZCahekRange    ", mZCheckR, "mm")
        Strm.WriteLine("{0}, {1}, ", "AngleCheck      ", AngleCheck)
        ' The X angle is stored in Pitch, Y in Yaw and Z in Roll; Read uses the same mapping.
        Strm.WriteLine("{0}, {1}, ", "AngleX          ", Angle.Pitch)
        Strm.WriteLine("{0}, {1}, ", "AgXCheckR       ", AgCheckR.Pitch)
        Strm.WriteLine("{0}, {1}, ", "AngleY          ", Angle.Yaw)
        Strm.WriteLine("{0}, {1}, ", "AgYCheckR       ", AgCheckR.Yaw)
        Strm.WriteLine("{0}, {1}, ", "AngleZ          ", Angle.Roll)
        Strm.WriteLine("{0}, {1}, ", "AgZCheckR       ", AgCheckR.Roll)


    End Sub

    ''' <summary>Read data from file.</summary>
    Public Sub Read(ByVal Strm As IO.StreamReader)

        ' Resetting first means any key absent from the stream ends at its Clear default rather
        ' than its previous value.
        Clear()

        Dim section As String = ""

        Do

            Dim line As String = Strm.ReadLine
            ' The loop ends at the first zero-length line or the end of the stream, so a blank
            ' line ends the block; lines in other sections before it are read and ignored.
            If line Is Nothing OrElse line.Length = 0 Then Exit Do

            ' Trimming happens after the empty test, so a line of spaces does not end the loop; it
            ' splits into one field and is skipped.
            line = line.Trim

            If line.StartsWith("#") Then
                Continue Do
            End If

            If line.StartsWith("[") And line.EndsWith("]") Then
                ' "[AreaEx]" gives "AreaEx"; the name stays in effect for each following line
                ' until the next bracketed line.
                section = line.Substring(1, line.Length - 2)
                Continue Do
            End If

            Dim isReaded As Boolean = True

            Dim s() As String = line.Split(","c)
            ' "mXStart         , 12.5, mm" splits into three parts (upper bound 2) and is
            ' accepted; a line with fewer than two commas is skipped.
            If s.GetUpperBound(0) < 2 Then

                isReaded = False
            End If

            If isReaded Then
                Dim key As String = s(0).Trim
                Dim value As String = s(1).Trim
                Dim unit As String = s(2).Trim

                ' String.CompareTo is not affected by Option Compare Text, so the section name
                ' must match "AreaEx" including its case.
                If section.CompareTo("AreaEx") = 0 Then

                    ' The trimmed key drops the padding that Write adds; keys not listed here are
                    ' ignored.
                    Select Case key
                        ' Parse throws on a malformed value, and the exception leaves Read with
                        ' earlier keys already set and the remaining ones at their Clear defaults.
                        Case "ExAreaEffect" : ExAreaEffect = Boolean.Parse(value)

                        Case "mXStart" : mXStart = Double.Parse(value)
                        Case "mXStop" : mXStop = Double.Parse(value)
                        Case "mXStep" : mXPitch = Double.Parse(value)
                        Case "mXCahekRange" : mXCheckR = Double.Parse(value)

                        Case "mYStart" : mYStart = Double.Parse(value)
                        Case "mYStop" : mYStop = Double.Parse(value)
                        Case "mYStep" : mYPitch = Double.Parse(value)
                        Case "mYCahekRange" : mYCheckR = Double.Parse(value)

                        Case "mZStart" : mZStart = Double.Parse(value)
                        Case "mZStop" : mZStop = Double.Parse(value)
                        Case "mZStep" : mZPitch = Double.Parse(value)
                        Case "mZCahekRange" : mZCheckR = Double.Parse(value)


                        Case "AngleCheck" : AngleCheck = Boolean.Parse(value)
                        Case "AngleX" : Angle.Pitch = Double.Parse(value)
                        Case "AgXCheckR" : AgCheckR.Pitch = Double.Parse(value)
                        Case "AngleY" : Angle.Yaw = Double.Parse(value)
                        Case "AgYCheckR" : AgCheckR.Yaw = Double.Parse(value)
                        Case "AngleZ" : Angle.Roll = Double.Parse(value)
                        Case "AgZCheckR" : AgCheckR.Roll = Double.Parse(value)

                    End Select

                End If


            End If

        Loop

    End Sub

End Class
