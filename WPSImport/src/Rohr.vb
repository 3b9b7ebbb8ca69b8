''' <summary>
''' Draws a dimensioned cross-section of a welded joint onto a supplied Graphics: a straight plate
''' 1, a bevelled plate 2 set at the joint angle Winkel, and dimensions for thickness, gap, root
''' face, bevel angles, offset and joint angle. Rohr copies its inputs from a string array into
''' fields by fixed index, then builds one Matrix and keeps appending rotations about the same
''' pivot, drawing each part in the frame it needs: plate 1 first, the gap after a further 90°,
''' plate 2 after 90 - Winkel more, and the offset and joint-angle arc after turning back. deg2rad
''' supplies radians for all trigonometry. Index 29 hides every dimension except the joint-angle
''' arc, index 30 is the scale, and index 24 switches to large fonts.
''' </summary>
Public Class Rohr
    ''' <summary>
    ''' Rotation in degrees applied about (x0, y0) to the whole sketch, read from index 19.
    ''' </summary>
    Private alf As Single
    ''' <summary>
    ''' Factor every model length is multiplied by; fixed offsets such as 150, 50 and 10 are added
    ''' unscaled, so they keep their size whatever mf is.
    ''' </summary>
    Private mf As Decimal
    ''' <summary>
    ''' Drawing origin in unscaled coordinates; scaled by index 30, it becomes the pivot of every
    ''' rotation.
    ''' </summary>
    Private x0 As Integer
    Private y0 As Integer
    Private Spaltmass As Decimal
    Private Dickemass1 As Decimal
    Private Dickemass2 As Decimal
    Private dymass As Decimal
    Private dxmass As Decimal
    Private nuh As Decimal
    Private ndh As Decimal
    Private nbo As Decimal
    Private nbu As Decimal
    Private a1 As Decimal
    Private b1 As Decimal
    Private a2 As Decimal
    Private b2 As Decimal
    Private rad1o As Decimal
    Private rad1u As Decimal
    Private rad2o As Decimal
    Private rad2u As Decimal
    ''' <summary>
    ''' Root face length; hypo and anka split half of st1 * mf into X and Y parts along the joint
    ''' angle.
    ''' </summary>
    Private st1 As Decimal
    ''' <summary>
    ''' Depth of the root-face centre below the top surface of plate 2; every bevel point is
    ''' measured from y0 - Dickemass1 * mf / 2 + nm1 * mf.
    ''' </summary>
    Private nm1 As Decimal
    Private st2 As Decimal
    Private nm2 As Decimal
    Private textfarbe As New SolidBrush(Color.Black)
    Private Nahtart1, Nahtart2 As String
    Private centerformat As New StringFormat
    Private topformat As New StringFormat
    Private leftformat As New StringFormat
    Private Winkel As Decimal
    Private Ausrichtung As Integer
    Private I_Art As Integer

    ''' <summary>
    ''' Needs at least 35 entries, because index 34 is read. Each string is converted at runtime to
    ''' the field's type, so a non-numeric entry at a numeric index raises a cast exception before
    ''' anything is drawn.
    ''' </summary>
    Function Rohr(ByVal Nahtparameter() As String, ByVal g As Graphics)

        Dickemass1 = Nahtparameter(0)
        Dickemass2 = Nahtparameter(1)
        Spaltmass = Nahtparameter(2)
        st1 = Nahtparameter(3)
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
        ' Integer fields round the converted value, so x0, y0, Ausrichtung and I_Art lose any
        ' fraction.
        x0 = Nahtparameter(25)
        y0 = Nahtparameter(26)
        Nahtart1 = Nahtparameter(27)
        Nahtart2 = Nahtparameter(28)
        Winkel = Nahtparameter(31)
        Ausrichtung = Nahtparameter(32)
        dxmass = Nahtparameter(33)
        I_Art = Nahtparameter(34)

        ' With index 24 equal to 1, the 10 and 18 point fonts are replaced by 42 and 74 point
        ' fonts, and the first pair is disposed before the swap.
        Dim textfont As New Font("Arial", 10)
        Dim nahtbeizifferfont As New Font("Arial", 18)
        If Nahtparameter(24) = 1 Then
            textfont.Dispose()
            nahtbeizifferfont.Dispose()
            textfont = New Font("Arial", 42)
            nahtbeizifferfont = New Font("Arial", 74)
        End If

        ' centerformat centres the plate digits; leftformat puts text right of a point, centred
        ' vertically; topformat uses Far line alignment, so text sits above its anchor.
        centerformat.Alignment = StringAlignment.Center
        centerformat.LineAlignment = StringAlignment.Center
        leftformat.Alignment = StringAlignment.Near
        leftformat.LineAlignment = StringAlignment.Center
        topformat.LineAlignment = StringAlignment.Far
        topformat.Alignment = StringAlignment.Near

        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        Dim drwpn As New Pen(Color.Black, 2)
        Dim Masspen As New Pen(Color.Black, 1)
        Dim Hilfspen As New Pen(Color.Black, 1)
        Dim Skizzenpen As New Pen(Color.Black, 1)
        Dim Formatpen As New Pen(Color.Red, 0.5)
        Formatpen.DashPattern = {1, 3}
        ' Dash-dot pen for the centre line of plate 2 and the offset line.
        Dim Verdeckt As New Pen(Color.Black, 1)
        Verdeckt.DashPattern = {10, 2, 3, 2}
        ' The arrowhead has its tip at the line end, a base 8 units back and a width of 6.
        ' Masspen carries it at both ends and Hilfspen only at its start, so Hilfspen lines are
        ' drawn outward from the point the arrow must touch.
        Dim apoint() As Point = {New Point(0, 0), New Point(-3, -8), New Point(3, -8), New Point(0, 0)}
        Dim gp As New Drawing2D.GraphicsPath
        gp.AddLines(apoint)
        ' The path is passed as the stroke path, not the fill path, so the arrowhead is drawn as
        ' an outline.
        Dim cc As New Drawing2D.CustomLineCap(Nothing, gp)
        cc.BaseInset = 0
        cc.WidthScale = 1
        cc.StrokeJoin = Drawing2D.LineJoin.Miter
        Masspen.CustomEndCap = cc
        Masspen.CustomStartCap = cc
        Hilfspen.CustomStartCap = cc

        ' RotateAt with Append acts on coordinates that are already scaled, so the pivot must be
        ' scaled too to turn the sketch about the drawing point (x0, y0).
        Dim pivotpoint As New PointF(x0 * Nahtparameter(30), y0 * Nahtparameter(30))
        Dim m As New Drawing2D.Matrix

        m.Scale(Nahtparameter(30), Nahtparameter(30))
        m.RotateAt(alf, pivotpoint, Drawing2D.MatrixOrder.Append)
        g.Transform = m

        ' Plate 1 is a fixed 300 units wide, centred on x0, with its top edge on y0 and a height
        ' of Dickemass2 * mf.
        g.DrawRectangle(drwpn, x0 - 150, y0, 300, Dickemass2 * mf)
        g.DrawString(1, nahtbeizifferfont, textfarbe, x0 - 90, y0 + Dickemass2 * mf / 2, centerformat)
        ' When index 29 converts to False, dimensions are drawn; otherwise only outlines, labels
        ' and the joint-angle arc appear.
        If Nahtparameter(29) = False Then
            g.DrawLine(Masspen, x0 + 130, y0, x0 + 130, y0 + Dickemass2 * mf)
            g.DrawString(Dickemass2, textfont, textfarbe, x0 + 130, y0 + Dickemass2 * mf / 2, leftformat)
        End If

        ' A further 90° turn about the same pivot gives the frame in which the gap is dimensioned.
        m.RotateAt(90, pivotpoint, Drawing2D.MatrixOrder.Append)
        g.Transform = m

        ' This doubles the field in place, so later geometry reads Spaltmass * mf / 2 as the
        ' full gap and the label prints Spaltmass / 2 to show the entered value.
        Spaltmass = Spaltmass * 2
        ' A zero gap skips the whole gap dimension. Its extension lines start 5 units past the
        ' half-thickness and end 40 units past the offset dymass * mf, and the dimension line sits
        ' at 37, just inside their ends.
        If Spaltmass <> 0 And Nahtparameter(29) = False Then
            g.DrawLine(Skizzenpen, x0 - Spaltmass * mf / 2, y0 + mf * Dickemass1 / 2 + 5, x0 - Spaltmass * mf / 2, y0 + mf * Dickemass1 / 2 + dymass * mf + 40)
            g.DrawLine(Skizzenpen, x0, y0 + mf * Dickemass1 / 2 + 5, x0, y0 + mf * Dickemass1 / 2 + dymass * mf + 40)
            g.DrawLine(Skizzenpen, x0 - Spaltmass * mf / 2, y0 + mf * Dickemass1 / 2 + dymass * mf + 37, x0, y0 + mf * Dickemass1 / 2 + dymass * mf + 37)
            g.DrawLine(Hilfspen, x0 - Spaltmass * mf / 2, y0 + mf * Dickemass1 / 2 + dymass * mf + 37, x0 - Spaltmass * mf / 2 - 10, y0 + mf * Dickemass1 / 2 + dymass * mf + 37)
            g.DrawLine(Hilfspen, x0, y0 + mf * Dickemass1 / 2 + dymass * mf + 37, x0 + 20, y0 + mf * Dickemass1 / 2 + dymass * mf + 37)
            g.DrawString(Spaltmass / 2, textfont, textfarbe, x0 + 10, y0 + mf * Dickemass1 / 2 + dymass * mf + 37, topformat)
        End If

        ' The frame is now turned alf + 180 - Winkel from unrotated, so plate 2 lies at the joint
        ' angle; at Winkel = 90 it matches the gap frame.
        m.RotateAt(90 - Winkel, pivotpoint, Drawing2D.MatrixOrder.Append)
        g.Transform = m

        ' Overwriting the value read from index 27 fixes the seam type as X for all the code
        ' below.
        Nahtart1 = "X"



        ' Example: st1 = 2, mf = 10, Winkel = 60 gives half-length 10, hypo = 10 · sin 30° = 5 and
        ' anka = 10 · cos 30° ≈ 8.66; at Winkel = 90, hypo = 10 and anka = 0.
        Dim hypo As Decimal = st1 * mf / 2 * Math.Sin(deg2rad(90 - Winkel))
        Dim anka As Decimal = st1 * mf / 2 * Math.Cos(deg2rad(90 - Winkel))

        If Nahtart1 <> "" Then
            'Schrägen Zeichnen
            g.DrawLine(Verdeckt, x0 - 150, y0, x0 + Spaltmass + 150, y0)

            ' abpoint1 and abpoint3 are the top and bottom corners at the far end of plate 2, x0 -
            ' 150.
            Dim abpoint1 As New Point(x0 - 150, y0 - Dickemass1 / 2 * mf)
            Dim abpoint2 As Point
            Dim k1laenge, k1winkel As Decimal
            ' The top bevel edge lies left of the flank end by rad1o * mf · cos a1 plus tan a1
            ' times the flank height. Example: a1 = 30, nm1 = 5, st1 = 2, rad1o = 0, mf = 10 gives
            ' a height of 50 - 10 = 40 and an offset of about 23.1.
            k1laenge = rad1o * mf * Math.Cos(deg2rad(a1))
            k1winkel = Math.Tan(deg2rad(a1)) * (nm1 * mf - (st1 * mf / 2) - rad1o * mf + rad1o * mf * Math.Sin(deg2rad(a1)))
            abpoint2 = New Point(x0 - hypo - Spaltmass * mf / 2 - k1laenge - k1winkel, y0 - Dickemass1 / 2 * mf)
            Dim abpoint3 As New Point(x0 - 150, y0 + mf * Dickemass1 / 2)
            Dim abpoint4 As Point
            ' This mirrors the top bevel for the bottom flank, with its height measured up from
            ' the bottom surface: Dickemass1 * mf - nm1 * mf - st1 * mf / 2, corrected for rad1u.
            k1laenge = rad1u * mf * Math.Cos(deg2rad(b1))
            k1winkel = Math.Tan(deg2rad(b1)) * (Dickemass1 * mf - nm1 * mf - (st1 * mf / 2) - rad1u * mf + rad1u * mf * Math.Sin(deg2rad(b1)))
            abpoint4 = New Point(x0 + hypo - Spaltmass * mf / 2 - k1laenge - k1winkel, y0 + Dickemass1 / 2 * mf)
            Dim abpoint5, abpoint6, abpoint9, abpoint10 As Point
            ' The two ends of the root face: half-length st1 * mf / 2 each side of the root
            ' centre, inclined by hypo and anka.
            abpoint5 = New Point(x0 - Spaltmass * mf / 2 - hypo, y0 - Dickemass1 * mf / 2 - anka + nm1 * mf)
            abpoint6 = New Point(x0 - Spaltmass * mf / 2 + hypo, y0 + Dickemass1 * mf / 2 + anka - Dickemass1 * mf + nm1 * mf)

            ' These are the flank ends where the radius begins; with rad1o or rad1u zero they
            ' coincide with abpoint5 or abpoint6, so the flank meets the root face directly.
            abpoint9 = New Point(x0 - hypo - Spaltmass * mf / 2 - rad1o * mf * Math.Cos(deg2rad(a1)), y0 - Dickemass1 / 2 * mf + nm1 * mf - anka - rad1o * mf + rad1o * mf * Math.Sin(deg2rad(a1)))
            abpoint10 = New Point(x0 + hypo - Spaltmass * mf / 2 - rad1u * mf * Math.Cos(deg2rad(b1)), y0 + Dickemass1 / 2 * mf - Dickemass1 * mf + nm1 * mf + anka + rad1u * mf - rad1u * mf * Math.Sin(deg2rad(b1)))

            Dim fillbrush As New System.Drawing.Drawing2D.HatchBrush(Drawing2D.HatchStyle.Percent30, Color.Black, Color.White)

            Dim abpoint7 As New Point(x0 - 150, y0 - Dickemass1 / 2 * mf + nm1 * mf - anka)
            Dim abpoint8 As New Point(x0 - 150, y0 - Dickemass1 / 2 * mf + nm1 * mf + anka)
            ' The two hatched polygons cover plate 2 above and below the root; the band between
            ' abpoint7 and abpoint8, 2 * anka tall, stays unfilled.
            Dim mypoints() As Point = {abpoint1, abpoint2, abpoint5, abpoint7}
            g.FillPolygon(fillbrush, mypoints)
            mypoints = {abpoint3, abpoint4, abpoint6, abpoint8}
            g.FillPolygon(fillbrush, mypoints)
            fillbrush.Dispose()

            ' Outlines are drawn after the fills so the hatch does not cover them.
            g.DrawLine(drwpn, abpoint1, abpoint2)
            g.DrawLine(drwpn, abpoint3, abpoint4)
            g.DrawLine(drwpn, abpoint5, abpoint6)
            g.DrawLine(drwpn, abpoint2, abpoint9)
            g.DrawLine(drwpn, abpoint10, abpoint4)

            If Nahtparameter(29) = False Then
                g.DrawLine(Masspen, x0 - 130, y0 - Dickemass1 / 2 * mf, x0 - 130, y0 + Dickemass1 / 2 * mf)
                g.DrawString(Dickemass1, textfont, textfarbe, x0 - 130, y0, leftformat)
            End If

            g.DrawString(2, nahtbeizifferfont, textfarbe, x0 - 150, y0, centerformat)
        End If

        ' Thin lines from the plate end to each root-face end bound the unfilled band, and the
        ' root-face dimension below spans it.
        g.DrawLine(Skizzenpen, x0 - 150, y0 - Dickemass1 / 2 * mf + nm1 * mf - anka, x0 - Spaltmass * mf / 2 - hypo, y0 - Dickemass1 / 2 * mf + nm1 * mf - anka)
        g.DrawLine(Skizzenpen, x0 - 150, y0 - Dickemass1 / 2 * mf + nm1 * mf + anka, x0 - Spaltmass * mf / 2 + hypo, y0 - Dickemass1 / 2 * mf + nm1 * mf + anka)

        'Nahtbreite eintragen
        If st1 <> 0 And Nahtart1 <> "" And Nahtparameter(29) = False Then
            g.DrawLine(Masspen, x0 - Spaltmass * mf / 2 - 47, y0 - Dickemass1 / 2 * mf + nm1 * mf - anka, x0 - Spaltmass * mf / 2 - 47, y0 - Dickemass1 / 2 * mf + nm1 * mf + anka)
            g.DrawString(st1, textfont, textfarbe, x0 - Spaltmass * mf / 2 - 45, y0 - Dickemass1 / 2 * mf + nm1 * mf, leftformat)
        End If

        'Gradzahl eintragen
        If a1 > 0 And (Nahtart1 = "DU" Or Nahtart1 = "U" Or Nahtart1 = "Y" Or Nahtart1 = "X") And Nahtparameter(29) = False And I_Art <> 1 Then

            Dim tankl As Decimal = rad1o * mf * Math.Cos(deg2rad(a1))
            Dim tanwink As Decimal = Math.Tan(deg2rad(a1)) * (nm1 * mf - (st1 * mf / 2) - rad1o * mf + rad1o * mf * Math.Sin(deg2rad(a1)))
            Dim aconhoehe As Decimal = nm1 * mf - (st1 * mf / 2) - rad1o * mf + rad1o * mf * Math.Sin(deg2rad(a1))

            g.DrawArc(Skizzenpen, x0 - Spaltmass * mf / 2 - hypo - tankl - 50 - aconhoehe, y0 - Dickemass1 / 2 * mf - 50, 2 * aconhoehe + 100, 2 * aconhoehe + 100, 270, -a1)
            ' A vertical extension line from 10 to 53 units above the top surface, ending 3 units
            ' past the arc.
            g.DrawLine(Skizzenpen, x0 - Spaltmass * mf / 2 - hypo - tankl, y0 - Dickemass1 / 2 * mf - 10, x0 - Spaltmass * mf / 2 - hypo - tankl, y0 - Dickemass1 / 2 * mf - 50 - 3)
            aconhoehe = Math.Tan(deg2rad(a1)) * (nm1 * mf - 10 - (st1 * mf / 2) - rad1o * mf + rad1o * mf * Math.Sin(deg2rad(a1)))
            ' A 2-unit horizontal stub only orients the start cap, leaving an arrow tangent to the
            ' arc at its top.
            g.DrawLine(Hilfspen, x0 - Spaltmass * mf / 2 - hypo - tankl, y0 - Dickemass1 / 2 * mf - 50, x0 - Spaltmass * mf / 2 - hypo - tankl - 2, y0 - Dickemass1 / 2 * mf - 50)
            Dim aconhoehe2 As Decimal = Math.Tan(deg2rad(a1)) * (nm1 * mf + 50 + 3 - (st1 * mf / 2) - rad1o * mf + rad1o * mf * Math.Sin(deg2rad(a1)))

            Dim aconhoehe3 As Decimal = Math.Tan(deg2rad(a1)) * (nm1 * mf + 10 - (st1 * mf / 2) - rad1o * mf + rad1o * mf * Math.Sin(deg2rad(a1)))
            ' The extension line follows the flank from 10 units above the surface out to radius h
            ' + 53; an offset of tan a1 · (h + 53) times cos a1 equals (h + 53) · sin a1.
            g.DrawLine(Skizzenpen, CInt(x0 - hypo - Spaltmass * mf / 2 - tankl - aconhoehe3), y0 - Dickemass1 / 2 * mf - 10, CInt(x0 - hypo - Spaltmass * mf / 2 - tankl - aconhoehe2 * Math.Cos(deg2rad(a1))), CInt(y0 - Dickemass1 * mf / 2 + (nm1 * mf - (st1 * mf / 2) - rad1o * mf + rad1o * mf * Math.Sin(deg2rad(a1))) - ((nm1 * mf - (st1 * mf / 2) - rad1o * mf + rad1o * mf * Math.Sin(deg2rad(a1))) + 53) * Math.Cos(deg2rad(a1))))
            aconhoehe2 = Math.Tan(deg2rad(a1)) * (nm1 * mf + 50 - (st1 * mf / 2) - rad1o * mf + rad1o * mf * Math.Sin(deg2rad(a1)))
            ' The arrow sits at radius h + 50 on the flank line, and its 8-unit stub points along
            ' (cos a1, -sin a1), perpendicular to the flank and so tangent to the arc.
            g.DrawLine(Hilfspen, CInt(x0 - hypo - Spaltmass * mf / 2 - tankl - aconhoehe2 * Math.Cos(deg2rad(a1))), CInt(y0 - Dickemass1 * mf / 2 + (nm1 * mf - (st1 * mf / 2) - rad1o * mf + rad1o * mf * Math.Sin(deg2rad(a1))) - ((nm1 * mf - (st1 * mf / 2) - rad1o * mf + rad1o * mf * Math.Sin(deg2rad(a1))) + 50) * Math.Cos(deg2rad(a1))), CInt(x0 - hypo + 8 * Math.Cos(deg2rad(a1)) - Spaltmass * mf / 2 - tankl - aconhoehe2 * Math.Cos(deg2rad(a1))), CInt(y0 - 8 * Math.Sin(deg2rad(a1)) - Dickemass1 * mf / 2 + (nm1 * mf - (st1 * mf / 2) - rad1o * mf + rad1o * mf * Math.Sin(deg2rad(a1))) - ((nm1 * mf - (st1 * mf / 2) - rad1o * mf + rad1o * mf * Math.Sin(deg2rad(a1))) + 50) * Math.Cos(deg2rad(a1))))
            ' The label is placed near the arc at half the sweep, with a1 / 2 also used inside the
            ' height term, then shifted by a fixed -10 in X and -13 in Y.
            aconhoehe2 = Math.Tan(deg2rad(a1 / 2)) * (nm1 * mf + 50 - (st1 * mf / 2) - rad1o * mf + rad1o * mf * Math.Sin(deg2rad(a1 / 2)))
            g.DrawString(a1 & " °", textfont, textfarbe, CInt(x0 - hypo - Spaltmass * mf / 2 - 10 - tankl - aconhoehe2 * Math.Cos(deg2rad(a1 / 2))), CInt(y0 - Dickemass1 * mf / 2 - 13 + (nm1 * mf - (st1 * mf / 2) - rad1o * mf + rad1o * mf * Math.Sin(deg2rad(a1 / 2))) - ((nm1 * mf - (st1 * mf / 2) - rad1o * mf + rad1o * mf * Math.Sin(deg2rad(a1 / 2))) + 53) * Math.Cos(deg2rad(a1 / 2))))
        End If

        ' This mirrors the top angle below plate 2: the arc is centred h above the bottom surface,
        ' starts straight down at 90° and sweeps +b1. It requires DU or X but does not test I_Art.
        If b1 > 0 And (Nahtart1 = "DU" Or Nahtart1 = "X") And Nahtparameter(29) = False Then

            Dim tankl As Decimal = rad1u * mf * Math.Cos(deg2rad(b1))
            Dim tanwink As Decimal = Math.Tan(deg2rad(b1)) * (Dickemass1 * mf - nm1 * mf - (st1 * mf / 2) - rad1u * mf + rad1u * mf * Math.Sin(deg2rad(b1)))
            Dim aconhoehe As Decimal = Dickemass1 * mf - nm1 * mf - (st1 * mf / 2) - rad1u * mf + rad1u * mf * Math.Sin(deg2rad(b1))
            g.DrawArc(Skizzenpen, x0 + hypo - Spaltmass * mf / 2 - tankl - 50 - aconhoehe, y0 + Dickemass1 * mf / 2 - 50 - 2 * aconhoehe, 2 * aconhoehe + 100, 2 * aconhoehe + 100, 90, b1)
            g.DrawLine(Skizzenpen, x0 + hypo - Spaltmass * mf / 2 - tankl, y0 + Dickemass1 / 2 * mf + 10, x0 + hypo - Spaltmass * mf / 2 - tankl, y0 + Dickemass1 / 2 * mf + 50 + 3)
            Dim aconhoehe2 As Decimal = Math.Tan(deg2rad(b1)) * (Dickemass1 * mf - nm1 * mf - 10 - (st1 * mf / 2) - rad1u * mf + rad1u * mf * Math.Sin(deg2rad(b1)))

            g.DrawLine(Hilfspen, x0 + hypo - Spaltmass * mf / 2 - tankl, y0 + Dickemass1 / 2 * mf + 50, x0 + hypo - Spaltmass * mf / 2 - tankl - 2, y0 + Dickemass1 / 2 * mf + 50)
            Dim aconhoehe3 As Decimal = Math.Tan(deg2rad(b1)) * (Dickemass1 * mf - nm1 * mf + 50 + 3 - (st1 * mf / 2) - rad1u * mf + rad1u * mf * Math.Sin(deg2rad(b1)))
            Dim aconhoehe4 As Decimal = Math.Tan(deg2rad(b1)) * (Dickemass1 * mf - nm1 * mf + 10 - (st1 * mf / 2) - rad1u * mf + rad1u * mf * Math.Sin(deg2rad(b1)))
            g.DrawLine(Skizzenpen, CInt(x0 + hypo - Spaltmass * mf / 2 - tankl - aconhoehe4), y0 + Dickemass1 / 2 * mf + 10, CInt(x0 + hypo - Spaltmass * mf / 2 - tankl - aconhoehe3 * Math.Cos(deg2rad(b1))), CInt(y0 + Dickemass1 * mf / 2 - (Dickemass1 * mf - nm1 * mf - (st1 * mf / 2) - rad1u * mf + rad1u * mf * Math.Sin(deg2rad(b1))) + ((Dickemass1 * mf - nm1 * mf - (st1 * mf / 2) - rad1u * mf + rad1u * mf * Math.Sin(deg2rad(b1))) + 53) * Math.Cos(deg2rad(b1))))
            aconhoehe3 = Math.Tan(deg2rad(b1)) * (Dickemass1 * mf - nm1 * mf + 50 - (st1 * mf / 2) - rad1u * mf + rad1u * mf * Math.Sin(deg2rad(b1)))
            g.DrawLine(Hilfspen, CInt(x0 + hypo - Spaltmass * mf / 2 - tankl - aconhoehe3 * Math.Cos(deg2rad(b1))), CInt(y0 + Dickemass1 * mf / 2 - (Dickemass1 * mf - nm1 * mf - (st1 * mf / 2) - rad1u * mf + rad1u * mf * Math.Sin(deg2rad(b1))) + ((Dickemass1 * mf - nm1 * mf - (st1 * mf / 2) - rad1u * mf + rad1u * mf * Math.Sin(deg2rad(b1))) + 50) * Math.Cos(deg2rad(b1))), CInt(x0 + hypo + 8 * Math.Cos(deg2rad(b1)) - Spaltmass * mf / 2 - tankl - aconhoehe3 * Math.Cos(deg2rad(b1))), CInt(y0 + 8 * Math.Sin(deg2rad(b1)) + Dickemass1 * mf / 2 - (Dickemass1 * mf - nm1 * mf - (st1 * mf / 2) - rad1u * mf + rad1u * mf * Math.Sin(deg2rad(b1))) + ((Dickemass1 * mf - nm1 * mf - (st1 * mf / 2) - rad1u * mf + rad1u * mf * Math.Sin(deg2rad(b1))) + 50) * Math.Cos(deg2rad(b1))))
            aconhoehe3 = Math.Tan(deg2rad(b1 / 2)) * (nm1 * mf + 50 - (st1 * mf / 2) - rad1u * mf + rad1u * mf * Math.Sin(deg2rad(b1 / 2)))
            g.DrawString(b1 & " °", textfont, textfarbe, CInt(x0 + hypo - Spaltmass * mf / 2 - 10 - tankl - aconhoehe3 * Math.Cos(deg2rad(b1 / 2))), CInt(y0 + Dickemass1 * mf / 2 - 20 - (Dickemass1 * mf - nm1 * mf - (st1 * mf / 2) - rad1u * mf + rad1u * mf * Math.Sin(deg2rad(b1 / 2))) + ((Dickemass1 * mf - nm1 * mf - (st1 * mf / 2) - rad1u * mf + rad1u * mf * Math.Sin(deg2rad(b1 / 2))) + 53) * Math.Cos(deg2rad(b1 / 2))))
        End If

        ' Each branch appends the inverse of the 90 - Winkel turn. The I, Y and U branches pivot
        ' at a point shifted by half the scaled plate thickness in device X, which also moves the
        ' drawing; the X case turns about pivotpoint.
        If Winkel < 90 And Nahtart1 = "I" Then
            'Ausrichten
            Dim r As New PointF(pivotpoint.X, pivotpoint.Y)
            r.X = pivotpoint.X + Nahtparameter(30) * Dickemass1 * mf / 2
            m.RotateAt(-(90 - Winkel), r, Drawing2D.MatrixOrder.Append)
            g.Transform = m
        ElseIf Winkel > 90 And Nahtart1 = "I" Then
            Dim r As New PointF(pivotpoint.X, pivotpoint.Y)
            r.X = pivotpoint.X - Nahtparameter(30) * Dickemass1 * mf / 2
            m.RotateAt(-(90 - Winkel), r, Drawing2D.MatrixOrder.Append)
            g.Transform = m
        ElseIf Nahtart1 = "Y" Or Nahtart1 = "U" Then
            'Ausrichtung
            Dim r As New PointF(pivotpoint.X, pivotpoint.Y)
            r.X = pivotpoint.X - Nahtparameter(30) * Dickemass1 * mf / 2
            m.RotateAt(-(90 - Winkel), r, Drawing2D.MatrixOrder.Append)
            g.Transform = m
        Else
            m.RotateAt(-(90 - Winkel), pivotpoint, Drawing2D.MatrixOrder.Append)
            g.Transform = m
        End If

        ' After the pivot-centred branch, the net rotation is back to alf, the frame plate 1 was
        ' drawn in.
        m.RotateAt(-90, pivotpoint, Drawing2D.MatrixOrder.Append)
        g.Transform = m
        ' A zero offset draws nothing. Otherwise the dimension runs from y0 to y0 + dymass * mf,
        ' 75 units beyond the gap, with arrows on 20-unit outward stubs.
        If dymass <> 0 And Nahtparameter(29) = False Then
            g.DrawLine(Verdeckt, x0 - 20, y0 + dymass * mf, x0 + Spaltmass * mf / 2 + 150, y0 + dymass * mf)
            g.DrawLine(Skizzenpen, x0 + Spaltmass * mf / 2 + 75, y0, x0 + Spaltmass * mf / 2 + 75, y0 + dymass * mf)
            g.DrawLine(Hilfspen, x0 + Spaltmass * mf / 2 + 75, y0, x0 + Spaltmass * mf / 2 + 75, y0 - 20)
            g.DrawLine(Hilfspen, x0 + Spaltmass * mf / 2 + 75, y0 + dymass * mf, x0 + Spaltmass * mf / 2 + 75, y0 + dymass * mf + 20)
            g.DrawString(dymass, textfont, textfarbe, x0 + Spaltmass * mf / 2 + 75, y0 - 10, topformat)
        End If


        ' Joint-angle arc of radius 100 about (x0, y0), from -Winkel to 0 in screen angles.
        ' Example: Winkel = 60 ends the arc at about (x0 + 50, y0 - 86.6) and puts the label near
        ' (x0 + 86.6, y0 - 50).
        g.DrawArc(Skizzenpen, x0 - 100, y0 - 100, 200, 200, 360 - Winkel, Winkel)
        ' A 1-unit upward stub orients the arrow at the 0° end tangent to the arc.
        g.DrawLine(Hilfspen, x0 + 100, y0, x0 + 100, y0 - 1)
        ' A 5-unit stub along (sin Winkel, cos Winkel) is tangent to the arc at its upper end.
        g.DrawLine(Hilfspen, CSng(x0 + 100 * Math.Cos(deg2rad(Winkel))), CSng(y0 - 100 * Math.Sin(deg2rad(Winkel))), CSng(x0 + 100 * Math.Cos(deg2rad(Winkel)) + 5 * Math.Sin(deg2rad(Winkel))), CSng(y0 - 100 * Math.Sin(deg2rad(Winkel)) + 5 * Math.Cos(deg2rad(Winkel))))
        g.DrawString(Winkel & "°", textfont, textfarbe, x0 + 100 * Math.Cos(deg2rad(Winkel / 2)), y0 - 100 * Math.Sin(deg2rad(Winkel / 2)), topformat)


        ' Prepending the inverse scale cancels the first step, and the appended -alf cancels the
        ' remaining rotation, so after pivot-centred turns g gets a transform close to identity
        ' rather than whatever it held before the call.
        m.Scale(1 / Nahtparameter(30), 1 / Nahtparameter(30))
        m.RotateAt(-1 * alf, pivotpoint, Drawing2D.MatrixOrder.Append)
        g.Transform = m
        ' Only the pens, fonts, cap, path and matrix built in this call are disposed; the brush
        ' and string formats are fields and stay with the instance.
        textfont.Dispose()
        nahtbeizifferfont.Dispose()
        drwpn.Dispose()
        Masspen.Dispose()
        Hilfspen.Dispose()
        Skizzenpen.Dispose()
        Formatpen.Dispose()
        Verdeckt.Dispose()
        cc.Dispose()
        gp.Dispose()
        m.Dispose()

        ' The result carries y0 as converted from index 26 and a fixed 400; the remaining four
        ' entries are zero.
        Return New Decimal() {y0, 400, 0, 0, 0, 0}
    End Function

    ''' <summary>
    ''' The untyped parameter makes the arithmetic late-bound and returns a Double boxed as Object;
    ''' for example, 90 gives about 1.5708.
    ''' </summary>
    Function deg2rad(ByVal winkel)
        winkel = (winkel * Math.PI) / 180
        Return winkel
    End Function
End Class
