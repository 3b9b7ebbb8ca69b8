' Draws a dimensioned cross-section of a butt-joint weld preparation between two plates onto a
' caller's Graphics. The drawing function copies its string parameter array into fields and
' installs a scale-then-rotate transform around the reference point (x0, y0). It then draws plate
' 1 left of the gap and plate 2 right of it, the latter shifted down by dymass. Unless the
' catalogue flag in element 29 is set, it adds dimensions for thickness, root face, gap, bevel
' angles, radii, curve width and height, and vertical offset. Finally it resets the transform,
' disposes its pens, fonts and paths, and returns label heights; deg2rad feeds every trigonometric
' call.
Imports System.Math

''' <summary>
''' All geometry lives in fields that each call to Stumpfnaht reassigns before use, so one instance
''' describes one joint at a time.
''' </summary>
Public Class Stumpfnaht

    ''' <summary>
    ''' alf is the rotation in degrees about (x0, y0), and mf multiplies every model length into
    ''' drawing units. x0 and y0 are the drawing-unit point in the middle of the gap on plate 1's
    ''' centreline, and every coordinate is an offset from it.
    ''' </summary>
    Dim alf As Single, mf As Decimal, x0 As Integer, y0 As Integer

    ''' <summary>
    ''' Thicknesses, gap and plate 2's vertical offset (dymass); curve-peak heights above and below
    ''' (nuh, ndh); extra curve widths per side (nbo, nbu); upper and lower bevel angles per plate
    ''' (a, b) and the four root radii. All are in model units until multiplied by mf.
    ''' </summary>
    Dim Spaltmass, Dickemass1, Dickemass2, dymass, nuh, ndh, nbo, nbu, a1, b1, a2, b2, rad1o, rad1u, rad2o, rad2u As Decimal
    ''' <summary>
    ''' st1/st2 are root-face heights and nm1/nm2 the depth of the root-face centre below the
    ''' plate's top surface, so each root face spans nm ± st/2.
    ''' </summary>
    Dim st1, nm1, st2, nm2 As Decimal
    Dim textfarbe As New SolidBrush(Color.Black)
    ''' <summary>
    ''' Preparation type per plate, compared against "Y", "U", "X" and "DU"; an empty string skips
    ''' that plate's outline and its part number.
    ''' </summary>
    Dim Nahtart1, Nahtart2 As String
    ''' <summary>
    ''' The string formats are set on every call: centred for part numbers, near/centred for labels
    ''' beside vertical lines, and near/far so top-format text sits above its anchor.
    ''' </summary>
    Private centerformat As New StringFormat()
    Private topformat As New StringFormat()
    Private leftformat As New StringFormat()


    ''' <summary>
    ''' Returns an Object holding a Decimal array of label heights, since no return type is
    ''' declared. Nahtparameter needs at least 38 elements because index 37 is read unconditionally.
    ''' On return, g keeps AntiAlias smoothing and a transform that is identity up to rounding.
    ''' </summary>
    Public Function Stumpfnaht(ByVal Nahtparameter() As String, ByVal g As Graphics)
        ' Each element converts implicitly from String, so text that is not a number raises
        ' InvalidCastException here, before anything is drawn.
        Dickemass1 = Nahtparameter(0)
        Dickemass2 = Nahtparameter(1)
        Spaltmass = Nahtparameter(2)
        st1 = Nahtparameter(3)
        ' The second root-face height is read from index 21, outside the 3–20 run that holds the
        ' other dimensions.
        st2 = Nahtparameter(21)
        nuh = Nahtparameter(4)
        ndh = Nahtparameter(5)
        nm1 = Nahtparameter(6)
        nm2 = Nahtparameter(7)
        a1 = Nahtparameter(8)
        b1 = Nahtparameter(9)
        a2 = Nahtparameter(10)
        b2 = Nahtparameter(11)
        rad1o = Nahtparameter(12)
        rad1u = Nahtparameter(13)
        rad2o = Nahtparameter(14)
        rad2u = Nahtparameter(15)
        nbo = Nahtparameter(16)
        nbu = Nahtparameter(17)
        dymass = Nahtparameter(18)
        alf = Nahtparameter(19)
        mf = Nahtparameter(20)
        ' x0 and y0 are Integers, so fractional text is rounded on conversion.
        x0 = Nahtparameter(25)
        y0 = Nahtparameter(26)
        Nahtart1 = Nahtparameter(27)
        Nahtart2 = Nahtparameter(28)
        ' Label font and part-number font; the world transform scales their text together with the
        ' geometry.
        Dim unmbfont As New Font("Arial", 10)
        Dim nummerfont As New Font("Arial", 18)

        ' Element 24 equal to 1 swaps in fonts about four times larger, and the replaced fonts are
        ' disposed before their variables are reassigned.
        If Nahtparameter(24) = 1 Then
            unmbfont.Dispose()
            nummerfont.Dispose()
            unmbfont = New Font("Arial", 42)
            nummerfont = New Font("Arial", 74)
        End If

        centerformat.Alignment = StringAlignment.Center
        centerformat.LineAlignment = StringAlignment.Center

        leftformat.Alignment = StringAlignment.Near
        leftformat.LineAlignment = StringAlignment.Center

        topformat.LineAlignment = StringAlignment.Far
        topformat.Alignment = StringAlignment.Near

        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        ' p draws outlines. pduenn (arrows at both ends) and pduenn2 (arrow at the start only)
        ' draw arrowed lines, and pdoll draws extension and dimension lines. pZugabe draws the red
        ' curves and pMitte the centrelines.
        Dim p As New Pen(Color.Black, 2)
        Dim pduenn As New Pen(Color.Black, 1)
        Dim pduenn2 As New Pen(Color.Black, 1)
        Dim pdoll As New Pen(Color.Black, 1)
        Dim pZugabe As New Pen(Color.Red, 0.5)
        Dim pMitte As New Pen(Color.Black, 1)
        ' Dash, gap, dot and gap lengths are in multiples of the pen width, giving a chain line.
        pMitte.DashPattern = {10, 2, 3, 2}
        ' A closed triangle with its tip at the origin, 8 units long and 6 wide, so the arrow
        ' point lands exactly on the line's endpoint.
        Dim points() As Point = New Point() {New Point(0, 0), New Point(-3, -8), New Point(3, -8), New Point(0, 0)}
        Dim P_Arrow As New Drawing2D.GraphicsPath
        P_Arrow.AddLines(points)

        ' Passing Nothing as the fill path makes the triangle a stroked cap. BaseInset 0 leaves
        ' the line unshortened under the cap, and WidthScale 1 keeps the cap at the path's own
        ' size for these 1-unit pens.
        Dim C_Arrow As New Drawing2D.CustomLineCap(Nothing, P_Arrow)
        C_Arrow.BaseInset = 0
        C_Arrow.WidthScale = 1

        C_Arrow.StrokeJoin = Drawing2D.LineJoin.Miter
        ' Because pduenn2 caps only its start, dimension arrows are drawn as short lines that
        ' begin at the marked point and run outward, putting the arrowhead on that point.
        pduenn.CustomEndCap = C_Arrow
        pduenn.CustomStartCap = C_Arrow
        pduenn2.CustomStartCap = C_Arrow
        ' The rotation centre is (x0, y0) after scaling, because scaling is applied first.
        ' Example: scale 2 and x0 100 give a centre at x 200, so the joint turns about its own
        ' reference point.
        Dim rotationpoint As New PointF(x0 * Nahtparameter(30), y0 * Nahtparameter(30))
        Dim matrix As New Drawing2D.Matrix
        ' Scale first, then the appended rotation: each drawn point is scaled by element 30 and
        ' then turned by alf degrees about the scaled reference point.
        matrix.Scale(Nahtparameter(30), Nahtparameter(30))
        matrix.RotateAt(alf, rotationpoint, Drawing2D.MatrixOrder.Append)
        g.Transform = matrix

        ' Y and U push the root face to the bottom of the plate with nm1 = thickness − st1/2.
        ' Example: thickness 10 and st1 2 give nm1 9, a face from depth 8 to 10. Other types keep
        ' element 6.
        If Nahtart1 = "Y" Or Nahtart1 = "U" Then
            nm1 = Dickemass1 - (st1 / 2)
        Else
            nm1 = Nahtparameter(6)
        End If
        If Nahtart2 = "Y" Or Nahtart2 = "U" Then
            nm2 = Dickemass2 - (st2 / 2)
        Else
            nm2 = Nahtparameter(7)
        End If
        Dim dm As Decimal
        ' Plate 1 lies left of the gap, its outline running from x0 − 150 toward the joint; y
        ' values are offsets from the plate centreline y0.
        If Nahtart1 <> "" Then  ' Material 1

            ' Mittellinie
            g.DrawLine(pMitte, x0 - 150, y0, x0 + Spaltmass + 150, y0)

            ' von der Oberkante zum Fuß
            Dim verp1, verp2, verp2alt As Point

            ' The top edge starts 150 units left of x0 and ends where the upper bevel meets the
            ' top surface.
            verp1 = New Point(x0 - 150, y0 - Dickemass1 / 2 * mf)
            ' ox is the horizontal distance from the gap edge to the radius tangent point. oy is
            ' the horizontal run of a bevel at angle a1 from vertical over the height from the top
            ' surface to that tangent point. Example: mf 5, rad1o 0, nm1 9, st1 2, a1 30: height
            ' 45 − 5 = 40, oy = tan30° × 40 ≈ 23.1, ox 0.
            Dim ox As Decimal = (rad1o * mf) * Cos(deg2rad(a1))
            Dim oy As Decimal = Tan(deg2rad(a1)) * ((nm1 * mf - (st1 * mf) / 2 - rad1o * mf) + (rad1o * mf) * Sin(deg2rad(a1)))
            ' With Spaltmass 2 and the numbers above, verp2.X = x0 − 5 − 0 − 23.1, which the Point
            ' conversion rounds to x0 − 28.
            verp2 = New Point(x0 - (Spaltmass * mf) / 2 - ox - oy, y0 - Dickemass1 / 2 * mf)
            g.DrawLine(p, verp1, verp2)

            ' von der Unterkante zum Fuß
            verp1 = New Point(x0 - 150, y0 + (mf * Dickemass1) / 2)

            ' The same construction for the lower bevel at angle b1, over the height from the
            ' bottom surface up to the lower tangent point. For Y and U that height is −rad1u +
            ' rad1u·sin b1, so with no lower radius the bottom edge runs straight to the root face
            ' corner.
            ox = (rad1u * mf) * Cos(deg2rad(b1))
            oy = Tan(deg2rad(b1)) * (Dickemass1 * mf - nm1 * mf - st1 * mf / 2 - rad1u * mf + rad1u * mf * Sin(deg2rad(b1)))
            verp2alt = New Point(x0 - (Spaltmass * mf) / 2 - ox - oy, y0 + Dickemass1 / 2 * mf)

            g.DrawLine(p, verp1, verp2alt)

            ' Die beiden restlichen Linien der Naht

            g.DrawLine(p, x0 - (Spaltmass * mf) / 2, y0 - (Dickemass1 * mf) / 2 - st1 * mf / 2 + nm1 * mf, x0 - (Spaltmass * mf) / 2, y0 + (Dickemass1 * mf) / 2 + st1 * mf / 2 - Dickemass1 * mf + nm1 * mf)

            ' Radien
            Dim SCPoint As New Point(CInt(x0 - (Spaltmass * mf) / 2 - (rad1o * mf) * Cos(deg2rad(a1))), CInt((y0 - Dickemass1 / 2 * mf + nm1 * mf - st1 * mf / 2 - rad1o * mf) + (rad1o * mf) * Sin(deg2rad(a1))))
            ' The vertical line just before this is the root face at x0 − gap/2. SCPoint is where
            ' the straight upper bevel meets the radius: the point at 180° − a1 on a circle of
            ' radius rad1o, centred on the gap edge rad1o above the root face. With rad1o 0 it
            ' falls on the root face's top corner.
            g.DrawLine(p, verp2, SCPoint)
            ' SCPoint2 is the matching point for the lower radius, at 180° + b1 on the circle
            ' centred rad1u below the root face.
            Dim SCPoint2 As New Point(CInt(x0 - (Spaltmass * mf) / 2 - (rad1u * mf) * Cos(deg2rad(b1))), CInt(y0 + Dickemass1 / 2 * mf - Dickemass1 * mf + nm1 * mf + st1 * mf / 2 + rad1u * mf - (rad1u * mf) * Sin(deg2rad(b1))))
            g.DrawLine(p, SCPoint2, verp2alt)

            ' GDI+ arc angles run clockwise from the positive x axis in y-down space. The arc
            ' starts at 90°, the root face's top corner, and sweeps 90° − a1 to end at SCPoint, so
            ' bevel and radius meet tangentially. Example: a1 30 sweeps 60° and ends at 150°.
            If rad1o > 0 Then g.DrawArc(p, x0 - (Spaltmass * mf) / 2 - (rad1o * mf), y0 - (Dickemass1 * mf) / 2 + nm1 * mf - st1 * mf / 2 - (2 * rad1o * mf), 2 * rad1o * mf, 2 * rad1o * mf, 90, 90 - a1)
            ' The lower arc runs from SCPoint2 at 180° + b1 to 270°, the root face's bottom
            ' corner. A radius of 0 skips the arc because the outline already reaches the corner.
            If rad1u > 0 Then g.DrawArc(p, x0 - (Spaltmass * mf) / 2 - (rad1u * mf), y0 + Dickemass1 / 2 * mf - Dickemass1 * mf + nm1 * mf + st1 * mf / 2, 2 * rad1u * mf, 2 * rad1u * mf, 180 + b1, 90 - b1)

            ' Element 29 must convert to Boolean ("True", "False" or a number). When it is true,
            ' every dimension block is skipped, but outlines, centrelines, part numbers and the
            ' element-37 box still appear.
            If Nahtparameter(29) = False Then ' Sonderfall für Katalogbild
                ' Blechstärke
                g.DrawLine(pduenn, x0 - 130, y0 - (Dickemass1 * mf) / 2, x0 - 130, y0 + (Dickemass1 * mf) / 2)
                ' The thickness value is written right of its dimension line, vertically centred
                ' on y0.
                g.DrawString(Dickemass1, unmbfont, textfarbe, x0 - 130, y0, leftformat)

                ' Steghöhe
                If Nahtart1 = "X" Or Nahtart1 = "DU" Then
                    ' Only X and DU get a root-depth dimension, from the top surface down to depth
                    ' nm1, because Y and U derive nm1 from the thickness.
                    g.DrawLine(pduenn, x0 - 110, y0 - (Dickemass1 * mf) / 2, x0 - 110, y0 - (Dickemass1 * mf) / 2 + nm1 * mf)
                    g.DrawString(nm1, unmbfont, textfarbe, x0 - 110, y0 - (Dickemass1 * mf) / 2 + nm1 * mf / 2, leftformat)
                End If
            End If

            ' Bauteilnummer
            g.DrawString(1, nummerfont, textfarbe, x0 - 150, y0, centerformat)
        End If

        ' Plate 2 mirrors plate 1 right of the gap: every y gains dymass·mf, and the offsets ox
        ' and oy are added instead of subtracted.
        If Nahtart2 <> "" Then ' Material 2

            ' von der Oberkante zum Fuß
            Dim verp1, verp2, verp2alt As Point

            ' Plate 2's top edge lies at y0 + dymass·mf − thickness/2, running from 150 units
            ' right of x0 back to its upper bevel.
            verp1 = New Point(x0 + 150, y0 + dymass * mf - Dickemass2 / 2 * mf)
            Dim ox As Decimal = (rad2o * mf) * Cos(deg2rad(a2))
            Dim oy As Decimal = Tan(deg2rad(a2)) * ((nm2 * mf - (st2 * mf) / 2 - rad2o * mf) + (rad2o * mf) * Sin(deg2rad(a2)))
            verp2 = New Point(x0 + (Spaltmass * mf) / 2 + ox + oy, y0 + dymass * mf - Dickemass2 / 2 * mf)
            g.DrawLine(p, verp1, verp2)


            ' von der Unterkante zum Fuß
            verp1 = New Point(x0 + 150, y0 + dymass * mf + (mf * Dickemass2) / 2)

            ox = (rad2u * mf) * Cos(deg2rad(b2))
            oy = Tan(deg2rad(b2)) * (Dickemass2 * mf - nm2 * mf - st2 * mf / 2 - rad2u * mf + rad2u * mf * Sin(deg2rad(b2)))
            ' As on plate 1, Y and U give plate 2 a zero bevel height below the root face.
            verp2alt = New Point(x0 + (Spaltmass * mf) / 2 + ox + oy, y0 + dymass * mf + Dickemass2 / 2 * mf)

            g.DrawLine(p, verp1, verp2alt)

            ' Die beiden restlichen Linien der Naht

            g.DrawLine(p, x0 + (Spaltmass * mf) / 2, y0 + dymass * mf - (Dickemass2 * mf) / 2 - st2 * mf / 2 + nm2 * mf, x0 + (Spaltmass * mf) / 2, y0 + dymass * mf + (Dickemass2 * mf) / 2 + st2 * mf / 2 - Dickemass2 * mf + nm2 * mf)

            ' Radien
            Dim SCPoint As New Point(CInt(x0 + (Spaltmass * mf) / 2 + (rad2o * mf) * Cos(deg2rad(a2))), CInt(y0 + dymass * mf - Dickemass2 / 2 * mf + nm2 * mf - st2 * mf / 2 - rad2o * mf + (rad2o * mf) * Sin(deg2rad(a2))))
            ' The tangent point sits at angle a2 on the upper-radius circle centred on the right
            ' gap edge.
            g.DrawLine(p, verp2, SCPoint)
            Dim SCPoint2 As New Point(CInt(x0 + (Spaltmass * mf) / 2 + (rad2u * mf) * Cos(deg2rad(b2))), CInt(y0 + dymass * mf + Dickemass2 / 2 * mf - Dickemass2 * mf + nm2 * mf + st2 * mf / 2 + rad2u * mf - rad2u * mf * Sin(deg2rad(b2))))
            g.DrawLine(p, SCPoint2, verp2alt)

            ' The mirrored arcs run from a2 to 90° at the top and from 270° to 360° − b2 at the
            ' bottom.
            If rad2o > 0 Then g.DrawArc(p, x0 + (Spaltmass * mf) / 2 - (rad2o * mf), y0 + (dymass * mf) - (Dickemass2 * mf) / 2 + nm2 * mf - st2 * mf / 2 - (2 * rad2o * mf), 2 * rad2o * mf, 2 * rad2o * mf, a2, 90 - a2)
            If rad2u > 0 Then g.DrawArc(p, x0 + (Spaltmass * mf) / 2 - (rad2u * mf), y0 + (dymass * mf) + Dickemass2 / 2 * mf - Dickemass2 * mf + nm2 * mf + st2 * mf / 2, 2 * rad2u * mf, 2 * rad2u * mf, 270, 90 - b2)

            If Nahtparameter(29) = False Then ' Sonderfall für Katalogbild
                ' Blechstärke
                g.DrawLine(pduenn, x0 + 130, y0 + dymass * mf - (Dickemass2 * mf) / 2, x0 + 130, y0 + dymass * mf + (Dickemass2 * mf) / 2)
                g.DrawString(Dickemass2, unmbfont, textfarbe, x0 + 130, y0 + dymass * mf, leftformat)

                ' Steghöhe
                If Nahtart2 = "X" Or Nahtart2 = "DU" Then
                    ' Placed 110 units beyond x0 plus the full scaled gap, so this line moves
                    ' outward as the gap grows.
                    g.DrawLine(pduenn, x0 + Spaltmass * mf + 110, y0 + dymass * mf - (Dickemass2 * mf) / 2, x0 + Spaltmass * mf + 110, y0 + dymass * mf - (Dickemass2 * mf) / 2 + nm2 * mf)
                    g.DrawString(nm2, unmbfont, textfarbe, x0 + Spaltmass * mf + 110, y0 + dymass * mf - (Dickemass2 * mf) / 2 + nm2 * mf / 2, leftformat)
                End If
            End If
            ' Bauteilnummer
            g.DrawString(2, nummerfont, textfarbe, x0 + 160, y0 + dymass * mf, centerformat)
        End If


        ' dm takes the larger thickness, plate 1's on a tie, so dimension lines above and below
        ' clear both plates. Example: 10 and 12 give dm 12.
        If (Dickemass1 >= Dickemass2) Then
            dm = Dickemass1
        End If
        If (Dickemass1 < Dickemass2) Then
            dm = Dickemass2
        End If

        ' Val reads a leading number and yields 0 for other text, so only 1 draws this
        ' 15-unit-high box. It reaches 35 units beyond each gap edge, starting at y0 + dymass·mf +
        ' half of dm.
        If Val(Nahtparameter(37)) = 1 Then ' Anzahlabfragen
            g.DrawRectangle(pdoll, x0 - (Spaltmass * mf) / 2 - 35, y0 + dymass * mf + (dm * mf) / 2, 70 + Spaltmass * mf, 15)
        End If

        ' Badbreite oben
        If nbo <> 0 And Nahtparameter(29) = False Then
            ' The red curve over the joint and its width and height dimensions are drawn only when
            ' nbo is non-zero. The curve's ends lie nbo beyond the points where each upper bevel
            ' meets its plate's top surface.
            Dim apt1(2) As Point

            ' ox and oy are recomputed exactly as for the outline, so the curve ends line up with
            ' each plate's verp2.
            Dim ox As Decimal = (rad1o * mf) * Cos(deg2rad(a1))
            Dim oy As Decimal = Tan(deg2rad(a1)) * ((nm1 * mf - (st1 * mf) / 2 - rad1o * mf) + (rad1o * mf) * Sin(deg2rad(a1)))

            apt1(0) = New Point(CInt(x0 - (Spaltmass * mf) / 2 - ox - oy - (nbo * mf)), CInt(y0 - Dickemass1 / 2 * mf))
            ' The midpoint sits at x0, above y0 by half the mean thickness plus nuh. Example:
            ' thicknesses 10 and 10, mf 5, nuh 2: 5·20/4 + 10 = 35, so y0 − 35.
            apt1(1) = New Point(x0, CInt(y0 - mf * (Dickemass1 + Dickemass2) / 4 - (nuh * mf)))

            ox = (rad2o * mf) * Cos(deg2rad(a2))
            oy = Tan(deg2rad(a2)) * ((nm2 * mf - (st2 * mf) / 2 - rad2o * mf) + (rad2o * mf) * Sin(deg2rad(a2)))

            apt1(2) = New Point(CInt(x0 + (Spaltmass * mf) / 2 + ox + oy + (nbo * mf)), CInt(y0 + (dymass * mf) - (Dickemass2 / 2 * mf)))

            ' DrawCurve fits a cardinal spline with default tension that passes exactly through
            ' all three points.
            g.DrawCurve(pZugabe, apt1)

            ' Extension lines run from 5 above each curve end to 40 above the thicker plate's top.
            ' They are measured from y0, so dymass does not shift their upper end.
            g.DrawLine(pdoll, CSng(apt1(0).X), CSng(y0 - (Dickemass1 * mf) / 2 - 5), CSng(apt1(0).X), CSng(y0 - (dm * mf) / 2 - 40))
            g.DrawLine(pdoll, CSng(apt1(2).X), CSng(y0 - (Dickemass2 * mf) / 2 + (dymass * mf) - 5), CSng(apt1(2).X), CSng(y0 - (dm * mf) / 2 - 40))
            ' The width dimension line lies 37 above the thicker plate, between the two curve
            ' ends, and the stubs below put arrowheads on those ends.
            g.DrawLine(pdoll, CSng(apt1(0).X), CSng(y0 - (dm * mf) / 2 - 37), CSng(apt1(2).X), CSng(y0 - (dm * mf) / 2 - 37))

            g.DrawLine(pduenn2, CSng(apt1(0).X), CSng(y0 - (dm * mf) / 2 - 37), CSng(apt1(0).X - 10), CSng(y0 - (dm * mf) / 2 - 37))
            g.DrawLine(pduenn2, CSng(apt1(2).X), CSng(y0 - (dm * mf) / 2 - 37), CSng(apt1(2).X + 20), CSng(y0 - (dm * mf) / 2 - 37))
            ' Only the added width is labelled, with a plus sign, right of the right end.
            g.DrawString("+" & nbo, unmbfont, textfarbe, CSng(apt1(2).X + 10), CSng(y0 - (dm * mf) / 2 - 37), topformat)

            ' The nuh height dimension sits left of x0 by half the scaled nbo plus about 50. It
            ' has a horizontal extension at the curve midpoint's height and a vertical line from
            ' plate 1's top surface up to that height.
            g.DrawLine(pdoll, CSng(x0 - (nbo * mf) / 2 - 50), CSng(y0 - mf * (Dickemass1 + Dickemass2) / 4 - (nuh * mf)), CSng(x0), CSng(y0 - mf * (Dickemass1 + Dickemass2) / 4 - (nuh * mf)))
            g.DrawLine(pdoll, CSng(x0 - (nbo * mf) / 2 - 47), CSng(y0 - (Dickemass1 * mf) / 2), CSng(x0 - (nbo * mf) / 2 - 47), CSng(y0 - mf * (Dickemass1 + Dickemass2) / 4 - (nuh * mf)))
            ' Stubs run outward from both ends of the vertical line, so the arrowheads sit on the
            ' plate surface and on the midpoint level.
            g.DrawLine(pduenn2, CSng(x0 - (nbo * mf) / 2 - 47), CSng(y0 - (Dickemass1 * mf) / 2), CSng(x0 - (nbo * mf) / 2 - 47), CSng(y0 - (Dickemass1 * mf) / 2 + 10))
            g.DrawLine(pduenn2, CSng(x0 - (nbo * mf) / 2 - 47), CSng(y0 - mf * (Dickemass1 + Dickemass2) / 4 - (nuh * mf)), CSng(x0 - (nbo * mf) / 2 - 47), CSng(y0 - mf * (Dickemass1 + Dickemass2) / 4 - (nuh * mf) - 30))

            ' nuh is written above its horizontal extension line.
            g.DrawString(nuh, unmbfont, textfarbe, CSng(x0 - (nbo * mf) / 2 - 45), CSng(y0 - mf * (Dickemass1 + Dickemass2) / 4 - (nuh * mf)), topformat)
        End If

        ' Badbreite unten
        If nbu <> 0 And Nahtparameter(29) = False Then
            ' The same construction below the joint uses nbu and ndh and the points where the
            ' lower bevels meet each bottom surface.
            Dim apt2(2) As Point

            Dim ox As Decimal = (rad1u * mf) * Cos(deg2rad(b1))
            Dim oy As Decimal = Tan(deg2rad(b1)) * ((Dickemass1 * mf - nm1 * mf - st1 * mf / 2 - rad1u * mf) + (rad1u * mf) * Sin(deg2rad(b1)))

            apt2(0) = New Point(CInt(x0 - (Spaltmass * mf) / 2 - ox - oy - (nbu * mf)), CInt(y0 + Dickemass1 / 2 * mf))
            ' The midpoint lies below y0 by half the mean thickness plus ndh.
            apt2(1) = New Point(x0, CInt(y0 + mf * (Dickemass1 + Dickemass2) / 4 + (ndh * mf)))

            ox = (rad2u * mf) * Cos(deg2rad(b2))
            oy = Tan(deg2rad(b2)) * ((Dickemass2 * mf - nm2 * mf - st2 * mf / 2 - rad2u * mf) + rad2u * mf * Sin(deg2rad(b2)))

            apt2(2) = New Point(CInt(x0 + (Spaltmass * mf) / 2 + ox + oy + nbu * mf), CInt(y0 + (dymass * mf) + Dickemass2 / 2 * mf))

            g.DrawCurve(pZugabe, apt2)

            ' These extension lines reach 80 below the thicker plate plus dymass, beyond the gap
            ' dimension at 37, so the width dimension sits at 77 below it.
            g.DrawLine(pdoll, CSng(apt2(0).X), CSng(y0 + (Dickemass1 * mf) / 2 + 5), CSng(apt2(0).X), CSng(y0 + (dm * mf) / 2 + 80 + dymass * mf))
            g.DrawLine(pdoll, CSng(apt2(2).X), CSng(y0 + (Dickemass2 * mf) / 2 + dymass * mf + 5), CSng(apt2(2).X), CSng(y0 + (dm * mf) / 2 + 80 + dymass * mf))

            g.DrawLine(pdoll, CSng(apt2(0).X), CSng(y0 + (dm * mf) / 2 + 77 + (dymass * mf)), CSng(apt2(2).X), CSng(y0 + (dm * mf) / 2 + 77 + (dymass * mf)))

            g.DrawLine(pduenn2, CSng(apt2(0).X), CSng(y0 + (dm * mf) / 2 + 77 + (dymass * mf)), CSng(apt2(0).X - 10), CSng(y0 + (dm * mf) / 2 + 77 + (dymass * mf)))
            g.DrawLine(pduenn2, CSng(apt2(2).X), CSng(y0 + (dm * mf) / 2 + 77 + (dymass * mf)), CSng(apt2(2).X + 20), CSng(y0 + (dm * mf) / 2 + 77 + (dymass * mf)))
            g.DrawString("+" & nbu, unmbfont, textfarbe, CSng(apt2(2).X + 10), CSng(y0 + (dm * mf) / 2 + 77 + (dymass * mf)), topformat)

            ' The ndh height dimension starts at plate 1's bottom surface.
            g.DrawLine(pdoll, CSng(x0 - (nbu * mf) / 2 - 50), CSng(y0 + (Dickemass1 * mf) / 2 + (ndh * mf)), CSng(x0), CSng(y0 + (Dickemass1 * mf) / 2 + (ndh * mf)))
            g.DrawLine(pdoll, CSng(x0 - (nbu * mf) / 2 - 47), CSng(y0 + (Dickemass1 * mf) / 2), CSng(x0 - (nbu * mf) / 2 - 47), CSng(y0 + (Dickemass1 * mf) / 2 + (ndh * mf)))
            g.DrawLine(pduenn2, CSng(x0 - (nbu * mf) / 2 - 47), CSng(y0 + (Dickemass1 * mf) / 2), CSng(x0 - (nbu * mf) / 2 - 47), CSng(y0 + (Dickemass1 * mf) / 2 - 10))
            g.DrawLine(pduenn2, CSng(x0 - (nbu * mf) / 2 - 47), CSng(y0 + (Dickemass1 * mf) / 2 + (ndh * mf)), CSng(x0 - (nbu * mf) / 2 - 47), CSng(y0 + (Dickemass1 * mf) / 2 + (ndh * mf) + 30))

            ' The ndh label is shifted 20 below its extension line, clear of the arrow stub.
            g.DrawString(ndh, unmbfont, textfarbe, CSng(x0 - (nbu * mf) / 2 - 45), CSng(y0 + (Dickemass1 * mf) / 2 + (ndh * mf) + 20), topformat)
        End If

        ' Spaltmaß

        If Spaltmass <> 0 And Nahtparameter(29) = False Then
            g.DrawLine(pdoll, CSng(x0 - (Spaltmass * mf) / 2), CSng(y0 + (mf * Dickemass1) / 2 + 5), CSng(x0 - (Spaltmass * mf) / 2), CSng(y0 + (mf * dm) / 2 + dymass * mf + 40))
            g.DrawLine(pdoll, CSng(x0 + (Spaltmass * mf) / 2), CSng(y0 + (mf * Dickemass2) / 2 + 5), CSng(x0 + (Spaltmass * mf) / 2), CSng(y0 + (mf * dm) / 2 + dymass * mf + 40))
            g.DrawLine(pdoll, CSng(x0 - (Spaltmass * mf) / 2), CSng(y0 + (mf * dm) / 2 + (dymass * mf) + 37), CSng(x0 + (Spaltmass * mf) / 2), CSng(y0 + (mf * dm) / 2 + (dymass * mf) + 37))

            g.DrawLine(pduenn2, CSng(x0 - (Spaltmass * mf) / 2), CSng(y0 + (mf * dm) / 2 + (dymass * mf) + 37), CSng(x0 - (Spaltmass * mf) / 2 - 10), CSng(y0 + (mf * dm) / 2 + (dymass * mf) + 37))
            g.DrawLine(pduenn2, CSng(x0 + (Spaltmass * mf) / 2), CSng(y0 + (mf * dm) / 2 + (dymass * mf) + 37), CSng(x0 + (Spaltmass * mf) / 2 + 20), CSng(y0 + (mf * dm) / 2 + (dymass * mf) + 37))

            ' The gap value is written right of the right edge, above the dimension line.
            g.DrawString(Spaltmass, unmbfont, textfarbe, CSng(x0 + (Spaltmass * mf) / 2 + 10), CSng(y0 + (mf * dm) / 2 + (dymass * mf) + 37), topformat)

        End If

        ' Schweißnahtdicke oben
        If st1 <> 0 And Nahtart1 <> "" And Nahtparameter(29) = False Then
            g.DrawLine(pdoll, CSng(x0 - (Spaltmass * mf) / 2 - 50), CSng(y0 - (Dickemass1 * mf) / 2 + nm1 * mf - st1 / 2 * mf), CSng(x0 - (Spaltmass * mf) / 2 - 5), CSng(y0 - (Dickemass1 * mf) / 2 + nm1 * mf - st1 / 2 * mf))
            g.DrawLine(pdoll, CSng(x0 - (Spaltmass * mf) / 2 - 50), CSng(y0 - (Dickemass1 * mf) / 2 + nm1 * mf + st1 / 2 * mf), CSng(x0 - (Spaltmass * mf) / 2 - 5), CSng(y0 - (Dickemass1 * mf) / 2 + nm1 * mf + st1 / 2 * mf))
            g.DrawLine(pdoll, CSng(x0 - (Spaltmass * mf) / 2 - 47), CSng(y0 - (Dickemass1 * mf) / 2 + nm1 * mf - st1 / 2 * mf), CSng(x0 - (Spaltmass * mf) / 2 - 47), CSng(y0 - (Dickemass1 * mf) / 2 + nm1 * mf + st1 / 2 * mf))
            g.DrawLine(pduenn2, CSng(x0 - (Spaltmass * mf) / 2 - 47), CSng(y0 - (Dickemass1 * mf) / 2 + nm1 * mf - st1 / 2 * mf), CSng(x0 - (Spaltmass * mf) / 2 - 47), CSng(y0 - (Dickemass1 * mf) / 2 + nm1 * mf - st1 / 2 * mf - 10))
            g.DrawLine(pduenn2, CSng(x0 - (Spaltmass * mf) / 2 - 47), CSng(y0 - (Dickemass1 * mf) / 2 + nm1 * mf + st1 / 2 * mf), CSng(x0 - (Spaltmass * mf) / 2 - 47), CSng(y0 - (Dickemass1 * mf) / 2 + nm1 * mf + st1 / 2 * mf + 10))
            ' The st1 label is left-aligned just right of that vertical line and centred on depth
            ' nm1.
            g.DrawString(st1, unmbfont, textfarbe, CSng(x0 - (Spaltmass * mf) / 2 - 45), CSng(y0 - (Dickemass1 * mf) / 2 + nm1 * mf), leftformat)
        End If

        ' Schweißnahtdicke unten
        If st2 <> 0 And Nahtart2 <> "" And Nahtparameter(29) = False Then
            ' The same root-face dimension on plate 2's side, to the right of the gap and shifted
            ' by dymass.
            g.DrawLine(pdoll, CSng(x0 + (Spaltmass * mf) / 2 + 50), CSng(y0 + dymass * mf - (Dickemass2 * mf) / 2 + nm2 * mf - st2 / 2 * mf), CSng(x0 + (Spaltmass * mf) / 2 + 5), CSng(y0 + dymass * mf - (Dickemass2 * mf) / 2 + nm2 * mf - st2 / 2 * mf))
            g.DrawLine(pdoll, CSng(x0 + (Spaltmass * mf) / 2 + 50), CSng(y0 + dymass * mf - (Dickemass2 * mf) / 2 + nm2 * mf + st2 / 2 * mf), CSng(x0 + (Spaltmass * mf) / 2 + 5), CSng(y0 + dymass * mf - (Dickemass2 * mf) / 2 + nm2 * mf + st2 / 2 * mf))
            g.DrawLine(pdoll, CSng(x0 + (Spaltmass * mf) / 2 + 47), CSng(y0 + dymass * mf - (Dickemass2 * mf) / 2 + nm2 * mf - st2 / 2 * mf), CSng(x0 + (Spaltmass * mf) / 2 + 47), CSng(y0 + dymass * mf - (Dickemass2 * mf) / 2 + nm2 * mf + st2 / 2 * mf))
            g.DrawLine(pduenn2, CSng(x0 + (Spaltmass * mf) / 2 + 47), CSng(y0 + dymass * mf - (Dickemass2 * mf) / 2 + nm2 * mf - st2 / 2 * mf), CSng(x0 + (Spaltmass * mf) / 2 + 47), CSng(y0 + dymass * mf - (Dickemass2 * mf) / 2 + nm2 * mf - st2 / 2 * mf - 10))
            g.DrawLine(pduenn2, CSng(x0 + (Spaltmass * mf) / 2 + 47), CSng(y0 + dymass * mf - (Dickemass2 * mf) / 2 + nm2 * mf + st2 / 2 * mf), CSng(x0 + (Spaltmass * mf) / 2 + 47), CSng(y0 + dymass * mf - (Dickemass2 * mf) / 2 + nm2 * mf + st2 / 2 * mf + 10))
            g.DrawString(st2, unmbfont, textfarbe, CSng(x0 + (Spaltmass * mf) / 2 + 48), CSng(y0 + dymass * mf - (Dickemass2 * mf) / 2 + nm2 * mf), leftformat)
        End If

        ' Radius am Dreieck (Bezeichnung)
        If rad1o > 0 And Nahtparameter(29) = False And (Nahtart1 = "DU" Or Nahtart1 = "U") Then
            ' von der Stegoberkante zur Grundkante
            g.DrawLine(pduenn2, CInt(x0 - Spaltmass / 2 * mf - Cos(deg2rad(45)) * rad1o * mf), CInt(y0 - (Dickemass1 * mf) / 2 + nm1 * mf - st1 * mf / 2 - rad1o * mf + (rad1o * mf) * Sin(deg2rad(45))), CSng(x0 - Spaltmass / 2 * mf), CSng(y0 - (Dickemass1 * mf) / 2 + nm1 * mf - st1 * mf / 2 - rad1o * mf))
            ' The leader above runs from the point at 135° on the upper-radius circle to the
            ' circle's centre, with the arrowhead on the circle. That point lies on the drawn arc
            ' when a1 is 45° or less, and the label is placed above it. Y and X have radii but get
            ' no label.
            g.DrawString(rad1o, unmbfont, textfarbe, CSng(x0 - (Spaltmass * mf) / 2 - Cos(deg2rad(45)) * rad1o * mf), CSng(y0 - (Dickemass1 * mf) / 2 + nm1 * mf - st1 * mf / 2 - 10 - (rad1o * mf) * Sin(deg2rad(45))))
        End If
        ' Only DU gets a lower-radius leader, from the point at 225° on the lower circle to its
        ' centre; it lies on the arc when b1 is 45° or less.
        If rad1u > 0 And Nahtart1 = "DU" And Nahtparameter(29) = False Then
            g.DrawLine(pduenn2, CInt(x0 - Spaltmass / 2 * mf - Cos(deg2rad(45)) * rad1u * mf), CInt(y0 + Dickemass1 / 2 * mf - Dickemass1 * mf + nm1 * mf + st1 * mf / 2 + rad1u * mf - (rad1u * mf) * Sin(deg2rad(45))), CSng(x0 - Spaltmass / 2 * mf), CSng(y0 + Dickemass1 / 2 * mf - Dickemass1 * mf + nm1 * mf + st1 * mf / 2 + rad1u * mf))
            g.DrawString(rad1u, unmbfont, textfarbe, CSng(x0 - (Spaltmass * mf) / 2 - Cos(deg2rad(45)) * rad1u * mf), CSng(y0 + Dickemass1 / 2 * mf - Dickemass1 * mf + nm1 * mf + st1 * mf / 2 + 5 + (rad1u * mf) * Sin(deg2rad(45))))
        End If
        ' Plate 2's upper leader starts at 45° on its circle, inside the arc from a2 to 90° when
        ' a2 is 45° or less; its label is shifted 5 units left.
        If rad2o > 0 And (Nahtart2 = "DU" Or Nahtart2 = "U") And (Nahtparameter(29) = False) Then ' Sonderfall für Katalogbild
            ' von der Stegoberkante zur Grundkante
            g.DrawLine(pduenn2, CInt(x0 + Spaltmass / 2 * mf + Cos(deg2rad(45)) * rad2o * mf), CInt(y0 + dymass * mf - (Dickemass2 * mf) / 2 + nm2 * mf - st2 * mf / 2 - rad2o * mf + (rad2o * mf) * Sin(deg2rad(45))), CSng(x0 + Spaltmass / 2 * mf), CSng(y0 + dymass * mf - (Dickemass2 * mf) / 2 + nm2 * mf - st2 * mf / 2 - rad2o * mf))
            g.DrawString(rad2o, unmbfont, textfarbe, CSng(x0 + (Spaltmass * mf) / 2 + Cos(deg2rad(45)) * rad2o * mf - 5), CSng(y0 + dymass * mf - (Dickemass2 * mf) / 2 + nm2 * mf - st2 * mf / 2 - 10 - (rad2o * mf) * Sin(deg2rad(45))))
        End If
        ' Plate 2's lower leader starts at 315° on its circle; only DU draws it.
        If rad2u > 0 And Nahtart2 = "DU" And (Nahtparameter(29) = False) Then
            ' von der Stegoberkante zur Grundkante
            g.DrawLine(pduenn2, CInt(x0 + Spaltmass / 2 * mf + Cos(deg2rad(45)) * rad2u * mf), CInt(y0 + dymass * mf + Dickemass2 / 2 * mf - Dickemass2 * mf + nm2 * mf + st2 * mf / 2 + rad2u * mf - (rad2u * mf) * Sin(deg2rad(45))), CSng(x0 + Spaltmass / 2 * mf), CSng(y0 + dymass * mf + Dickemass2 / 2 * mf - Dickemass2 * mf + nm2 * mf + st2 * mf / 2 + rad2u * mf))
            g.DrawString(rad2u, unmbfont, textfarbe, CSng(x0 + (Spaltmass * mf) / 2 + Cos(deg2rad(45)) * rad2u * mf - 5), CSng(y0 + dymass * mf + Dickemass2 / 2 * mf - Dickemass2 * mf + nm2 * mf + st2 * mf / 2 + 5 + (rad2u * mf) * Sin(deg2rad(45))))
        End If

        ' Winkel oben
        If a1 > 0 And ((Nahtart1 = "DU" Or Nahtart1 = "U" Or Nahtart1 = "Y" Or Nahtart1 = "X")) And Nahtparameter(29) = False Then

            ' The angle dimension for plate 1's upper bevel. Here oy is the vertical height from
            ' the top surface to the tangent point, so (x0 − gap/2 − ox, top + oy) is SCPoint, the
            ' lower end of the straight bevel.
            Dim ox As Decimal = (rad1o * mf) * Cos(deg2rad(a1))
            Dim vorr1 As Decimal = Tan(deg2rad(a1)) * ((nm1 * mf - (st1 * mf) / 2 - rad1o * mf) + (rad1o * mf) * Sin(deg2rad(a1)))
            Dim oy As Decimal = (nm1 * mf - (st1 * mf) / 2 - rad1o * mf) + (rad1o * mf) * Sin(deg2rad(a1))

            ' Hilfslinie oben
            g.DrawArc(pdoll, CSng(x0 - (Spaltmass * mf) / 2 - ox - 50 - oy), CSng(y0 - (Dickemass1 * mf) / 2 - 50), CSng(100 + (2 * oy)), CSng(100 + (2 * oy)), 270, CSng(-a1))

            ' The arc just above is centred on SCPoint with radius oy + 50, so it passes 50 above
            ' the top surface. It starts straight up at 270° and sweeps −a1 toward the bevel, and
            ' this vertical extension marks its start, from 10 to 53 above the top.
            g.DrawLine(pdoll, CSng(x0 - (Spaltmass * mf) / 2 - ox), CSng(y0 - (Dickemass1 * mf) / 2 - 10), CSng(x0 - (Spaltmass * mf) / 2 - ox), CSng(y0 - (Dickemass1 * mf) / 2 - 50 - 3))

            vorr1 = (Tan(deg2rad(a1)) * ((nm1 * mf - 10 - (st1 * mf) / 2 - rad1o * mf) + (rad1o * mf) * Sin(deg2rad(a1))))

            ' A two-unit stub puts an arrowhead where the arc meets the vertical extension.
            g.DrawLine(pduenn2, CSng(x0 - (Spaltmass * mf) / 2 - ox), CSng(y0 - (Dickemass1 * mf) / 2 - 50), CSng((x0 - (Spaltmass * mf) / 2 - ox - 2)), CSng(y0 - (Dickemass1 * mf) / 2 - 50))

            ' Hilfslinie oben links
            Dim x2alt As Decimal = (Tan(deg2rad(a1)) * ((nm1 * mf + 50 + 3 - (st1 * mf) / 2 - rad1o * mf) + (rad1o * mf) * Sin(deg2rad(a1))))
            ' x1alt and x2alt are the bevel's horizontal runs over heights oy + 10 and oy + 53.
            ' Since tan·cos = sin, x2alt·cos(a1) is the x offset of the point oy + 53 from SCPoint
            ' along the bevel, where the pdoll bevel extension below ends.
            Dim x1alt As Decimal = (Tan(deg2rad(a1)) * ((nm1 * mf + 10 - (st1 * mf) / 2 - rad1o * mf) + (rad1o * mf) * Sin(deg2rad(a1))))

            g.DrawLine(pdoll, CInt(x0 - (Spaltmass * mf) / 2 - ox - x1alt), CSng(y0 - (Dickemass1 * mf) / 2 - 10), CInt(x0 - (Spaltmass * mf) / 2 - ox - x2alt * Cos(deg2rad(a1))), CInt(y0 - (Dickemass1 * mf) / 2 + ((nm1 * mf - (st1 * mf) / 2 - rad1o * mf) + (rad1o * mf) * Sin(deg2rad(a1))) - ((nm1 * mf - (st1 * mf) / 2 - rad1o * mf) + (rad1o * mf) * Sin(deg2rad(a1)) + 53) * Cos(deg2rad(a1))))

            ' At oy + 50 along the bevel, an 8-unit stub at right angles to it places the second
            ' arrowhead on the arc's end.
            x2alt = (Tan(deg2rad(a1)) * ((nm1 * mf + 50 - (st1 * mf) / 2 - rad1o * mf) + (rad1o * mf) * Sin(deg2rad(a1))))
            g.DrawLine(pduenn2, CInt(x0 - (Spaltmass * mf) / 2 - ox - x2alt * Cos(deg2rad(a1))), CInt(y0 - (Dickemass1 * mf) / 2 + ((nm1 * mf - (st1 * mf) / 2 - rad1o * mf) + (rad1o * mf) * Sin(deg2rad(a1))) - ((nm1 * mf - (st1 * mf) / 2 - rad1o * mf) + (rad1o * mf) * Sin(deg2rad(a1)) + 50) * Cos(deg2rad(a1))), CInt(x0 + 8 * Cos(deg2rad(a1)) - (Spaltmass * mf) / 2 - ox - x2alt * Cos(deg2rad(a1))), CInt(y0 - 8 * Sin(deg2rad(a1)) - (Dickemass1 * mf) / 2 + ((nm1 * mf - (st1 * mf) / 2 - rad1o * mf) + (rad1o * mf) * Sin(deg2rad(a1))) - ((nm1 * mf - (st1 * mf) / 2 - rad1o * mf) + (rad1o * mf) * Sin(deg2rad(a1)) + 50) * Cos(deg2rad(a1))))

            ' The label is anchored near the arc's middle using a1/2, shifted 10 left and 13 up.
            x2alt = Tan(deg2rad(a1 / 2)) * ((nm1 * mf + 50 - (st1 * mf) / 2 - rad1o * mf) + (rad1o * mf) * Sin(deg2rad(a1 / 2)))
            g.DrawString(a1 & " °", unmbfont, textfarbe, CInt(x0 - (Spaltmass * mf) / 2 - 10 - ox - x2alt * Cos(deg2rad(a1 / 2))), CInt(y0 - (Dickemass1 * mf) / 2 - 13 + ((nm1 * mf - (st1 * mf) / 2 - rad1o * mf) + (rad1o * mf) * Sin(deg2rad(a1 / 2))) - ((nm1 * mf - (st1 * mf) / 2 - rad1o * mf) + (rad1o * mf) * Sin(deg2rad(a1 / 2)) + 53) * Cos(deg2rad(a1 / 2))))

        End If

        ' The lower-bevel angle for plate 1 (DU and X only). oy is the height from the bottom
        ' surface up to SCPoint2, and the arc is centred there with radius oy + 50, starting
        ' straight down at 90° and sweeping b1 toward the bevel.
        If b1 > 0 And ((Nahtart1 = "DU" Or Nahtart1 = "X")) And Nahtparameter(29) = False Then

            Dim ox As Decimal = (rad1u * mf) * Cos(deg2rad(b1))
            Dim vorr1 As Decimal = Tan(deg2rad(b1)) * (((Dickemass1 * mf) - nm1 * mf - st1 * mf / 2 - rad1u * mf) + (rad1u * mf) * Sin(deg2rad(b1)))
            Dim oy As Decimal = (Dickemass1 * mf - nm1 * mf - st1 * mf / 2 - rad1u * mf) + (rad1u * mf) * Sin(deg2rad(b1))

            g.DrawArc(pdoll, CSng(x0 - (Spaltmass * mf) / 2 - ox - 50 - oy), CSng(y0 + (Dickemass1 * mf) / 2 - 50 - 2 * oy), CSng(100 + (2 * oy)), CSng(100 + (2 * oy)), 90, CSng(b1))

            'Hilfslinie unten links
            g.DrawLine(pdoll, CSng(x0 - (Spaltmass * mf) / 2 - ox), CSng(y0 + (Dickemass1 * mf) / 2 + 10), CSng(x0 - (Spaltmass * mf) / 2 - ox), CSng(y0 + (Dickemass1 * mf) / 2 + 50 + 3))

            vorr1 = (Tan(deg2rad(b1)) * ((Dickemass1 * mf) - nm1 * mf - 10 - st1 * mf / 2 - rad1u * mf + rad1u * mf * Sin(deg2rad(b1))))

            g.DrawLine(pduenn2, CSng(x0 - (Spaltmass * mf) / 2 - ox), CSng(y0 + (Dickemass1 * mf) / 2 + 50), CSng((x0 - (Spaltmass * mf) / 2 - ox - 2)), CSng(y0 + (Dickemass1 * mf) / 2 + 50))

            ' The extension, arrow and stub construction matches the upper angle, mirrored below
            ' the bottom surface.
            Dim x2alt As Decimal = (Tan(deg2rad(b1)) * ((Dickemass1 * mf) - nm1 * mf + 50 + 3 - st1 * mf / 2 - rad1u * mf + rad1u * mf * Sin(deg2rad(b1))))
            Dim x1alt As Decimal = (Tan(deg2rad(b1)) * ((Dickemass1 * mf) - nm1 * mf + 10 - st1 * mf / 2 - rad1u * mf + rad1u * mf * Sin(deg2rad(b1))))

            g.DrawLine(pdoll, CInt(x0 - (Spaltmass * mf) / 2 - ox - x1alt), CSng(y0 + (Dickemass1 * mf) / 2 + 10), CInt(x0 - (Spaltmass * mf) / 2 - ox - x2alt * Cos(deg2rad(b1))), CInt(y0 + (Dickemass1 * mf) / 2 - ((Dickemass1 * mf - nm1 * mf - st1 * mf / 2 - rad1u * mf) + (rad1u * mf) * Sin(deg2rad(b1))) + ((Dickemass1 * mf - nm1 * mf - st1 * mf / 2 - rad1u * mf) + (rad1u * mf) * Sin(deg2rad(b1)) + 53) * Cos(deg2rad(b1))))

            x2alt = (Tan(deg2rad(b1)) * ((Dickemass1 * mf) - nm1 * mf + 50 - st1 * mf / 2 - rad1u * mf + rad1u * mf * Sin(deg2rad(b1))))
            g.DrawLine(pduenn2, CInt(x0 - (Spaltmass * mf) / 2 - ox - x2alt * Cos(deg2rad(b1))), CInt(y0 + (Dickemass1 * mf) / 2 - ((Dickemass1 * mf - nm1 * mf - st1 * mf / 2 - rad1u * mf) + (rad1u * mf) * Sin(deg2rad(b1))) + ((Dickemass1 * mf - nm1 * mf - st1 * mf / 2 - rad1u * mf) + (rad1u * mf) * Sin(deg2rad(b1)) + 50) * Cos(deg2rad(b1))), CInt(x0 + 8 * Cos(deg2rad(b1)) - (Spaltmass * mf) / 2 - ox - x2alt * Cos(deg2rad(b1))), CInt(y0 + 8 * Sin(deg2rad(b1)) + (Dickemass1 * mf) / 2 - ((Dickemass1 * mf - nm1 * mf - st1 * mf / 2 - rad1u * mf) + (rad1u * mf) * Sin(deg2rad(b1))) + ((Dickemass1 * mf - nm1 * mf - st1 * mf / 2 - rad1u * mf) + (rad1u * mf) * Sin(deg2rad(b1)) + 50) * Cos(deg2rad(b1))))

            ' The label is placed near half of b1, 10 units left of and 20 up from the computed
            ' point.
            x2alt = Tan(deg2rad(b1 / 2)) * ((nm1 * mf + 50 - (st1 * mf) / 2 - rad1u * mf) + (rad1u * mf) * Sin(deg2rad(b1 / 2)))
            g.DrawString(b1 & " °", unmbfont, textfarbe, CInt(x0 - (Spaltmass * mf) / 2 - 10 - ox - x2alt * Cos(deg2rad(b1 / 2))), CInt(y0 + (Dickemass1 * mf) / 2 - 20 - ((Dickemass1 * mf - nm1 * mf - st1 * mf / 2 - rad1u * mf) + (rad1u * mf) * Sin(deg2rad(b1 / 2))) + ((Dickemass1 * mf - nm1 * mf - st1 * mf / 2 - rad1u * mf) + (rad1u * mf) * Sin(deg2rad(b1 / 2)) + 53) * Cos(deg2rad(b1 / 2))))

        End If

        ' Plate 2's upper angle mirrors plate 1's: the arc starts at 270° and sweeps +a2 to the
        ' right, and every x offset is added.
        If a2 > 0 And ((Nahtart2 = "DU" Or Nahtart2 = "U" Or Nahtart2 = "Y" Or Nahtart2 = "X")) And Nahtparameter(29) = False Then

            Dim ox As Decimal = (rad2o * mf) * Cos(deg2rad(a2))
            Dim vorr1 As Decimal = Tan(deg2rad(a2)) * ((nm2 * mf - (st2 * mf) / 2 - rad2o * mf) + (rad2o * mf) * Sin(deg2rad(a2)))
            Dim oy As Decimal = (nm2 * mf - (st2 * mf) / 2 - rad2o * mf) + (rad2o * mf) * Sin(deg2rad(a2))

            ' Hilfslinie oben
            g.DrawArc(pdoll, CSng(x0 + (Spaltmass * mf) / 2 + ox - 50 - oy), CSng(y0 + (dymass * mf) - (Dickemass2 * mf) / 2 - 50), CSng(100 + (2 * oy)), CSng(100 + (2 * oy)), 270, CSng(a2))

            g.DrawLine(pdoll, CSng(x0 + (Spaltmass * mf) / 2 + ox), CSng(y0 + (dymass * mf) - (Dickemass2 * mf) / 2 - 10), CSng(x0 + (Spaltmass * mf) / 2 + ox), CSng(y0 + dymass * mf - (Dickemass2 * mf) / 2 - 50 - 3))

            vorr1 = (Tan(deg2rad(a2)) * ((nm2 * mf - 10 - (st2 * mf) / 2 - rad2o * mf) + (rad2o * mf) * Sin(deg2rad(a2))))
            g.DrawLine(pduenn2, CSng(x0 + (Spaltmass * mf) / 2 + ox), CSng(y0 + (dymass * mf) - (Dickemass2 * mf) / 2 - 50), CSng((x0 + (Spaltmass * mf) / 2 + ox + 2)), CSng(y0 + (dymass * mf) - (Dickemass2 * mf) / 2 - 50))

            Dim x2alt As Decimal = (Tan(deg2rad(a2)) * ((nm2 * mf + 50 + 3 - (st2 * mf) / 2 - rad2o * mf) + (rad2o * mf) * Sin(deg2rad(a2))))
            Dim x1alt As Decimal = (Tan(deg2rad(a2)) * ((nm2 * mf + 10 - (st2 * mf) / 2 - rad2o * mf) + (rad2o * mf) * Sin(deg2rad(a2))))

            g.DrawLine(pdoll, CInt(x0 + (Spaltmass * mf) / 2 + ox + x1alt), CSng(y0 + (dymass * mf) - (Dickemass2 * mf) / 2 - 10), CInt(x0 + (Spaltmass * mf) / 2 + ox + x2alt * Cos(deg2rad(a2))), CInt(y0 + (dymass * mf) - (Dickemass2 * mf) / 2 + ((nm2 * mf - (st2 * mf) / 2 - rad2o * mf) + (rad2o * mf) * Sin(deg2rad(a2))) - ((nm2 * mf - (st2 * mf) / 2 - rad2o * mf) + (rad2o * mf) * Sin(deg2rad(a2)) + 53) * Cos(deg2rad(a2))))

            x2alt = (Tan(deg2rad(a2)) * ((nm2 * mf + 50 - (st2 * mf) / 2 - rad2o * mf) + (rad2o * mf) * Sin(deg2rad(a2))))
            g.DrawLine(pduenn2, CInt(x0 + (Spaltmass * mf) / 2 + ox + x2alt * Cos(deg2rad(a2))), CInt(y0 + (dymass * mf) - (Dickemass2 * mf) / 2 + ((nm2 * mf - (st2 * mf) / 2 - rad2o * mf) + (rad2o * mf) * Sin(deg2rad(a2))) - ((nm2 * mf - (st2 * mf) / 2 - rad2o * mf) + (rad2o * mf) * Sin(deg2rad(a2)) + 50) * Cos(deg2rad(a2))), CInt(x0 - 8 * Cos(deg2rad(a2)) + (Spaltmass * mf) / 2 + ox + x2alt * Cos(deg2rad(a2))), CInt(y0 + dymass * mf - 8 * Sin(deg2rad(a2)) - (Dickemass2 * mf) / 2 + ((nm2 * mf - (st2 * mf) / 2 - rad2o * mf) + (rad2o * mf) * Sin(deg2rad(a2))) - ((nm2 * mf - (st2 * mf) / 2 - rad2o * mf) + (rad2o * mf) * Sin(deg2rad(a2)) + 50) * Cos(deg2rad(a2))))

            x2alt = Tan(deg2rad(a2 / 2)) * ((nm2 * mf + 50 - (st2 * mf) / 2 - rad2o * mf) + (rad2o * mf) * Sin(deg2rad(a2 / 2)))
            g.DrawString(a2 & " °", unmbfont, textfarbe, CInt(x0 + (Spaltmass * mf) / 2 - 10 + ox + x2alt * Cos(deg2rad(a2 / 2))), CInt(y0 + (dymass * mf) - (Dickemass2 * mf) / 2 - 13 + ((nm2 * mf - (st2 * mf) / 2 - rad2o * mf) + (rad2o * mf) * Sin(deg2rad(a2 / 2))) - ((nm2 * mf - (st2 * mf) / 2 - rad2o * mf) + (rad2o * mf) * Sin(deg2rad(a2 / 2)) + 53) * Cos(deg2rad(a2 / 2))))


        End If
        ' Plate 2's lower angle: the arc starts at 90° and sweeps −b2 to the right.
        If b2 > 0 And ((Nahtart2 = "DU" Or Nahtart2 = "X")) And Nahtparameter(29) = False Then

            Dim ox As Decimal = (rad2u * mf) * Cos(deg2rad(b2))
            Dim vorr1 As Decimal = Tan(deg2rad(b2)) * (((Dickemass2 * mf) - nm2 * mf - st2 * mf / 2 - rad2u * mf) + (rad2u * mf) * Sin(deg2rad(b2)))
            Dim oy As Decimal = (Dickemass2 * mf - nm2 * mf - st2 * mf / 2 - rad2u * mf) + (rad2u * mf) * Sin(deg2rad(b2))

            ' Hilfslinie unten
            g.DrawArc(pdoll, CSng(x0 + (Spaltmass * mf) / 2 + ox - 50 - oy), CSng(y0 + (dymass * mf) + (Dickemass2 * mf) / 2 - 50 - 2 * oy), CSng(100 + (2 * oy)), CSng(100 + (2 * oy)), 90, CSng(-1 * b2))


            g.DrawLine(pdoll, CSng(x0 + (Spaltmass * mf) / 2 + ox), CSng(y0 + (dymass * mf) + (Dickemass2 * mf) / 2 + 10), CSng(x0 + (Spaltmass * mf) / 2 + ox), CSng(y0 + (dymass * mf) + (Dickemass2 * mf) / 2 + 50 + 3))
            vorr1 = (Tan(deg2rad(b2)) * ((Dickemass2 * mf) - nm2 * mf - 10 - st2 * mf / 2 - rad2u * mf + rad2u * mf * Sin(deg2rad(b2))))
            g.DrawLine(pduenn2, CSng(x0 + (Spaltmass * mf) / 2 + ox), CSng(y0 + (dymass * mf) + (Dickemass2 * mf) / 2 + 50), CSng((x0 + (Spaltmass * mf) / 2 + ox + 2)), CSng(y0 + (dymass * mf) + (Dickemass2 * mf) / 2 + 50))


            Dim x2alt As Decimal = (Tan(deg2rad(b2)) * ((Dickemass2 * mf) - nm2 * mf + 50 + 3 - st2 * mf / 2 - rad2u * mf + rad2u * mf * Sin(deg2rad(b2))))
            Dim x1alt As Decimal = (Tan(deg2rad(b2)) * ((Dickemass2 * mf) - nm2 * mf + 10 - st2 * mf / 2 - rad2u * mf + rad2u * mf * Sin(deg2rad(b2))))
            g.DrawLine(pdoll, CInt(x0 + (Spaltmass * mf) / 2 + ox + x1alt), CSng(y0 + (dymass * mf) + (Dickemass2 * mf) / 2 + 10), CInt(x0 + (Spaltmass * mf) / 2 + ox + x2alt * Cos(deg2rad(b2))), CInt(y0 + (dymass * mf) + (Dickemass2 * mf) / 2 - ((Dickemass2 * mf - nm2 * mf - st2 * mf / 2 - rad2u * mf) + (rad2u * mf) * Sin(deg2rad(b2))) + ((Dickemass2 * mf - nm2 * mf - st2 * mf / 2 - rad2u * mf) + (rad2u * mf) * Sin(deg2rad(b2)) + 53) * Cos(deg2rad(b2))))

            x2alt = (Tan(deg2rad(b2)) * ((Dickemass2 * mf) - nm2 * mf + 50 - st2 * mf / 2 - rad2u * mf + rad2u * mf * Sin(deg2rad(b2))))
            g.DrawLine(pduenn2, CInt(x0 + (Spaltmass * mf) / 2 + ox + x2alt * Cos(deg2rad(b2))), CInt(y0 + (dymass * mf) + (Dickemass2 * mf) / 2 - ((Dickemass2 * mf - nm2 * mf - st2 * mf / 2 - rad2u * mf) + (rad2u * mf) * Sin(deg2rad(b2))) + ((Dickemass2 * mf - nm2 * mf - st2 * mf / 2 - rad2u * mf) + (rad2u * mf) * Sin(deg2rad(b2)) + 50) * Cos(deg2rad(b2))), CInt(x0 - 8 * Cos(deg2rad(b2)) + (Spaltmass * mf) / 2 + ox + x2alt * Cos(deg2rad(b2))), CInt(y0 + dymass * mf + 8 * Sin(deg2rad(b2)) + (Dickemass2 * mf) / 2 - ((Dickemass2 * mf - nm2 * mf - st2 * mf / 2 - rad2u * mf) + (rad2u * mf) * Sin(deg2rad(b2))) + ((Dickemass2 * mf - nm2 * mf - st2 * mf / 2 - rad2u * mf) + (rad2u * mf) * Sin(deg2rad(b2)) + 50) * Cos(deg2rad(b2))))

            x2alt = Tan(deg2rad(b2 / 2)) * ((nm2 * mf + 50 - (st2 * mf) / 2 - rad2u * mf) + (rad2u * mf) * Sin(deg2rad(b2 / 2)))
            g.DrawString(b2 & " °", unmbfont, textfarbe, CInt(x0 + (Spaltmass * mf) / 2 - 10 + ox + x2alt * Cos(deg2rad(b2 / 2))), CInt(y0 + dymass * mf + (Dickemass2 * mf) / 2 - 20 - ((Dickemass2 * mf - nm2 * mf - st2 * mf / 2 - rad2u * mf) + (rad2u * mf) * Sin(deg2rad(b2 / 2))) + ((Dickemass2 * mf - nm2 * mf - st2 * mf / 2 - rad2u * mf) + (rad2u * mf) * Sin(deg2rad(b2 / 2)) + 53) * Cos(deg2rad(b2 / 2))))


        End If

        ' Maß nach unten ausbringen
        If dymass <> 0 And Nahtparameter(29) = False Then
            ' When plate 2 is offset, its own chain centreline is drawn at y0 + dymass·mf, and the
            ' offset is dimensioned 75 units right of the gap edge.
            g.DrawLine(pMitte, x0 - 20, y0 + dymass * mf, x0 + (Spaltmass * mf) / 2 + 150, y0 + dymass * mf)

            g.DrawLine(pdoll, CSng(x0 + (Spaltmass * mf) / 2 + 75), CSng(y0), CSng(x0 + (Spaltmass * mf) / 2 + 75), CSng(y0 + (dymass * mf)))

            g.DrawLine(pduenn2, CSng(x0 + (Spaltmass * mf) / 2 + 75), CSng(y0), CSng(x0 + (Spaltmass * mf) / 2 + 75), CSng(y0 - 20))
            g.DrawLine(pduenn2, CSng(x0 + (Spaltmass * mf) / 2 + 75), CSng(y0 + (dymass * mf)), CSng(x0 + (Spaltmass * mf) / 2 + 75), CSng(y0 + (dymass * mf) + 20))
            ' The dymass label sits just above y0 beside the dimension line.
            g.DrawString(dymass, unmbfont, textfarbe, CSng(x0 + (Spaltmass * mf) / 2 + 75), CSng(y0 - 10), topformat)
        End If

        ' Rückstellen der Transformation
        matrix.Scale(1 / Nahtparameter(30), 1 / Nahtparameter(30))
        ' Prepending the inverse scale and appending the inverse rotation cancel both earlier
        ' steps. g therefore ends with an identity transform, up to rounding, whatever it carried
        ' on entry.
        matrix.RotateAt(-1 * alf, rotationpoint, Drawing2D.MatrixOrder.Append)
        g.Transform = matrix
        ' Each pen, font, cap, path and matrix made in this call is disposed here; the brush and
        ' string formats are fields and remain for later calls.
        unmbfont.Dispose()
        nummerfont.Dispose()
        p.Dispose()
        pduenn.Dispose()
        pduenn2.Dispose()
        pdoll.Dispose()
        pZugabe.Dispose()
        pMitte.Dispose()
        C_Arrow.Dispose()
        P_Arrow.Dispose()
        matrix.Dispose()
        ' Six entries (indices 0–5); only 0 and 1 are set and the rest stay 0. Values are in
        ' drawing units before scale and rotation.
        Dim Beschriftungshoehe(5) As Decimal

        ' For X and DU, entry 0 is the root-face centre height; otherwise it is plate 1's bottom
        ' surface. Example: y0 100, thickness 10, mf 5, nm1 3 for X give 100 − 25 + 15 = 90.
        If Nahtart1 = "X" Or Nahtart1 = "DU" Then
            Beschriftungshoehe(0) = y0 - (Dickemass1 * mf) / 2 + nm1 * mf
        Else
            Beschriftungshoehe(0) = y0 + (Dickemass1 * mf) / 2
        End If
        ' Entry 1 is fixed at 400 for every joint.
        Beschriftungshoehe(1) = 400

        Return Beschriftungshoehe
    End Function

    ''' <summary>
    ''' The untyped parameter and result travel as Object, and Decimal or Single input times Math.PI
    ''' yields a Double. Example: 30 gives about 0.5236.
    ''' </summary>
    Public Function deg2rad(ByVal winkel) ' Umrechnung Grad in Rad

        winkel = (winkel * Math.PI) / 180
        Return winkel
    End Function

End Class
