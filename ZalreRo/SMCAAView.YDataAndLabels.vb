' Turns the real and imaginary parts of measured reflection or transmission data into the values
' plotted for each draw mode, and draws the axis labels, gridlines and overlay key around a graph
' box. LoadYData fills YData for the chosen mode and keeps an unsmoothed copy in ZData; the two
' distance modes also convert the control's distance axis between meters and feet. When trace
' smoothing is on, a moving average, optionally triangle-weighted, runs over the copy. The drawing
' routines share ctlGraphics, the color fields and GetFontScale: DrawXLabels places vertical
' gridlines and start/stop text through WriteXLabel, and DrawYLabels can autoscale Y from the
' trace and visible overlays before drawing horizontal gridlines and tick labels.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports System.Math
Imports System.io
Imports System.Numerics
Imports Microsoft.VisualBasic.FileIO.FileSystem

Imports TraceEdit
Imports Checksum
Imports Raptor

Partial Public Class SMCAAView
	Inherits System.Windows.Forms.UserControl


    ''' <summary>
    ''' Converts reflection data (Real, Img as the parts of the reflection coefficient) into the
    ''' values plotted for iMode. ZData receives the unsmoothed copy and YData the possibly smoothed
    ''' one. The DistRL and DistSWR modes also rescale the distance axis in gBox and MyData.
    ''' </summary>
    Private Sub LoadYData(iMode As Integer, Real() As Double, Img() As Double, ByRef YData() As Double, ByRef ZData() As Double, ByRef gBox As GraphBox, Optional ApplicationVersion As Double = 3)
        'Load the YData
        ReDim YData(UBound(Real))
        Dim i As Integer
        Dim gamma As Double
        ' Each case writes YData(i) point by point from the same index of Real and Img, so both
        ' arrays must be at least as long as Real; points a case skips keep the zero left by the
        ' ReDim above.
        Select Case iMode
            Case DrawModes.Real
                ' Assigning the array makes YData refer to the same array as Real rather than a
                ' copy, so smoothing below writes its averages into the caller's Real array as
                ' well.
                YData = Real
            Case DrawModes.Time
                YData = Real
            Case DrawModes.Imaginary
                YData = Img
            Case DrawModes.Phase
                Dim rad2deg As Double
                rad2deg = 180 / PI
                For i = 0 To UBound(Img)
                    ' Points whose real part is exactly zero are skipped and plot as 0 degrees,
                    ' even when Img is nonzero.
                    If Abs(Real(i)) <> 0 Then
                        Dim angle As Double
                        angle = rad2deg * Atan2(Img(i), Real(i))
                        If angle > 180 Then
                            angle = angle - 360
                        ElseIf angle < -180 Then
                            angle = angle + 360
                        End If
                        YData(i) = angle
                    End If
                Next
            Case DrawModes.LinearMag
                For i = 0 To UBound(Real)
                    YData(i) = Sqrt(Real(i) * Real(i) + Img(i) * Img(i))
                Next i
            Case DrawModes.LogMag
                ' Plotted as a positive loss in dB, for example a magnitude of 0.1 gives 20.
                For i = 0 To UBound(Real)
                    gamma = Sqrt(Real(i) * Real(i) + Img(i) * Img(i))
                    YData(i) = -20 * Log10(gamma)
                    If YData(i) < -120 Then YData(i) = -120
                Next i

            Case DrawModes.milliRho
                ' A magnitude of 0.05 plots as 50.
                For i = 0 To UBound(Real)
                    gamma = Sqrt(Real(i) * Real(i) + Img(i) * Img(i))
                    YData(i) = gamma * 1000
                Next i
            Case DrawModes.RealImp
                For i = 0 To UBound(Real)
                    Dim impedance, denominator As Double
                    Dim numerator As Double
                    Dim refImpedance As Integer

                    ' With gamma = a + jb, Z = Z0(1 + gamma)/(1 - gamma). denominator here holds |1 -
                    ' gamma|^2, the shared denominator.
                    denominator = (1 - Real(i)) * (1 - Real(i)) + Img(i) * Img(i)
                    ' Numerator of the resistance, 1 - |gamma|^2. So impedance below is R, for example a
                    ' real gamma of 1/3 gives 2 * Z0. A gamma of exactly 1 divides by zero.
                    numerator = 1 - Real(i) * Real(i) - Img(i) * Img(i)
                    ' The reference impedance is read as an Integer, so a fractional value from
                    ' the adapter is rounded before use.
                    refImpedance = raptorAdapter.ReferenceImpedance
                    impedance = numerator * CSng(refImpedance) / denominator

                    YData(i) = impedance
                Next i
            Case DrawModes.ImaginaryImp
                For i = 0 To UBound(Real)
                    Dim impedance, denominator As Double
                    Dim refImpedance As Integer
                    Dim numerator As Double
                    denominator = (1 - Real(i)) * (1 - Real(i)) + Img(i) * Img(i)
                    ' Numerator of the reactance, 2b, so impedance below is X = Z0 * 2b / |1 - gamma|^2.
                    numerator = 2 * Img(i)
                    refImpedance = raptorAdapter.ReferenceImpedance
                    impedance = numerator * CSng(refImpedance) / denominator

                    YData(i) = impedance

                Next i
            Case DrawModes.ZMagnitude
                For i = 0 To UBound(Real)
                    Dim refImpedance As Integer
                    refImpedance = raptorAdapter.ReferenceImpedance
                    Dim zComplex As Complex
                    ' ConvertToImpedance returns the complex impedance; its magnitude is the
                    ' hypotenuse of the real and imaginary parts, for example 30 + j40 gives 50.
                    zComplex = ConvertToImpedance(New Complex(Real(i), Img(i)), refImpedance)
                    Dim impedance As Double
                    impedance = Sqrt(zComplex.Real * zComplex.Real + zComplex.Imaginary * zComplex.Imaginary)
                    YData(i) = impedance

                Next
            Case DrawModes.VSWR
                For i = 0 To UBound(Real)
                    Dim gammamag As Double
                    ' The Raptor branch divides by |1 - gamma| so a magnitude above 1 still gives
                    ' a finite positive ratio, while the other branch caps anything at or above 1
                    ' to Integer.MaxValue; a magnitude of 0.5 gives 3 in both.
                    If IsRaptor Then
                        gammamag = Sqrt(Real(i) * Real(i) + Img(i) * Img(i))
                        Dim denominator = Abs(1 - gammamag)
                        denominator = If(denominator < Double.MinValue, 1.0E-18F, denominator)
                        YData(i) = (1 + gammamag) / denominator
                    Else
                        gamma = Sqrt(Real(i) * Real(i) + Img(i) * Img(i))
                        If gamma < 1 Then
                            YData(i) = (1 + gamma) / (1 - gamma)
                        Else
                            YData(i) = Integer.MaxValue
                        End If
                    End If
                Next i
            Case DrawModes.CableLoss
                For i = 0 To UBound(Real)
                    ' Ten rather than twenty times the log gives half the return loss, the one-way
                    ' loss of a cable seen through a reflection: a magnitude of 0.5 gives about
                    ' 3.01 dB.
                    gamma = Sqrt(Real(i) * Real(i) + Img(i) * Img(i))
                    YData(i) = -10 * Log10(gamma)
                    If YData(i) < -120 Then YData(i) = -120
                Next i

            Case DrawModes.ReturnLoss
                For i = 0 To UBound(Real)
                    ' A zero magnitude makes the log negative infinity, so the result is positive
                    ' infinity and the cap turns it into 120.
                    gamma = Sqrt(Real(i) * Real(i) + Img(i) * Img(i))
                    YData(i) = -20 * Log10(gamma)
                    If YData(i) > 120 Then YData(i) = 120
                Next
            Case DrawModes.DistRL
                If (IsRaptor) Then
                    For i = 0 To UBound(Real)
                        gamma = Sqrt(Real(i) * Real(i) + Img(i) * Img(i))
                        YData(i) = -20 * Log10(gamma)
                    Next i
                Else
                    If ApplicationVersion < 5 Then
                        'There is a problem with sign of data
                        'We determined it is fixed after v5.x.x so limit this test to earlier versions
                        For i = 0 To UBound(Real)
                            gamma = Sqrt(Real(i) * Real(i) + Img(i) * Img(i))
                            YData(i) = -20 * Log10(gamma)
                            If YData(i) > 120 Then YData(i) = 120
                        Next i
                    Else
                        ' From version 5 the real part alone is taken as the magnitude, for
                        ' example 0.1 gives 20 dB.
                        For i = 0 To UBound(Real)
                            gamma = Real(i) 'This will be positive
                            YData(i) = -20 * Log10(gamma)
                            If YData(i) > 120 Then YData(i) = 120
                        Next i
                    End If

                End If

                ' The conversion runs only when the control's DistUnits differs from the units the
                ' data was last stored in, and MyData.DistUnits is updated afterwards, so repeated
                ' loads do not scale the axis again; 3.2808 is feet per meter.
                If DistUnits <> MyData.DistUnits Then
                    If DistUnits = DistanceUnits.Feet Then

                        ' Failures while setting the gBox limits are swallowed, so the data arrays
                        ' below are still converted.
                        Try
                            gBox.DefMaxX = 3.2808 * gBox.DefMaxX
                            gBox.DefMinX = 3.2808 * gBox.DefMinX
                            gBox.MaxX = 3.2808 * gBox.MaxX
                            gBox.MinX = 3.2808 * gBox.MinX
                        Catch ex As Exception

                        End Try


                        MyData.DistanceStart = 3.2808 * MyData.DistanceStart
                        MyData.DistanceStep = 3.2808 * MyData.DistanceStep
                        Dim k As Integer = 0
                        ' Distances are rebuilt from start plus step times index instead of
                        ' scaling each entry, for example start 0 and step 0.5 m become step
                        ' 1.6404 ft and Distance(10) = 16.404.
                        For k = 0 To MyData.Distance.Length - 1
                            MyData.Distance(k) = MyData.DistanceStart + MyData.DistanceStep * k
                        Next
                    Else

                        ' Any unit other than feet is treated as meters, so the values are divided
                        ' back.
                        Try
                            gBox.DefMaxX = gBox.DefMaxX / 3.2808
                            gBox.DefMinX = gBox.DefMinX / 3.2808
                            gBox.MaxX = gBox.MaxX / 3.2808
                            gBox.MinX = gBox.MinX / 3.2808
                        Catch ex As Exception

                        End Try



                        MyData.DistanceStart = MyData.DistanceStart / 3.2808
                        MyData.DistanceStep = MyData.DistanceStep / 3.2808
                        Dim k As Integer = 0
                        For k = 0 To MyData.Distance.Length - 1
                            MyData.Distance(k) = MyData.DistanceStart + MyData.DistanceStep * k
                        Next
                    End If
                    MyData.DistUnits = DistUnits
                End If

            Case DrawModes.TwoPortGain
                For i = 0 To UBound(Real)
                    ' Ten times the log of the squared magnitude equals twenty times the log of
                    ' the magnitude, so 0.5 gives about -6.02 dB.
                    YData(i) = 10 * Log10(Real(i) * Real(i) + Img(i) * Img(i))
                Next i
            Case DrawModes.LogMag2
                For i = 0 To UBound(Real)
                    ' Half of the two-port gain figure, so a magnitude of 0.5 gives about -3.01.
                    YData(i) = 10 * Log10(Real(i) * Real(i) + Img(i) * Img(i)) / 2
                Next i
            Case DrawModes.TwoPortRho
                For i = 0 To UBound(Real)
                    YData(i) = Sqrt(Real(i) * Real(i) + Img(i) * Img(i))

                Next i
            Case DrawModes.DistSWR
                If (IsRaptor) Then
                    For i = 0 To UBound(Img)
                        Dim gammamag As Double
                        gammamag = Sqrt(Real(i) * Real(i) + Img(i) * Img(i))
                        Dim denominator = Abs(1 - gammamag)
                        denominator = If(denominator < Double.MinValue, 1.0E-18F, denominator)
                        YData(i) = (1 + gammamag) / denominator
                    Next i
                Else
                    If ApplicationVersion < 5 Then
                        For i = 0 To UBound(Real)
                            gamma = Sqrt(Real(i) * Real(i) + Img(i) * Img(i))

                            ' A magnitude of exactly 1 leaves the point at zero rather than
                            ' dividing by zero.
                            If gamma <> 1 Then
                                YData(i) = (1 + gamma) / (1 - gamma)

                            End If

                        Next i
                    Else
                        For i = 0 To UBound(Real)
                            gamma = Real(i) 'This cannot be negative so assume that it is positive!

                            If gamma <> 1 Then
                                YData(i) = (1 + gamma) / (1 - gamma)

                            End If

                        Next i
                    End If
                End If

                ' Same meter and feet conversion as the distance return loss case, run once per
                ' unit change.
                If DistUnits <> MyData.DistUnits Then
                    If DistUnits = DistanceUnits.Feet Then

                        Try
                            gBox.DefMaxX = 3.2808 * gBox.DefMaxX
                            gBox.DefMinX = 3.2808 * gBox.DefMinX
                            gBox.MaxX = 3.2808 * gBox.MaxX
                            gBox.MinX = 3.2808 * gBox.MinX
                        Catch ex As Exception

                        End Try


                        MyData.DistanceStart = 3.2808 * MyData.DistanceStart
                        MyData.DistanceStep = 3.2808 * MyData.DistanceStep
                        Dim k As Integer = 0
                        For k = 0 To MyData.Distance.Length - 1
                            MyData.Distance(k) = MyData.DistanceStart + MyData.DistanceStep * k
                        Next
                    Else

                        Try
                            gBox.DefMaxX = gBox.DefMaxX / 3.2808
                            gBox.DefMinX = gBox.DefMinX / 3.2808
                            gBox.MaxX = gBox.MaxX / 3.2808
                            gBox.MinX = gBox.MinX / 3.2808
                        Catch ex As Exception

                        End Try


                        MyData.DistanceStart = MyData.DistanceStart / 3.2808
                        MyData.DistanceStep = MyData.DistanceStep / 3.2808
                        Dim k As Integer = 0
                        For k = 0 To MyData.Distance.Length - 1
                            MyData.Distance(k) = MyData.DistanceStart + MyData.DistanceStep * k
                        Next
                    End If
                    MyData.DistUnits = DistUnits
                End If
            Case DrawModes.TwoPortDual
                For i = 0 To UBound(Real)
                    gamma = Sqrt(Real(i) * Real(i) + Img(i) * Img(i))
                    ' Signed gain in dB, so small magnitudes go negative; zero would be negative
                    ' infinity and is held at -120.
                    YData(i) = 20 * Log10(gamma)
                    If YData(i) < -120 Then YData(i) = -120
                Next i
            Case DrawModes.TwoPortPhase
                Dim rad2deg As Double
                rad2deg = 180 / PI
                For i = 0 To UBound(Real)
                    ' Raw Atan2 angle in degrees, already within -180 to 180; points with a zero
                    ' real part stay 0.
                    If Real(i) <> 0 Then YData(i) = rad2deg * Atan2(Img(i), Real(i))
                Next i

            Case DrawModes.rho
                For i = 0 To UBound(Real)
                    YData(i) = Sqrt(Real(i) * Real(i) + Img(i) * Img(i))
                Next i

            Case DrawModes.TwoPortPhase, DrawModes.GroupDelay

                Dim nPoints As Short
                ' nPoints is a Short, so more than 32767 points overflows here.
                nPoints = YData.Length
                Dim aperture As Single
                ' The two 100 factors cancel, so aperture is ApertureValue times the point count,
                ' for example 0.02 times 200 points gives 4 points.
                aperture = ApertureValue * 100 * nPoints / 100.0


                Dim radConv As Double
                radConv = 180 / (4 * Atan(1))

                'The value assigned to freq here might be different
                Dim smallFreq As Single
                smallFreq = CSng(raptorAdapter.StartFrequency / 1E+06)
                Dim deltaf As Single
                ' Frequency span per point in MHz, times the aperture in points, times 360, back
                ' in Hz. Dividing a phase step in degrees by this gives seconds, and the 1e9 below
                ' turns it into nanoseconds.
                deltaf = ((CSng(raptorAdapter.StopFrequency / 1E+06) - smallFreq) / (nPoints) * aperture * 360) * 1000000

                Dim j As Short
                Dim barg() As Double
                ReDim barg(nPoints)

                Dim Dif() As Double
                ReDim Dif(nPoints)

                Dim GD() As Double
                ReDim GD(nPoints)

                For j = 0 To UBound(Img)

                    Dim Factor As Double
                    Factor = 1000000000.0

                    Dim RealPart As Double
                    Dim ImaginaryPart As Double

                    ' Scaling both parts by the same positive factor leaves the Atan2 angle
                    ' unchanged.
                    RealPart = Real(j) * Factor
                    ImaginaryPart = Img(j) * Factor

                    ' Atan2 takes (y, x), so Img is the y argument and Real the x argument. The
                    ' angle is in degrees.
                    barg(j) = radConv * Atan2(ImaginaryPart, RealPart)
                Next j

                ' Dif accumulates the unwrapped phase: each step adds the change from the previous
                ' point, so Dif(j) is the total phase travelled up to point j.
                Dif(0) = barg(0)

                For j = 1 To CShort(nPoints - aperture - 1)
                    ' Only a rise of more than 180 degrees is treated as a wrap and has 360 taken
                    ' off; falls are added as they are.
                    If barg(j) > barg(j - 1) And (barg(j) - barg(j - 1)) > 180 Then
                        Dif(j) = barg(j) - barg(j - 1) - 360 + Dif(j - 1)
                    Else
                        Dif(j) = barg(j) - barg(j - 1) + Dif(j - 1)
                    End If
                Next j

                For j = CShort(aperture) To CShort(nPoints - aperture - 1)
                    ' Group delay over the aperture is the negative phase change divided by the
                    ' frequency change: with 100 to 300 MHz over 200 points and an aperture of 2,
                    ' deltaf is 720e6, so a 36 degree drop gives 36 / 720e6 * 1e9 = 50 ns.
                    GD(j) = -(Dif(j) - Dif(CInt(j - aperture))) / deltaf * 1000000000.0
                Next j

                ' The first and last aperture points have no full window, so they copy the nearest
                ' computed value at each end.
                For j = 0 To CShort(aperture - 1)
                    GD(j) = GD(CInt(aperture))
                    GD(CInt(nPoints - aperture + j)) = GD(CInt(nPoints - aperture - 1))
                Next j

                For j = 0 To nPoints - 1
                    YData(j) = GD(j)
                Next j

            Case Else
                YData = Real
        End Select
        'Okay smooth data if necessary
        ZData = YData.Clone()
        If bTraceSmoothing Then
            'Average data
            Dim j, iUp, n, iw, jw As Integer

            j = 0
            ' jw stays 1 when weighting is off, giving a plain average; otherwise each loop sets a
            ' triangular weight peaking at the window center.
            jw = 1
            ' n is the half-width of the window, SmoothingPercent being a percentage of the whole
            ' trace: 101 points (UBound 100) at 10 percent gives n = 5, an 11 point window.
            n = CInt(UBound(YData) * SmoothingPercent / 200)
            iUp = UBound(YData)

            ' Near the left end the window shrinks to 0 through 2i so it stays centered on i
            ' without reading before index 0; point 0 keeps its own value.
            For i = 0 To n 'Assumptin leftmost 100% is constant
                j = 0
                YData(i) = 0
                For iw = 0 To 2 * i
                    If bWeightAverage Then
                        jw = i - (Abs(i - iw)) + 1
                    End If
                    j = j + jw
                    YData(i) = YData(i) + jw * ZData(iw)
                Next iw
                YData(i) = YData(i) / j

            Next i
            ' Interior points average the full window i - n to i + n; with weighting and n = 5 the
            ' weights run 1 to 6 and back to 1, summing to 36, and j holds that sum for the
            ' division.
            For i = n To iUp - n 'Assuming inner 100% is 10% wide
                j = 0
                YData(i) = 0

                For iw = i - n To i + n
                    If bWeightAverage Then
                        jw = n - (Abs(i - iw)) + 1
                    End If
                    j = j + jw
                    YData(i) = YData(i) + jw * ZData(iw)
                Next
                YData(i) = YData(i) / j

            Next

            ' Near the right end the window runs from 2i - iUp to iUp, so its half-width iUp - i
            ' shrinks to zero at the last point.
            For i = UBound(YData) - n To iUp 'Assuming rightmost 100% is constant
                j = 0
                YData(i) = 0

                For iw = (2 * i) - iUp To iUp
                    If bWeightAverage Then jw = (iUp - i) - (Abs(i - iw)) + 1
                    j = j + jw
                    YData(i) = YData(i) + jw * ZData(iw)
                Next iw
                YData(i) = YData(i) / j
            Next
        End If
    End Sub

    ''' <summary>
    ''' True for the two-port gain, phase, rho and group delay modes.
    ''' </summary>
    Private Function Is2Port(ByVal GraphType As DrawModes) As Boolean
        Dim result As Boolean
        result = (GraphType = DrawModes.TwoPortGain) Or (GraphType = DrawModes.TwoPortPhase)
        result = result Or (GraphType = DrawModes.TwoPortRho) Or (GraphType = DrawModes.TwoPortGroupDelay)
        Return (result)
    End Function

    ''' <summary>
    ''' Draws a single row of overlay names one text line above the box, each in its overlay's
    ''' color, for overlays that are both shown and loaded.
    ''' </summary>
    Private Sub DrawOverlayKey(ByVal aBox As MyBox)
        Dim fScale As Single

        fScale = GetFontScale()

        Dim MyFont As New Font("Arial", fScale)
        Dim myBrush As New SolidBrush(cTextColor)
        Dim YPos, Xpos As Integer
        Dim LineHeight As Integer
        ' The height of "Hy" covers both ascender and descender, giving the line height used to
        ' sit the row above the box.
        LineHeight = CInt(ctlGraphics.MeasureString("Hy", MyFont).Height)
        Xpos = aBox.Left
        YPos = CInt(aBox.Top - LineHeight)
        Dim i As Short
        For i = 0 To OverlayUBound
            If Overlays(i).bShowOverlay And Overlays(i).HaveData Then
                myBrush.Color = Overlays(i).cColor
                Dim outLabel As String
                If Overlays(i).LogMag Then
                    ' Log-magnitude overlays get a fixed label instead of a name taken from their
                    ' file.
                    outLabel = "Log Mag Dual Overlay"
                Else
                    outLabel = StripBasefile(Overlays(i).Name, False)
                End If
                ctlGraphics.DrawString(outLabel, MyFont, myBrush, CSng(Xpos), CSng(YPos))
                ' Each label advances the x position by its own width plus four spaces, so the row
                ' grows left to right and is not wrapped.
                Xpos = CInt(Xpos + ctlGraphics.MeasureString(outLabel & "    ", MyFont).Width)
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Draws the vertical gridlines and the start/stop and axis title text below the box; it needs
    ''' ctlGraphics and the box limits already set.
    ''' </summary>
    Private Sub DrawXLabels(ByRef gBox As GraphBox)
        '---------------------------------------------------------------------------------------
        ' Procedure : DrawXLabels
        ' DateTime  : 2/6/2006 17:33
        ' Purpose   : Draws subdivisions on X axis, and grid lines (if needed)
        '---------------------------------------------------------------------------------------
        '
        Dim DashPen As New System.Drawing.Pen(cGridColor, 1)
        Dim fScale As Single

        fScale = GetFontScale()

        Dim MyFont As New Font("Arial", fScale)
        Dim myBrush As New SolidBrush(cTextColor)
        Dim xPixel, yPixel As Single
        Dim x1, y1 As Single
        Dim x2, y2 As Single
        Dim i As Single
        Dim Label As String
        Dim xMaj As Single
        Dim xSmall As Short
        Dim xHeight As Integer
        Dim aBox As MyBox = gBox.Location

        ' Because this flag is cleared here, the major step is always a tenth of the X span and
        ' the per-gridline labels are not drawn; the start/stop text below is written instead.
        bDrawXLabels = False
        DashPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot

        'Draw X-axis units
        If bDrawXLabels Then
            'NOTE: integer calculations give better results for small ranges, while single position (smoother)
            'calculations give better results for large ranges.
            xSmall = CShort(ctlGraphics.MeasureString(Format(gBox.MaxX, "#0.00"), MyFont).Width)
            xSmall = CShort((aBox.Width / xSmall - 1) * 10)
            If xSmall < 1 Then xSmall = 1
            xMaj = 10 * (CLng(gBox.MaxX - gBox.MinX + xSmall) \ xSmall)
        Else
            xMaj = (gBox.MaxX - gBox.MinX) / 10
        End If
        ' A zero X span gives no step, and the routine returns before drawing anything.
        If xMaj = 0 Then
            Exit Sub
        End If
        y1 = aBox.Top + ScaleY(gBox.MinY, gBox)
        y2 = aBox.Top + ScaleY(gBox.MaxY, gBox)
        yPixel = aBox.Top + aBox.Height + 2
        'Draws the X major gridlines
        For i = gBox.MinX + xMaj To gBox.MaxX - xMaj / 2 Step xMaj
            x1 = aBox.Left + ScaleX(i, gBox)

            If bXGridLines Then
                ctlGraphics.DrawLine(DashPen, x1, y1, x1, y2)
            End If
            If bDrawXLabels Then
                Label = Format(i, "#0.0")
                xPixel = aBox.Left + x1 - (ctlGraphics.MeasureString(Label, MyFont).Width / 2)
                ctlGraphics.DrawString(Label, MyFont, myBrush, xPixel, CSng(yPixel))
            End If
        Next i

        If Not bDrawXLabels Then
            Dim MinFreq, MaxFreq As Single
            ' In zero span mode both labels show the start frequency instead of the axis limits.
            If MyData.ZeroSpan Then
                MinFreq = MyData.StartFreq
                MaxFreq = MyData.StartFreq
            Else
                MinFreq = gBox.MinX
                MaxFreq = gBox.MaxX
            End If
            If gBox.GraphType = DrawModes.DistRL Or gBox.GraphType = DrawModes.DistSWR Then
                Label = "Start Distance: " & ScaleFreq(Minfreq, gBox.GraphType, 3)
            Else
                Label = "Start Freq: " & ScaleFreq(Minfreq, gBox.GraphType, 6)
            End If
            xPixel = ctlGraphics.MeasureString(Label, MyFont).Width
            ' A start label wider than two thirds of the box is replaced by the bare scaled MinX,
            ' dropping the prefix; the stop label uses a width limit of the box divided by 2.15.
            If xPixel > (aBox.Width / 1.5) Then
                Label = ScaleFreq(CSng(gBox.MinX), gBox.GraphType, 3)
            End If


            ' Start text goes left-aligned and stop text right-aligned on the first line under the
            ' box.
            WriteXLabel(aBox, Label, -1, 0)

            If gBox.GraphType = DrawModes.DistRL Or gBox.GraphType = DrawModes.DistSWR Then
                Label = "Stop Distance: " & ScaleFreq(Maxfreq, gBox.GraphType, 3)
            Else
                Label = "Stop Freq: " & ScaleFreq(Maxfreq, gBox.GraphType, 6)
            End If

            xPixel = ctlGraphics.MeasureString(Label, MyFont).Width
            If xPixel > (aBox.Width / 2.15) Then
                Label = ScaleFreq(gBox.MaxX, gBox.GraphType, 3)
            End If

            WriteXLabel(aBox, Label, 1, 0)
        End If

        'Draw the x Axis label
        Label = ""
        yPixel = CInt(ctlGraphics.MeasureString(Label, MyFont).Height)
        xHeight = CInt((aBox.Left + aBox.Width) - ctlGraphics.MeasureString(Label, MyFont).Width)

        yPixel = CInt(aBox.Top - yPixel)
        ctlGraphics.DrawString(Label, MyFont, myBrush, CSng(xHeight), CSng(yPixel))

        ' The axis title xLbl is centered one text line lower, below the start/stop text.
        WriteXLabel(aBox, xLbl, 0, 1)

        DashPen.Dispose()
        MyFont.Dispose()
        myBrush.Dispose()

    End Sub


    ''' <summary>
    ''' Draws one line of text under the box: Position -1 left-aligns, 1 right-aligns and any other
    ''' value centers; VLine counts font heights below the bottom edge, plus a 2 pixel gap.
    ''' </summary>
    Private Sub WriteXLabel(ByVal aBox As MyBox, ByVal Lbl As String, Optional ByVal Position As Integer = 0, Optional ByVal VLine As Integer = 1)
        Dim fScale As Single
        fScale = GetFontScale()
        Dim MyFont As New Font("Arial", fScale)
        Dim myBrush As New SolidBrush(cTextColor)
        Dim xloc, yloc As Single

        If Position = -1 Then
            xloc = CSng(aBox.Left)
        ElseIf Position = 1 Then
            xloc = CSng(aBox.Left + aBox.Width) - ctlGraphics.MeasureString(Lbl, MyFont).Width
        Else
            xloc = aBox.Left + (aBox.Width - ctlGraphics.MeasureString(Lbl, MyFont).Width) / 2
        End If
        yloc = CSng((aBox.Top + aBox.Height) + (VLine * MyFont.Height) + 2)
        ctlGraphics.DrawString(Lbl, MyFont, myBrush, CSng(xloc), yloc)
        MyFont.Dispose()
        myBrush.Dispose()
    End Sub

    ''' <summary>
    ''' Draws horizontal gridlines, tick labels to the left of the box and the Y units label; with
    ''' autoscale on it first resets the Y limits and the X limits of gBox.
    ''' </summary>
    Private Sub DrawYLabels(ByRef gBox As GraphBox)
        '---------------------------------------------------------------------------------------
        ' Procedure : DrawYLabels
        ' DateTime  : 2/6/2006 17:32
        ' Purpose   : Draws the Y axis subdivisions and gridlines
        '---------------------------------------------------------------------------------------
        '
        Dim DashPen As Pen = New Pen(cGridColor, 1)
        Dim fScale As Single

        fScale = GetFontScale()

        Dim MyFont As New Font("Arial", fScale)
        Dim mySmallfont As New Font("Arial", 7)
        Dim myBrush As New SolidBrush(cTextColor)
        Dim xPixel, yPixel As Single
        Dim x1, y1 As Single
        Dim x2, y2 As Single
        Dim i As Single
        Dim Label As String
        Dim overlayIndex As Integer
        Dim pointIndex As Short
        Dim FmtString As String
        Dim aBox As MyBox = gBox.Location
        DashPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot


        'reset MinY and MaxY from the data extremes if desired

        If bAutoScale Then
            ' The search is seeded from the first trace point; overlay arrays are read from index
            ' 1.
            Dim datamax, datamin, s As Single
            datamax = CSng(gBox.YData(0))
            datamin = datamax
            For pointIndex = 1 To UBound(gBox.YData)
                s = CSng(gBox.YData(pointIndex))
                ' Values outside plus or minus ten million, such as the Integer.MaxValue VSWR cap
                ' or infinities, are left out of the extremes.
                If s > -10000000 And s < 10000000 Then
                    If datamax < s Then datamax = s
                    If datamin > s Then datamin = s
                End If
            Next pointIndex
            ' Overlays count toward the extremes only when trace math is off.
            If Not bTraceMath Then
                For overlayIndex = 0 To OverlayUBound
                    If Overlays(overlayIndex).bShowOverlay And Overlays(overlayIndex).HaveData Then
                        With Overlays(overlayIndex)
                            For pointIndex = 1 To UBound(.YData)
                                s = CSng(.YData(pointIndex))

                                If s > -10000000 And s < 10000000 Then
                                    If datamax < s Then datamax = s
                                    If datamin > s Then datamin = s
                                End If
                            Next pointIndex
                        End With
                    End If
                Next overlayIndex
            End If
            ' A span under 12 gets a 10 percent margin each side: 2 to 8 becomes 1.4 to 8.6. Wider
            ' spans snap outward to multiples of 5 with extra room, so 47 gives a maximum of 55
            ' and -3 a minimum of -15. Equal extremes leave the limits as they were.
            If datamax > datamin And Abs(datamax - datamin) < 12.0F Then
                gBox.MaxY = CSng(datamax + 0.1 * (datamax - datamin))
                gBox.MinY = CSng(datamin - 0.1 * (datamax - datamin))
            ElseIf datamax > datamin Then
                gBox.MaxY = 5 * Int(datamax / 5 + 2)
                gBox.MinY = 5 * Int(datamin / 5 - 2)
            End If
            ' A default range set with max below min marks an inverted axis, so the new limits are
            ' swapped to keep it inverted.
            If gBox.DefMaxY < gBox.DefMinY Then 'Reverse direction
                s = gBox.MinY
                gBox.MinY = gBox.MaxY
                gBox.MaxY = s
            End If
            ' Autoscale also resets X to the first and last entries of MyData.Freq.
            gBox.MinX = CSng(MyData.Freq(0))
            gBox.MaxX = CSng(MyData.Freq(UBound(MyData.Freq)))
        End If

        Dim yMaj As Single
        yMaj = gBox.StepY

        'Don't allow a total screwup
        If Abs(yMaj) < Abs(gBox.MinY - gBox.MaxY) / 10 Then
            ' The step from gBox is clamped to between a tenth and a quarter of the Y span,
            ' keeping its sign: for a span of 60, a step of 2 becomes 6 and a step of 20 becomes
            ' 15. A step of zero stays zero and ends the routine.
            yMaj = Math.Sign(yMaj) * Abs(gBox.MinY - gBox.MaxY) / 10
        End If
        If Abs(yMaj) > Abs(gBox.MinY - gBox.MaxY) / 4 Then
            yMaj = Math.Sign(yMaj) * Abs(gBox.MinY - gBox.MaxY) / 4
        End If
        If yMaj = 0 Then
            Exit Sub
        End If
        ' Smaller steps get more decimals so neighbouring labels stay distinct.
        If Abs(yMaj) < 0.1 Then
            FmtString = "0.000"
        ElseIf Abs(yMaj) < 0.5 Then
            FmtString = "0.00"
        Else
            FmtString = "#0.0"
        End If
        x1 = aBox.Left + ScaleX(gBox.MinX, gBox)
        x2 = aBox.Left + ScaleX(gBox.MaxX, gBox)
        yMaj = Abs(yMaj)
        ' Ticks start one step outside MinY and step toward MaxY, negative on an inverted axis, so
        ' the loop covers the whole range in either direction.
        For i = gBox.MinY - yMaj To gBox.MaxY Step Math.Sign(gBox.MaxY - gBox.MinY) * yMaj
            y1 = aBox.Top + ScaleY(CSng(i), gBox)
            yPixel = y1 - (MyFont.Height / 2)

            ' Ticks whose text would reach within a font height of the bottom edge are skipped,
            ' keeping them clear of the X labels.
            If yPixel < (aBox.Top + aBox.Height) - MyFont.Height Then
                If bYGridLines Then
                    ctlGraphics.DrawLine(DashPen, x1, y1, x2, y1)
                End If
                Label = Format(i, FmtString)
                xPixel = CShort((aBox.Left - 3) - ctlGraphics.MeasureString(Label, MyFont).Width)
                ctlGraphics.DrawString(Label, MyFont, myBrush, xPixel, yPixel)
            End If
        Next i
        ' The units label is drawn right-aligned at the MinY position, level with the bottom tick.
        yLbl = YUnits(gBox.GraphType)

        y1 = aBox.Top + ScaleY(CSng(gBox.MinY), gBox)
        yPixel = y1 - (MyFont.Height / 2)
        x1 = CSng(aBox.Left - 3) - ctlGraphics.MeasureString(yLbl, MyFont).Width
        ctlGraphics.DrawString(yLbl, MyFont, myBrush, x1, yPixel)
        DashPen.Dispose()
        MyFont.Dispose()
        myBrush.Dispose()
    End Sub
End Class
