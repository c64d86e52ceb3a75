' Converts angles between five units chosen by an integer code: 0 radians, 1 decimal degrees, 2
' packed degrees-minutes-seconds (d.mmss), 3 grads and 4 mils. Each toX function takes a value and
' the code of its current unit. It returns the value unchanged when the unit already matches, and
' otherwise scales it by a fixed factor. d.mmss inputs are first unpacked with toDecimalDegrees,
' and toDegreesMinutesSeconds reaches decimal degrees first and then packs through its own case 1.
' Unknown codes return the value unchanged.
Namespace PribeNia_Civil_3D_Utilities_2015
Public NotInheritable Class ConvertAngle

    Public Shared Function toDecimalDegrees(ByVal dAngle As Double, ByVal kAngleUnit As UInt32) As Double
        Select Case kAngleUnit
            Case 0
                ' Dividing by pi/180, the radians in one degree, gives degrees.
                dAngle = dAngle / 0.017453292519943295
            Case 1
                Return dAngle
            Case 2
                ' d.mmss format
                Dim intdeg As Integer = CInt(Fix(Math.Round(dAngle, 9)))
                Dim decdeg As Double = dAngle - intdeg
                Dim mindeg As Integer = CInt(Fix(Math.Round(decdeg * 100, 9)))
                Dim secs As Double = 10000 * (decdeg - mindeg / 100)
                Dim minfrac As Double = mindeg / 60
                Dim secfrac As Double = secs / 3600
                dAngle = intdeg + (minfrac + secfrac)

                Return dAngle

            Case 3
                dAngle = dAngle * 0.9 '0.9 degrees per grad.
            Case 4
                ' 0.05625 degrees per mil, which is 360/6400.
                dAngle = dAngle * 0.05625
            Case Else
        End Select
        Return dAngle
    End Function
    Shared Function toDegreesMinutesSeconds(ByVal dAngle As Double, ByVal kAngleUnit As UInt32) As Double

        Select Case kAngleUnit
            ' d.ms
            '  30.08  -> from 30 & 8/60's of a deg.
            '  30.0800   -> from 30 degrees, 8 minutes, & exactly 0 seconds
            '  30.08305556  -> 30 deg., 8 min., 18 secs
            Case 0
                dAngle = dAngle / 0.017453292519943295
                dAngle = toDegreesMinutesSeconds(dAngle, 1)
                Return dAngle

            Case 1
                ' This reverses case 2 of toDecimalDegrees. For 30.138333: 30 degrees, 0.138333 ×
                ' 60 = 8.3 so 8 minutes, 0.3 × 60 = 18 seconds, packed as 30 + 0.08 + 0.0018 =
                ' 30.0818.
                Dim intdeg As Integer = CInt(Fix(Math.Round(dAngle, 9)))
                Dim decdeg As Double = dAngle - intdeg
                Dim decmin As Double = decdeg * 60
                Dim minu As Integer = CInt(Fix(Math.Round(decmin, 9)))
                Dim decsec As Double = (decmin - minu) * 60
                ' get seconds, & move them to the right of the minutes
                dAngle = intdeg + (minu / 100 + decsec / 10000)
                Return dAngle

            Case 2 ' this is the current format!
                ' so "convert to current format" does nothing.
                Return dAngle
            Case 3
                dAngle = dAngle * 0.9
                dAngle = toDegreesMinutesSeconds(dAngle, 1)
                Return dAngle
            Case 4
                dAngle = dAngle * 0.05625
                dAngle = toDegreesMinutesSeconds(dAngle, 1)
                Return dAngle

            Case Else
                ' not supporting legacy Mils
                Return dAngle
        End Select
    End Function
    Shared Function toGradians(ByVal dAngle As Double, ByVal kAngleUnit As UInt32) As Double
        Select Case kAngleUnit
            Case 0
                ' pi/200 is the radians in one grad.
                dAngle = dAngle / 0.015707963267948967
                Return dAngle

            Case 1
                dAngle = dAngle / 0.9
                Return dAngle

            Case 2
                dAngle = ConvertAngle.toDecimalDegrees(dAngle, 2)
                dAngle = dAngle / 0.9
                Return dAngle

            Case 3
                Return dAngle

            Case 4
                ' There are 16 mils per grad (6400/400).
                dAngle = dAngle / 16
                Return dAngle

        End Select
        Return dAngle
    End Function

    Shared Function toMils(ByVal dAngle As Double, ByVal kAngleUnit As UInt32) As Double
        Select Case kAngleUnit
            Case 0
                ' pi/3200 is the radians in one mil.
                dAngle = dAngle / 0.0009817477042468104
                Return dAngle
            Case 1
                dAngle = dAngle / 0.05625
                Return dAngle
            Case 2
                dAngle = ConvertAngle.toDecimalDegrees(dAngle, 2)
                dAngle = dAngle / 0.05625
                Return dAngle
            Case 3
                ' 0.0625 grads per mil, so this multiplies by 16.
                dAngle = dAngle / 0.0625
                Return dAngle
            Case 4
                Return dAngle

        End Select
        Return dAngle
    End Function

    Shared Function toRadians(ByVal dAngle As Double, ByVal kAngleUnit As UInt32) As Double
        Select Case kAngleUnit
            Case 0
                Return dAngle

            Case 1
                ' 180/pi degrees per radian.
                dAngle = dAngle / 57.29577951308232
                Return dAngle

            Case 2
                dAngle = ConvertAngle.toDecimalDegrees(dAngle, 2)
                dAngle = dAngle / 57.29577951308232
                Return dAngle

            Case 3
                ' 200/pi grads per radian.
                dAngle = dAngle / 63.66197723675813
                Return dAngle

            Case 4
                ' 3200/pi mils per radian.
                dAngle = dAngle / 1018.5916357881301
                Return dAngle

        End Select
        Return dAngle
    End Function
End Class
End Namespace
