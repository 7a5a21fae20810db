''' <summary>
''' Computes the airmass toward a star given in J2000 coordinates at a Julian date, for an observer
''' whose position is held in the public fields. kk moves the position to the date through
''' Precession, which rotates for precession and then adds nutation and annual aberration. It then
''' builds an hour angle from sidereal time and turns the altitude term into an airmass. Nutation,
''' Aberration and SolarLongitudeDeg hand their results on through private fields, so Nutation must
''' run before Aberration, and the solar longitude must be computed before Eccentricity is read.
''' Each step catches its own exceptions, logs them and reports False.
''' </summary>
Public Class Airmass

    Private Logger As New Logger
    ''' <summary>
    ''' Geographic position in degrees. Both values default to zero and must be set before kk is
    ''' called; the longitude is added to Greenwich sidereal time, so east is positive.
    ''' </summary>
    Public ObserverLongitudeD As Double
    Public ObserverLatitudeD As Double
    ''' <summary>
    ''' Working state passed between steps. Nutation writes the obliquity and the two nutation
    ''' terms, and Aberration writes the two offsets. SolarLongitudeDeg writes the eccentricity and
    ''' the Sun's distance. Every Precession call overwrites them.
    ''' </summary>
    Private EpsilonRad As Double
    Private DeltaPsiDeg As Double
    Private DeltaEpsiDeg As Double
    Private AberationDeltaRadeg As Double
    Private AberationDeltaDecdeg As Double
    Private Eccentricity As Double
    Private SunRadiusVector As Double

    ''' <summary>
    ''' RAd and DEd are J2000 degrees. On success mAirmass is set and True is returned; on failure
    ''' False is returned and mAirmass is left as it was.
    ''' </summary>
    Public Function kk(ByVal JD As Double, ByVal RAd As Double, ByVal DEd As Double, ByRef mAirmass As Double) As Boolean

        Try

            ' Precession takes right ascension in hours and returns it in hours, with declination
            ' in degrees.
            Dim RAh = RAd / 15.0

            Dim NewRAh, NewDEd As Double

            ' Passing JD2000 as the start epoch makes T0 inside Precession zero.
            If Precession(JD2000, RAh, DEd, JD, NewRAh, NewDEd) = False Then
                Return False
            End If

            Dim HA = HourAngleDeg(NewRAh, JD)
            HA = HA * Math.PI / 180.0

            ' x is the cosine of the zenith distance, which is the sine of the altitude: 1 at the
            ' zenith, 0 on the horizon and negative below it.
            Dim x = Math.Sin(ObserverLatitudeD * Math.PI / 180.0) * Math.Sin(NewDEd * Math.PI / 180.0) + Math.Cos(ObserverLatitudeD * Math.PI / 180.0) * Math.Cos(NewDEd * Math.PI / 180.0) * Math.Cos(HA)

            ' For x = 0, Double division gives infinity instead of raising an exception, and below
            ' the horizon z is negative, so the Catch does not cover these cases.
            Dim z = 1 / x

            ' Secant with a quadratic correction. Example: an altitude of 30 degrees gives x = 0.5
            ' and z = 2, so the airmass is 2 × (1 − 0.0012 × 3) = 1.9928.
            mAirmass = z * (1 - 0.0012 * ((z ^ 2) - 1))
            Return True

        Catch ex As Exception
            Logger.Log(Logger.LogType.ErrorM, "Airmass failed: " + ex.Message, Nothing)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Example: LST 2 h and RA 23 h give (2 − 23) × 15 = −315, which wraps to 45 degrees.
    ''' </summary>
    Private Function HourAngleDeg(ByVal RAInHour As Double, ByVal JD As Double) As Double
        Return RangeAngle((LSThour(JD) - RAInHour) * 15.0, 360.0)
    End Function

    ''' <summary>
    ''' Example: GST 350 degrees at longitude 20 gives 370 / 15 = 24.667 h, which wraps to 0.667 h.
    ''' </summary>
    Private Function LSThour(ByVal JD As Double) As Double
        Return RangeAngle((GSTdeg(JD) + ObserverLongitudeD) / 15.0, 24.0)
    End Function

    ''' <summary>
    ''' The linear term adds about 361 degrees per day since JD2000, so RangeAngle loops about once
    ''' per elapsed day. A date ten years away needs roughly 3,660 subtractions.
    ''' </summary>
    Private Function GSTdeg(ByVal JD As Double) As Double

        Dim T = (JD - JD2000) / 36525.0
        Dim x = 280.46061837 + 360.98564736629 * (JD - JD2000)
        x = x + 0.000387933 * T * T - ((T * T * T) / 38710000.0)
        Return RangeAngle(x, 360.0)

    End Function

    ''' <summary>
    ''' RA1 and RA2 are in hours, DE1 and DE2 in degrees; nutation and aberration are evaluated at
    ''' JD2. If Nutation or Aberration fails, RA2 and DE2 keep only the precessed values, with RA2
    ''' still in degrees.
    ''' </summary>
    Public Function Precession(ByVal JD1 As Double, ByVal RA1 As Double, ByVal DE1 As Double, ByVal JD2 As Double, ByRef RA2 As Double, ByRef DE2 As Double) As Boolean

        Try

            'Get entrance coords in J2000
            Dim T = (JD2 - JD1) / 36525.0
            ' T is the interval in Julian centuries and T0 is the start epoch measured from J2000.
            ' od, ZED and THETA are the three precession rotation angles, in arcseconds.
            Dim T0 = (JD1 - JD2000) / 36525.0
            Dim od = (2306.2181 + 1.39656 * T0 - 0.000139 * T0 * T0) * T + (0.30188 - 0.000344 * T0) * T * T + 0.017998 * T * T * T
            Dim ZED = (2306.2181 + 1.39656 * T0 - 0.000139 * T0 * T0) * T + (1.09468 + 0.000066 * T0) * T * T + 0.018203 * T * T * T
            Dim THETA = (2004.3109 - 0.8533 * T0 - 0.000217 * T0 * T0) * T - (0.42665 + 0.000217 * T0) * T * T - 0.041833 * T * T * T

            ' Arcseconds to degrees, then to radians; the constant is π/180.
            od = (od / 3600.0) * 0.017453292519943278
            ZED = (ZED / 3600.0) * 0.017453292519943278
            THETA = (THETA / 3600.0) * 0.017453292519943278

            'Now precess the given RA/DEC to Julian 2000
            Dim A = od + RA1 * Math.PI / 12.0
            Dim x = Math.Cos(DE1 * Math.PI / 180.0) * Math.Sin(A)
            Dim y = Math.Cos(THETA) * Math.Cos(DE1 * Math.PI / 180.0) * Math.Cos(A) - Math.Sin(THETA) * Math.Sin(DE1 * Math.PI / 180.0)
            Dim z = Math.Sin(THETA) * Math.Cos(DE1 * Math.PI / 180.0) * Math.Cos(A) + Math.Cos(THETA) * Math.Sin(DE1 * Math.PI / 180.0)
            Dim rA = Math.Atan2(x, y)

            ' The second rotation angle is added in radians. RA2 then stays in degrees until the
            ' nutation and aberration terms are added below.
            RA2 = rA + ZED
            RA2 = RA2 * 180.0 / Math.PI
            DE2 = Math.Asin(z) * 180.0 / Math.PI

            'Correct for Nutation and Abberation
            If Nutation(JD2) = False Then
                Return False
            End If

            ' Aberration reads EpsilonRad, which only Nutation sets, so this call order is
            ' required.
            If Aberration(JD2, RA2, DE2) = False Then
                Return False
            End If

            ' The Tan(DE2) factors make the RA nutation term grow sharply near the poles.
            Dim deltaRA = ((Math.Cos(EpsilonRad) + Math.Sin(EpsilonRad) * Math.Sin(RA2 * Math.PI / 180.0) * Math.Tan(DE2 * Math.PI / 180.0)) * DeltaPsiDeg) - (Math.Cos(RA2 * Math.PI / 180.0) * Math.Tan(DE2 * Math.PI / 180.0) * DeltaEpsiDeg)
            Dim DeltaDec = (Math.Sin(EpsilonRad) * Math.Cos(RA2 * Math.PI / 180.0) * DeltaPsiDeg) + (Math.Sin(RA2 * Math.PI / 180.0) * DeltaEpsiDeg)

            RA2 = RA2 + deltaRA + AberationDeltaRadeg
            ' Degrees are converted to hours before wrapping into [0, 24); DE2 is not
            ' range-limited.
            RA2 = RA2 / 15.0
            RA2 = RangeAngle(RA2, 24.0)
            DE2 = DE2 + DeltaDec + AberationDeltaDecdeg

            Return True

        Catch ex As Exception
            Logger.Log(Logger.LogType.ErrorM, "Precession failed: " + ex.Message, Nothing)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Reads EpsilonRad from the preceding Nutation call. It must call SolarLongitudeDeg before
    ''' using Eccentricity, because that call is what sets it.
    ''' </summary>
    Private Function Aberration(ByVal JD As Double, ByVal RAdeg As Double, ByVal DEdeg As Double) As Boolean

        Try

            Dim T = (JD - JD2000) / 36525.0
            Dim SqT = T * T
            Dim Temp = 102.93735 + 1.71946 * T + 0.00046 * SqT
            Temp = Temp * Math.PI / 180.0
            Dim RArad As Double = RAdeg * Math.PI / 180.0
            Dim DErad As Double = DEdeg * Math.PI / 180.0
            Dim Lon As Double

            If Me.SolarLongitudeDeg(JD, Lon) = False Then
                Return False
            End If

            Dim LonRad As Double = Lon * Math.PI / 180.0
            ' 0.0056932 degrees is the constant of aberration, about 20.5 arcseconds. The second
            ' term, scaled by the eccentricity, uses the perihelion longitude Temp. Dividing by
            ' cos(declination) lets the RA offset grow without limit toward the poles.
            AberationDeltaRadeg = -0.0056932 * (Math.Cos(RArad) * Math.Cos(LonRad) * Math.Cos(EpsilonRad) + Math.Sin(RArad) * Math.Sin(LonRad)) / Math.Cos(DErad)
            AberationDeltaRadeg = AberationDeltaRadeg + Eccentricity * 0.0056932 * (Math.Cos(RArad) * Math.Cos(Temp) * Math.Cos(EpsilonRad) + Math.Sin(RArad) * Math.Sin(Temp)) / Math.Cos(DErad)
            AberationDeltaDecdeg = -0.0056932 * (Math.Cos(LonRad) * Math.Cos(EpsilonRad) * (Math.Tan(EpsilonRad) * Math.Cos(DErad) - Math.Sin(RArad) * Math.Sin(DErad)) + Math.Cos(RArad) * Math.Sin(DErad) * Math.Sin(LonRad))
            AberationDeltaDecdeg = AberationDeltaDecdeg + Eccentricity * 0.0056932 * (Math.Cos(Temp) * Math.Cos(EpsilonRad) * (Math.Tan(EpsilonRad) * Math.Cos(DErad) - Math.Sin(RArad) * Math.Sin(DErad)) + Math.Cos(RArad) * Math.Sin(DErad) * Math.Sin(Temp))
            Return True

        Catch ex As Exception
            Logger.Log(Logger.LogType.ErrorM, "Aberration failed: " + ex.Message, Nothing)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Returns the Sun's true longitude in [0, 360) as the mean longitude plus the equation of
    ''' centre. As side effects it sets Eccentricity and SunRadiusVector.
    ''' </summary>
    Private Function SolarLongitudeDeg(ByVal JD As Double, ByRef Longitude As Double) As Boolean

        Try

            Dim T = (JD - JD2000) / 36525.0
            Dim SqT = T * T
            Dim CubeT = SqT * T
            Dim meanlong = 280.46645 + 36000.76983 * T + 0.0003032 * SqT
            Dim meananomaly = 357.5291 + 35999.0503 * T - 0.0001559 * SqT - 0.00000048 * CubeT
            meananomaly = meananomaly * Math.PI / 180.0
            Eccentricity = 0.016708617 - 0.000042037 * T - 0.0000001236 * SqT
            Dim sundistcentre = (1.9146 - 0.004817 * T - 0.000014 * SqT) * Math.Sin(meananomaly)
            sundistcentre = sundistcentre + (0.019993 - 0.000101 * T) * Math.Sin(2 * meananomaly) + 0.00029 * Math.Sin(3 * meananomaly)
            Longitude = RangeAngle(meanlong + sundistcentre, 360.0)
            Dim A = meananomaly + (sundistcentre * Math.PI / 180.0)
            SunRadiusVector = 1.000001018 * (1 - Eccentricity * Eccentricity) / (1 + Eccentricity * Math.Cos(A))
            Return True

        Catch ex As Exception
            Logger.Log(Logger.LogType.ErrorM, "SolarLongitudeDeg failed: " + ex.Message, Nothing)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Sums three periodic terms in the Moon's elongation M, argument of latitude F and node Omega.
    ''' Also sets the mean obliquity.
    ''' </summary>
    Private Function Nutation(ByVal JD As Double) As Boolean

        Try

            Dim T = (JD - JD2000) / 36525.0
            Dim SqT = T * T
            Dim CubeT = SqT * T
            Dim M = (297.85036 + 445267.11148 * T - 0.0019142 * SqT + (CubeT / 1894774.0)) * Math.PI / 180.0
            Dim Msun = (357.52772 + 35999.05034 * T - 0.0001603 * SqT - (CubeT / 300000.0)) * Math.PI / 180.0
            Dim upMmoon = (134.96298 + 477198.867398 * T + 0.0086972 * SqT + (CubeT / 56250.0)) * Math.PI / 180.0
            Dim F = (93.27191 + 483202.017538 * T - 0.0036825 * SqT + (CubeT / 327270.0)) * Math.PI / 180.0
            Dim Omega = (125.04452 - 1934.136261 * T + 0.0020708 * SqT + (CubeT / 450000.0)) * Math.PI / 180.0
            '...Get longitude of Sun and Moon
            Dim solarlong = (280.4665 + 36000.7698 * T) * Math.PI / 180.0
            Dim longmoon = (218.3165 + 481267.8813 * T) * Math.PI / 180.0
            '...Calculate DeltaPsi
            DeltaPsiDeg = (-171996.0 - 174.2 * T) * Math.Sin(Omega)
            DeltaPsiDeg = DeltaPsiDeg + (-13187.0 - 1.6 * T) * Math.Sin(-2 * M + 2 * F + 2 * Omega)
            DeltaPsiDeg = DeltaPsiDeg + (-2274.0 - 0.2 * T) * Math.Sin(2 * F + 2 * Omega)
            ' Coefficients are in units of 0.0001 arcsecond, so dividing by 3600 × 10000 gives
            ' degrees. Example: the leading term at sin(Omega) = 1 is −171996 / 36,000,000 ≈
            ' −0.00478 degrees.
            DeltaPsiDeg = DeltaPsiDeg / 36000000.0
            '...Calculate DeltaEpsilon
            DeltaEpsiDeg = (92025.0 + 8.9 * T) * Math.Cos(Omega)
            DeltaEpsiDeg = DeltaEpsiDeg + (5736.0 - 3.1 * T) * Math.Cos(-2 * M + 2 * F + 2 * Omega)
            DeltaEpsiDeg = DeltaEpsiDeg + (977.0 - 0.5 * T) * Math.Cos(2 * F + 2 * Omega)
            DeltaEpsiDeg = DeltaEpsiDeg / 36000000.0
            ' Calculate current value of Obliquity of Ecliptic in radians
            EpsilonRad = 84381.448
            ' Arcseconds; the J2000 value is about 23.439 degrees.
            EpsilonRad = EpsilonRad - (46.815 * T) - (0.00059 * SqT) + (0.001813 * CubeT)
            EpsilonRad = EpsilonRad / 3600.0 * Math.PI / 180.0
            Return True

        Catch ex As Exception
            Logger.Log(Logger.LogType.ErrorM, "Nutation failed: " + ex.Message, Nothing)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Wraps the angle into [0, Modulo) by repeated steps, so the run time grows with how many
    ''' periods the angle is out of range. NaN fails both tests and is returned unchanged.
    ''' </summary>
    Private Function RangeAngle(ByVal Angle As Double, ByVal Modulo As Double) As Double

        While Angle < 0.0
            Angle = Angle + Modulo
        End While

        While Angle >= Modulo
            Angle = Angle - Modulo
        End While

        Return Angle

    End Function

End Class
