''' <summary>
''' Draws a dimensioned cross-section sketch onto a supplied Graphics, driven entirely by a
''' positional string array: a rectangle labelled 1 and a bevelled profile labelled 2, with their
''' measurements. The drawing method copies the array into fields and builds pens, fonts and an
''' arrowhead cap. It then stacks transforms on g: scale, rotate by alf about the anchor, a further
''' 90 degrees, then 90 - Winkel about a pivot chosen from Nahtart1. Each extra rotation is undone
''' in reverse order after its shapes are drawn, so later lines land back in the earlier frame.
''' deg2rad supplies radians for every trig call, and index 29 being False turns on all dimension
''' drawing.
''' </summary>
Public Class Kehlnaht
    ''' <summary>
    ''' Rotation in degrees applied to the whole sketch about the scaled anchor point.
    ''' </summary>
    Private alf As Single
    ''' <summary>
    ''' Multiplier turning every entered length into drawing units; with mf 10 a thickness of 5 is
    ''' drawn 50 units tall.
    ''' </summary>
    Private mf As Decimal
    ''' <summary>
    ''' x0 and y0 form the anchor point in unscaled drawing units, read from indices 25 and 26;
    ''' every shape is placed relative to it.
    ''' </summary>
    Private x0 As Integer
    Private y0 As Integer
    ''' <summary>
    ''' Reloaded from index 2 on each call, then doubled in place before any later line reads it.
    ''' </summary>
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
    ''' <summary>
    ''' Radii at the upper (o) and lower (u) end of the bevel; zero skips the arc and its leader.
    ''' </summary>
    Private rad1o, rad1u As Decimal
    Private rad2o, rad2u As Decimal
    ''' <summary>
    ''' st1 is the height of the vertical root face; nm1 is where its centre sits below the top
    ''' surface, and it is recomputed for Y and U.
    ''' </summary>
    Private st1, nm1, st2, nm2 As Decimal
    Private textfarbe As New SolidBrush(Color.Black)
    Private Nahtart1, Nahtart2 As String
    ''' <summary>
    ''' The three formats are fields but are reset on every call, so their settings never depend on
    ''' an earlier call.
    ''' </summary>
    Private centerformat As New StringFormat
    Private topformat As New StringFormat
    Private leftformat As New StringFormat
    Private Winkel As Decimal
    Private Ausrichtung As Integer
    Private I_Art As Integer
    Private alinks As Decimal
    Private arechts As Decimal
    ''' <summary>
    ''' Needs an array of at least 40 entries; only some indices are read, and each CType throws if
    ''' its string does not convert. Every field is overwritten here, so an instance keeps nothing
    ''' between calls except the reconfigured formats. The function has no declared type and returns
    ''' an Object holding a Decimal array.
    ''' </summary>
    Public Function Kehlnaht(ByVal Nahtparameter() As String, ByVal g As Graphics)
        Dickemass1 = CType(Nahtparameter(0), Decimal)
        Dickemass2 = CType(Nahtparameter(1), Decimal)
        Spaltmass = CType(Nahtparameter(2), Decimal)
        st1 = CType(Nahtparameter(3), Decimal)
        st2 = CType(Nahtparameter(21), Decimal)
        nuh = CType(Nahtparameter(4), Decimal)
        ndh = CType(Nahtparameter(5), Decimal)
        nm1 = CType(Nahtparameter(6), Decimal)
        nm2 = CType(Nahtparameter(7), Decimal)
        a1 = CType(Nahtparameter(8), Decimal)
        b1 = CType(Nahtparameter(9), Decimal)
        a2 = CType(Nahtparameter(10), Decimal)
        b2 = CType(Nahtparameter(11), Decimal)
        rad1o = CType(Nahtparameter(12), Decimal)
        rad1u = CType(Nahtparameter(13), Decimal)
        rad2o = CType(Nahtparameter(14), Decimal)
        rad2u = CType(Nahtparameter(15), Decimal)
        nbo = CType(Nahtparameter(16), Decimal)
        nbu = CType(Nahtparameter(17), Decimal)
        dymass = CType(Nahtparameter(18), Decimal)
        alf = CType(Nahtparameter(19), Single)
        mf = CType(Nahtparameter(20), Decimal)
        x0 = CType(Nahtparameter(25), Integer)
        y0 = CType(Nahtparameter(26), Integer)
        Nahtart1 = Nahtparameter(27)
        Nahtart2 = Nahtparameter(28)
        Winkel = CType(Nahtparameter(31), Decimal)
        Ausrichtung = CType(Nahtparameter(32), Integer)
        dxmass = CType(Nahtparameter(33), Decimal)
        I_Art = CType(Nahtparameter(34), Integer)
        alinks = CType(Nahtparameter(38), Decimal)
        arechts = CType(Nahtparameter(39), Decimal)

        Dim usedFont As Font = New Font("Arial", 10)
        Dim usedFont2 As Font = New Font("Arial", 18)

        ' An index 24 value of exactly 1 swaps the 10/18 point fonts for 42/74 point ones; the
        ' first pair is disposed so it is not left undisposed.
        If CType(Nahtparameter(24), Double) = 1 Then
            usedFont.Dispose()
            usedFont2.Dispose()
            usedFont = New Font("Arial", 42)
            usedFont2 = New Font("Arial", 74)
        End If

        centerformat.Alignment = StringAlignment.Center
        centerformat.LineAlignment = StringAlignment.Center
        leftformat.Alignment = StringAlignment.Near
        leftformat.LineAlignment = StringAlignment.Center
        topformat.LineAlignment = StringAlignment.Far
        topformat.Alignment = StringAlignment.Near

        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

        Dim sPen As New Pen(Color.Black, 2)
        Dim aPen As New Pen(Color.Black, 1)

        Dim hPen As New Pen(Color.Black, 1)
        Dim dPen As New Pen(Color.Black, 1)
        Dim rPen As New Pen(Color.Red, 0.5)
        rPen.DashPattern = New Single() {1, 3}
        Dim p1Pen As New Pen(Color.Black, 1)
        p1Pen.DashPattern = New Single() {10, 2, 3, 2}


        'Pfeilspitze
        Dim arrPoints() As Point = {New Point(0, 0), New Point(-3, -8), _
                                     New Point(3, -8), New Point(0, 0)}
        Dim arrPath As Drawing2D.GraphicsPath = New Drawing2D.GraphicsPath
        arrPath.AddLines(arrPoints)
        Dim arrCap As Drawing2D.CustomLineCap = New Drawing2D.CustomLineCap(Nothing, arrPath)
        arrCap.BaseInset = 0
        arrCap.WidthScale = 1
        arrCap.StrokeJoin = Drawing2D.LineJoin.Miter


        ' aPen gets arrows at both ends for two-sided dimension lines, while hPen has only a start
        ' arrow, so each hPen segment is drawn starting at the point the arrow should touch.
        aPen.CustomEndCap = arrCap
        aPen.CustomStartCap = arrCap
        hPen.CustomStartCap = arrCap
        ' The anchor is multiplied by the scale from index 30 because RotateAt is appended after
        ' the scale, so the pivot must be in scaled coordinates. For example, x0 100 and scale 2
        ' pivot at 200, which is where the drawn point (100, y) lands.
        Dim origin As New PointF(x0 * Nahtparameter(30), y0 * Nahtparameter(30))
        Dim matrix As New System.Drawing.Drawing2D.Matrix
        matrix.Scale(Nahtparameter(30), Nahtparameter(30))
        matrix.RotateAt(alf, origin, Drawing2D.MatrixOrder.Append)
        g.Transform = matrix

        ' For Y and U, nm1 becomes Dickemass1 - st1/2, so the lower bevel height Dickemass1 - nm1
        ' - st1/2 is zero and only the upper side is bevelled. With thickness 10 and st1 2, nm1
        ' becomes 9. Other kinds reload nm1 from index 6.
        If Nahtart1 = "Y" Or Nahtart1 = "U" Then
            nm1 = Dickemass1 - st1 / 2
        Else
            nm1 = CType(Nahtparameter(6), Decimal)
        End If

        ' Ausrichtung picks where rectangle 1 sits; a value other than 0, 1 or 2 draws no
        ' rectangle and no Dickemass2 dimension.
        Select Case Ausrichtung
            Case 1
                g.DrawRectangle(sPen, x0 - 150, y0, 300, Dickemass2 * mf)
                g.DrawString(1, usedFont2, textfarbe, x0 - 100, y0 + (Dickemass2 * mf) / 2, centerformat)
                If CType(Nahtparameter(29), Boolean) = False Then
                    g.DrawLine(aPen, x0 + 130, y0, x0 + 130, y0 + Dickemass2 * mf)
                    g.DrawString(Dickemass2, usedFont, textfarbe, x0 + 130, y0 + (Dickemass2 * mf) / 2, leftformat)
                End If

            ' The left edge backs off by half of Dickemass1 plus dxmass. With Dickemass1 10, mf 10
            ' and dxmass 0, it starts at x0-50 and the width of 200 ends it at x0+150.
            Case 0
                g.DrawRectangle(sPen, x0 - (Dickemass1 * mf / 2) - (dxmass * mf), y0, 200 + (dxmass * mf), Dickemass2 * mf)
                g.DrawString(1, usedFont2, textfarbe, x0 + 100, y0 + (Dickemass2 * mf) / 2, centerformat)
                If CType(Nahtparameter(29), Boolean) = False Then
                    g.DrawLine(aPen, x0 + 130, y0, x0 + 130, y0 + Dickemass2 * mf)
                    g.DrawString(Dickemass2, usedFont, textfarbe, x0 + 130, y0 + (Dickemass2 * mf) / 2, leftformat)
                End If

            Case 2
                ' The width ends the rectangle at x0 + Dickemass1*mf/2 - dxmass*mf, measured from
                ' a fixed left edge at x0-150.
                g.DrawRectangle(sPen, x0 - 150, y0, 150 + (Dickemass1 * mf / 2) - (dxmass * mf), Dickemass2 * mf)
                g.DrawString(1, usedFont2, textfarbe, x0 - 100, y0 + (Dickemass2 * mf) / 2, centerformat)
                If CType(Nahtparameter(29), Boolean) = False Then
                    g.DrawLine(aPen, x0 - 130, y0, x0 - 130, y0 + (Dickemass2 * mf))
                    g.DrawString(Dickemass2, usedFont, textfarbe, x0 - 130, y0 + (Dickemass2 * mf) / 2, leftformat)
                End If

        End Select


        Dim pt, pt1, pt2, pt3 As Point
        'Maßlinien
        If alinks > 0 And CType(Nahtparameter(29), Boolean) = False Then
            'Maßlinie oben

            pt1 = New Point(CType(x0 - 20 - Dickemass2 * mf / 2, Integer), y0 - 20)

            ' The leader runs from a point 20 off the corner, 40 up and 40 to the left, then 40
            ' further left. The arrow from hPen's start cap sits at pt1, and the text "a" plus the
            ' value is placed just above the bend.
            pt.X = pt1.X - 40
            pt.Y = pt1.Y - 40
            pt2 = pt
            pt2.X = pt2.X - 40
            g.DrawLine(hPen, pt1, pt)
            g.DrawLine(dPen, pt, pt2)
            pt3.X = pt.X - 15
            pt3.Y = pt.Y - 7
            g.DrawString("a" & alinks, usedFont, textfarbe, pt3, leftformat)
        End If
        If arechts > 0 And CType(Nahtparameter(29), Boolean) = False Then
            'Maßlinie oben

            pt1 = New Point(CType(x0 + 20 + Dickemass2 * mf / 2, Integer), y0 - 20)

            ' The same leader as the left one, mirrored to the right, with its label starting
            ' exactly at the bend.
            pt.X = pt1.X + 40
            pt.Y = pt1.Y - 40
            pt2 = pt
            pt2.X = pt2.X + 40
            g.DrawLine(hPen, pt1, pt)
            g.DrawLine(dPen, pt, pt2)
            pt3.X = pt.X
            pt3.Y = pt.Y - 7
            g.DrawString("a" & arechts, usedFont, textfarbe, pt3, leftformat)
        End If

        If Nahtart1 <> "" And CType(Nahtparameter(29), Boolean) = False Then
            ' The arc has radius 100 and is centred on the anchor. It starts at 360 - Winkel,
            ' above the horizontal on screen, and sweeps back to 0; Winkel 60 gives an arc from
            ' 300 to 360 degrees.
            g.DrawArc(dPen, x0 - 100, y0 - 100, 200, 200, 360 - Winkel, Winkel)
            ' A 1-unit segment exists only to place hPen's start arrow at the arc's horizontal
            ' end.
            g.DrawLine(hPen, x0 + 100, y0, x0 + 100, y0 - 1)
            ' The start point is the arc's other end, at angle Winkel. The 5-unit step along (sin,
            ' cos) is tangent to the circle, so the arrowhead lies along the arc.
            g.DrawLine(hPen, CType(x0 + 100 * Math.Cos(deg2rad(Winkel)), Single), CType(y0 - 100 * Math.Sin(deg2rad(Winkel)), Single), CType(x0 + 100 * Math.Cos(deg2rad(Winkel)) + 5 * Math.Sin(deg2rad(Winkel)), Single), CType(y0 - 100 * Math.Sin(deg2rad(Winkel)) + 5 * Math.Cos(deg2rad(Winkel)), Single))
            ' The label sits on the bisector at Winkel/2, 100 units out.
            g.DrawString(Winkel & "°", usedFont, textfarbe, x0 + 100 * Math.Cos(deg2rad(Winkel / 2)), y0 - 100 * Math.Sin(deg2rad(Winkel / 2)), topformat)
        End If
        ' This extra 90 degree turn about the same origin rotates the bevelled profile relative to
        ' rectangle 1; it is undone by the -90 turn after the profile is drawn.
        matrix.RotateAt(90, origin, Drawing2D.MatrixOrder.Append)
        g.Transform = matrix

        Spaltmass = Spaltmass * 2
        If Spaltmass <> 0 And CType(Nahtparameter(29), Boolean) = False Then
            ' The field is doubled just above, so Spaltmass * mf / 2 below spans the full entered gap.
            ' For example, gap 2 and mf 10 give Spaltmass 4 and a 20 unit offset, and the label
            ' divides by 2 again to print 2. The doubling happens on every call, and every later
            ' line reads the changed field. Each call
            ' reloads it from index 2, so it does not grow across calls.
            'Spaltmaß
            g.DrawLine(dPen, x0 - Spaltmass * mf / 2, y0 + ((mf * Dickemass1) / 2) + 5, x0 - Spaltmass * mf / 2, y0 + ((mf * Dickemass1) / 2) + (dymass * mf) + 40)
            g.DrawLine(dPen, x0, y0 + ((mf * Dickemass1) / 2) + 5, x0, y0 + ((mf * Dickemass1) / 2) + (dymass * mf) + 40)
            g.DrawLine(dPen, x0 - Spaltmass * mf / 2, y0 + ((mf * Dickemass1) / 2) + (dymass * mf) + 37, x0, y0 + ((mf * Dickemass1) / 2) + (dymass * mf) + 37)

            g.DrawLine(hPen, x0 - Spaltmass * mf / 2, y0 + ((mf * Dickemass1) / 2) + (dymass * mf) + 37, x0 - Spaltmass * mf / 2 - 10, y0 + ((mf * Dickemass1) / 2) + (dymass * mf) + 37)
            g.DrawLine(hPen, x0, y0 + ((mf * Dickemass1) / 2) + (dymass * mf) + 37, x0 + 20, y0 + ((mf * Dickemass1) / 2) + (dymass * mf) + 37)
            g.DrawString(Spaltmass / 2, usedFont, textfarbe, x0 + 10, y0 + ((mf * Dickemass1) / 2) + (dymass * mf) + 37, topformat)
        End If
        If Winkel < 90 And Nahtart1 = "I" Then

            Dim rotateCenter As PointF
            rotateCenter = origin
            rotateCenter.X = origin.X + (Nahtparameter(30) * Dickemass1 * mf / 2)


            matrix.RotateAt(90 - Winkel, rotateCenter, Drawing2D.MatrixOrder.Append)
            g.Transform = matrix
        ElseIf Winkel > 90 And Nahtart1 = "I" Then

            Dim rotateCenter As PointF
            rotateCenter = origin
            rotateCenter.X = origin.X - (Nahtparameter(30) * Dickemass1 * mf / 2)


            matrix.RotateAt(90 - Winkel, rotateCenter, Drawing2D.MatrixOrder.Append)
            g.Transform = matrix


        ElseIf Nahtart1 = "Y" Or Nahtart1 = "U" Then
            Dim rotateCenter As PointF
            rotateCenter = origin
            rotateCenter.X = origin.X - (Nahtparameter(30) * Dickemass1 * mf / 2)


            matrix.RotateAt(90 - Winkel, rotateCenter, Drawing2D.MatrixOrder.Append)
            g.Transform = matrix
        Else


            matrix.RotateAt(90 - Winkel, origin, Drawing2D.MatrixOrder.Append)
            g.Transform = matrix
        End If


        If Nahtart1 <> "" Then
            Dim pt4 As Point
            ' The dash-dot axis runs through y0 across the profile, from 150 left of x0 to 150
            ' right of it.
            g.DrawLine(p1Pen, x0 - 150, CType(y0, Single), CType(x0 + Spaltmass + 150, Single), CType(y0, Single))

            'Quer
            pt = New Point(x0 - 150, y0 - (Dickemass1 / 2 * mf))


            Dim dx As Decimal = (rad1o * mf) * Math.Cos(deg2rad(a1))
            Dim dy As Decimal = Math.Tan(deg2rad(a1)) * ((nm1 * mf) - (st1) * mf / 2 - (rad1o * mf) + (rad1o * mf * Math.Sin(deg2rad(a1))))
            pt2 = New Point(x0 - Spaltmass * mf / 2 - dx - dy, y0 - (Dickemass1 / 2 * mf))
            g.DrawLine(sPen, pt, pt2)
            pt = New Point(x0 - 150, y0 + (mf * Dickemass1) / 2)
            ' The lower edge uses b1, rad1u and the height left below the root face, Dickemass1 -
            ' nm1 - st1/2. That height is zero for Y and U, so pt4 falls at x0 minus the gap and
            ' dx.
            dx = (rad1u * mf) * Math.Cos(deg2rad(b1))
            dy = Math.Tan(deg2rad(b1)) * ((mf * Dickemass1) - (nm1 * mf) - (st1) * mf / 2 - (rad1u * mf) + (rad1u * mf * Math.Sin(deg2rad(b1))))
            pt4 = New Point(x0 - Spaltmass * mf / 2 - dx - dy, y0 + (Dickemass1 / 2 * mf))
            g.DrawLine(sPen, pt, pt4)
            'Steg
            g.DrawLine(sPen, x0 - Spaltmass * mf / 2, y0 - ((mf * Dickemass1) / 2) - (st1 * mf / 2) + (nm1 * mf), x0 - Spaltmass * mf / 2, y0 + ((Dickemass1 * mf) / 2) + (st1 * mf / 2) - (Dickemass1 * mf) + (nm1 * mf))
            ' This bevel line runs from pt2 down to the top of the root face, lifted by the radius
            ' step; in the example it runs from (x0-80, y0-50) to (x0, y0+30), a 45 degree slope.
            pt = New Point(x0 - Spaltmass * mf / 2 - (rad1o * mf * Math.Cos(deg2rad(a1))), y0 - (Dickemass1 / 2 * mf) + (nm1 * mf) - (st1 * mf / 2) - (rad1o * mf) + (rad1o * mf * Math.Sin(deg2rad(a1))))
            g.DrawLine(sPen, pt2, pt)
            pt = New Point(x0 - Spaltmass * mf / 2 - (rad1u * mf * Math.Cos(deg2rad(b1))), y0 + ((Dickemass1 / 2) * mf) - (Dickemass1 * mf) + (nm1 * mf) + (st1 * mf / 2) + (rad1u * mf) - (rad1u * mf * Math.Sin(deg2rad(b1))))
            g.DrawLine(sPen, pt, pt4)

            'Radien
            If rad1o > 0 Then
                ' The circle centre sits rad1o above the root-face top at the gap line. The arc
                ' starts at 90 degrees (straight down) and sweeps 90 - a1 toward the bevel, so a1
                ' 45 draws a 45 degree fillet.
                g.DrawArc(sPen, x0 - Spaltmass * mf / 2 - (rad1o * mf), y0 - ((mf * Dickemass1) / 2) - (st1 * mf / 2) + (nm1 * mf) - (2 * rad1o * mf), 2 * rad1o * mf, 2 * rad1o * mf, 90, 90 - a1)
            End If
            If rad1u > 0 Then
                ' The mirror image for the lower radius: the centre lies below the root-face
                ' bottom, and the arc starts at 180 + b1 and sweeps up to 270.
                g.DrawArc(sPen, x0 - Spaltmass * mf / 2 - (rad1u * mf), y0 + ((Dickemass1 / 2) * mf) - (Dickemass1 * mf) + (nm1 * mf) + (st1 * mf / 2), 2 * rad1u * mf, 2 * rad1u * mf, 180 + b1, 90 - b1)
            End If

            'Maße
            If CType(Nahtparameter(29), Boolean) = False Then
                g.DrawLine(aPen, x0 - 130, CType(y0 - (Dickemass1 / 2 * mf), Single), x0 - 130, CType(y0 + (Dickemass1 / 2 * mf), Single))
                g.DrawString(Dickemass1, usedFont, textfarbe, x0 - 130, y0, leftformat)


                ' The nm1 depth dimension is shown only for kinds X and DU; for Y and U, nm1 is
                ' derived rather than entered.
                If Nahtart1 = "X" Or Nahtart1 = "DU" Then
                    g.DrawLine(aPen, x0 - 110, CType(y0 - (Dickemass1 / 2 * mf), Single), x0 - 110, CType(y0 - (Dickemass1 / 2 * mf) + (nm1 * mf), Single))
                    g.DrawString(nm1, usedFont, textfarbe, x0 - 110, CType(y0 - (Dickemass1 / 2 * mf) + (nm1 * mf / 2), Single), leftformat)
                End If
            End If

            'Nahtart
            g.DrawString(2, usedFont2, textfarbe, x0 - 150, y0, centerformat)
        End If

        ' This draws the root-face dimension. Two extension lines run from 50 to 5 left of the gap
        ' line at the face's top and bottom, and a vertical dimension line sits 47 left. Two
        ' 10-unit hPen tails put arrowheads on the extension lines from outside.
        If st1 <> 0 And Nahtart1 <> "" And CType(Nahtparameter(29), Boolean) = False Then
            g.DrawLine(dPen, x0 - Spaltmass * mf / 2 - 50, CType(y0 - ((mf * Dickemass1) / 2) + (nm1 * mf) - (st1 / 2 * mf), Single), x0 - Spaltmass * mf / 2 - 5, CType(y0 - ((mf * Dickemass1) / 2) + (nm1 * mf) - (st1 / 2 * mf), Single))
            g.DrawLine(dPen, x0 - Spaltmass * mf / 2 - 50, CType(y0 - ((mf * Dickemass1) / 2) + (nm1 * mf) + (st1 / 2 * mf), Single), x0 - Spaltmass * mf / 2 - 5, CType(y0 - ((mf * Dickemass1) / 2) + (nm1 * mf) + (st1 / 2 * mf), Single))

            g.DrawLine(dPen, x0 - Spaltmass * mf / 2 - 47, CType(y0 - ((mf * Dickemass1) / 2) + (nm1 * mf) - (st1 / 2 * mf), Single), x0 - Spaltmass * mf / 2 - 47, CType(y0 - ((mf * Dickemass1) / 2) + (nm1 * mf) + (st1 / 2 * mf), Single))

            g.DrawLine(hPen, x0 - Spaltmass * mf / 2 - 47, CType(y0 - ((mf * Dickemass1) / 2) + (nm1 * mf) - (st1 / 2 * mf), Single), x0 - Spaltmass * mf / 2 - 47, CType(y0 - ((mf * Dickemass1) / 2) + (nm1 * mf) - (st1 / 2 * mf) - 10, Single))
            g.DrawLine(hPen, x0 - Spaltmass * mf / 2 - 47, CType(y0 - ((mf * Dickemass1) / 2) + (nm1 * mf) + (st1 / 2 * mf), Single), x0 - Spaltmass * mf / 2 - 47, CType(y0 - ((mf * Dickemass1) / 2) + (nm1 * mf) + (st1 / 2 * mf) + 10, Single))
            'Stegdicke
            g.DrawString(st1, usedFont, textfarbe, CType(x0 - Spaltmass * mf / 2 - 45, Single), CType(y0 - ((mf * Dickemass1) / 2) + (nm1 * mf), Single), leftformat)
        End If

        If rad1o > 0 And CType(Nahtparameter(29), Boolean) = False And (Nahtart1 = "DU" Or Nahtart1 = "U") Then
            ' The leader starts on the fillet circle at 45 degrees below-left of its centre, where
            ' hPen's arrow sits, and ends at the centre. The value is printed just above that
            ' point.
            g.DrawLine(hPen, CType(x0 - Spaltmass / 2 * mf - Math.Cos(deg2rad(45)) * rad1o * mf, Integer), CType(y0 - ((mf * Dickemass1) / 2) + (nm1 * mf) - (st1 * mf / 2) - (rad1o * mf) + (rad1o * mf * Math.Sin(deg2rad(45))), Integer), CType(x0 - Spaltmass / 2 * mf, Single), CType(y0 - ((mf * Dickemass1) / 2) + (nm1 * mf) - (st1 * mf / 2) - (rad1o * mf), Single))

            g.DrawString(rad1o, usedFont, textfarbe, x0 - Spaltmass * mf / 2 - Math.Cos(deg2rad(45)) * rad1o * mf, y0 - ((mf * Dickemass1) / 2) + (nm1 * mf) - (st1 * mf / 2) - 10 - (rad1o * mf * Math.Sin(deg2rad(45))))
        End If

        ' The lower-radius leader is drawn only for DU; it uses the same 45 degree construction,
        ' mirrored, with its text placed below.
        If rad1u > 0 And Nahtart1 = "DU" And CType(Nahtparameter(29), Boolean) = False Then
            g.DrawLine(hPen, CType(x0 - Spaltmass / 2 * mf - Math.Cos(deg2rad(45)) * rad1u * mf, Integer), CType(y0 + ((Dickemass1 / 2) * mf) - (Dickemass1 * mf) + (nm1 * mf) + (st1 * mf / 2) + (rad1u * mf) - (rad1u * mf * Math.Sin(deg2rad(45))), Integer), CType(x0 - Spaltmass / 2 * mf, Single), CType(y0 + ((Dickemass1 / 2) * mf) - (Dickemass1 * mf) + (nm1 * mf) + (st1 * mf / 2) + (rad1u * mf), Single))


            g.DrawString(rad1u, usedFont, textfarbe, x0 - Spaltmass * mf / 2 - Math.Cos(deg2rad(45)) * rad1u * mf, y0 + ((Dickemass1 / 2) * mf) - (Dickemass1 * mf) + (nm1 * mf) + (st1 * mf / 2) + 5 + (rad1u * mf * Math.Sin(deg2rad(45))))
        End If

        ' dh is the bevel height, so the arc is centred where the bevel meets the rounded root
        ' (for rad1o 0, the root-face top). Its radius is 50 + dh, reaching 50 above the top
        ' surface. The arc starts straight up at 270 and sweeps -a1 onto the bevel. This is
        ' skipped when I_Art is 1.
        If a1 > 0 And (Nahtart1 = "DU" Or Nahtart1 = "U" Or Nahtart1 = "Y" Or Nahtart1 = "X") And CType(Nahtparameter(29), Boolean) = False And I_Art <> 1 Then

            Dim dx As Decimal = (rad1o * mf) * Math.Cos(deg2rad(a1))
            Dim dy As Decimal = Math.Tan(deg2rad(a1)) * ((nm1 * mf) - (st1) * mf / 2 - (rad1o * mf) + (rad1o * mf * Math.Sin(deg2rad(a1))))
            Dim dh As Decimal = (nm1 * mf) - (st1) * mf / 2 - (rad1o * mf) + (rad1o * mf * Math.Sin(deg2rad(a1)))

            'Winkel
            g.DrawArc(dPen, CType(x0 - Spaltmass * mf / 2 - dx - 50 - dh, Single), y0 - ((mf * Dickemass1) / 2) - 50, CType(100 + (2 * dh), Single), CType(100 + (2 * dh), Single), 270, CType(0 - a1, Single))
            ' A vertical reference line runs from 10 to 53 above the top surface through the arc
            ' centre, giving the angle's zero side.
            g.DrawLine(dPen, CType(x0 - Spaltmass * mf / 2 - dx, Single), CType(y0 - ((mf * Dickemass1) / 2) - 10, Single), CType(x0 - Spaltmass * mf / 2 - dx, Single), CType(y0 - ((mf * Dickemass1) / 2) - 50 - 3, Single))

            'Maße
            dy = Math.Tan(deg2rad(a1)) * ((nm1 * mf) - 10 - (st1) * mf / 2 - (rad1o * mf) + (rad1o * mf * Math.Sin(deg2rad(a1))))
            ' A 2-unit hPen stub places an arrowhead where the arc meets the vertical reference
            ' line.
            g.DrawLine(hPen, x0 - Spaltmass * mf / 2 - dx, y0 - ((mf * Dickemass1) / 2) - 50, CType(x0 - Spaltmass * mf / 2 - dx - 2, Single), CType(y0 - ((mf * Dickemass1) / 2) - 50, Single))

            dy = Math.Tan(deg2rad(a1)) * ((mf * nm1) + 50 + 3 - (st1) * mf / 2 - (rad1o * mf) + (rad1o * mf * Math.Sin(deg2rad(a1))))


            ' The extension line continues the bevel past the surface. Its end lies dh + 53 from
            ' the arc centre along the bevel, because tan(a1)·cos(a1) gives a sin(a1) horizontal
            ' offset. With a1 45 and dh 80, that is 133 units out.
            dh = Math.Tan(deg2rad(a1)) * ((nm1 * mf) + 10 - (st1) * mf / 2 - (rad1o * mf) + (rad1o * mf * Math.Sin(deg2rad(a1))))
            g.DrawLine(dPen, CType(x0 - Spaltmass * mf / 2 - dx - dh, Integer), CType(y0 - ((mf * Dickemass1) / 2) - 10, Single), CType(x0 - Spaltmass * mf / 2 - dx - dy * Math.Cos(deg2rad(a1)), Integer), CType(y0 - ((Dickemass1 * mf) / 2) + ((nm1 * mf) - (st1) * mf / 2 - (rad1o * mf) + (rad1o * mf * Math.Sin(deg2rad(a1)))) - ((nm1 * mf) - (st1) * mf / 2 - (rad1o * mf) + (rad1o * mf * Math.Sin(deg2rad(a1))) + 53) * Math.Cos(deg2rad(a1)), Integer))

            dy = Math.Tan(deg2rad(a1)) * ((nm1 * mf) + 50 - (st1) * mf / 2 - (rad1o * mf) + (rad1o * mf * Math.Sin(deg2rad(a1))))
            ' This is the second arrowhead, at radius dh + 50 on the bevel. The 8-unit stub points
            ' along (cos a1, -sin a1), which is perpendicular to the bevel and therefore tangent
            ' to the arc.
            g.DrawLine(hPen, CType(x0 - Spaltmass * mf / 2 - dx - dy * Math.Cos(deg2rad(a1)), Single), CType(y0 - ((Dickemass1 * mf) / 2) + ((nm1 * mf) - (st1) * mf / 2 - (rad1o * mf) + (rad1o * mf * Math.Sin(deg2rad(a1)))) - ((nm1 * mf) - (st1) * mf / 2 - (rad1o * mf) + (rad1o * mf * Math.Sin(deg2rad(a1))) + 50) * Math.Cos(deg2rad(a1)), Single), CType(x0 + 8 * Math.Cos(deg2rad(a1)) - (Spaltmass * mf / 2) - dx - dy * Math.Cos(deg2rad(a1)), Single), CType(y0 - 8 * Math.Sin(deg2rad(a1)) - ((Dickemass1 * mf) / 2) + ((nm1 * mf) - (st1) * mf / 2 - (rad1o * mf) + (rad1o * mf * Math.Sin(deg2rad(a1)))) - ((nm1 * mf) - (st1) * mf / 2 - (rad1o * mf) + (rad1o * mf * Math.Sin(deg2rad(a1))) + 50) * Math.Cos(deg2rad(a1)), Single))


            dy = Math.Tan(deg2rad(a1 / 2)) * ((nm1 * mf) + 50 - (st1) * mf / 2 - (rad1o * mf) + (rad1o * mf * Math.Sin(deg2rad(a1 / 2))))
            ' The angle text is placed near the arc's bisector at a1/2, just outside the arc, with
            ' the degree sign appended.
            g.DrawString(a1 & " °", usedFont, textfarbe, CType(x0 - Spaltmass * mf / 2 - 10 - dx - dy * Math.Cos(deg2rad(a1 / 2)), Integer), CType(y0 - ((Dickemass1 * mf) / 2) - 13 + ((nm1 * mf) - (st1) * mf / 2 - (rad1o * mf) + (rad1o * mf * Math.Sin(deg2rad(a1 / 2)))) - ((nm1 * mf) - (st1) * mf / 2 - (rad1o * mf) + (rad1o * mf * Math.Sin(deg2rad(a1 / 2))) + 53) * Math.Cos(deg2rad(a1 / 2)), Integer))

        End If

        ' This mirrors the upper angle dimension below the profile for DU and X. The arc centre is
        ' dh above the bottom surface, and it starts straight down at 90 and sweeps +b1. It does
        ' not check I_Art.
        If b1 > 0 And (Nahtart1 = "DU" Or Nahtart1 = "X") And CType(Nahtparameter(29), Boolean) = False Then
            Dim dx As Decimal = (rad1u * mf) * Math.Cos(deg2rad(b1))
            Dim dy As Decimal = Math.Tan(deg2rad(b1)) * ((mf * Dickemass1) - (nm1 * mf) - (st1) * mf / 2 - (rad1u * mf) + (rad1u * mf * Math.Sin(deg2rad(b1))))

            Dim dh As Decimal = ((mf * Dickemass1) - (nm1 * mf) - (st1) * mf / 2 - (rad1u * mf) + (rad1u * mf * Math.Sin(deg2rad(b1))))


            'Winkel 

            g.DrawArc(dPen, CType(x0 - Spaltmass * mf / 2 - dx - 50 - dh, Single), CType(y0 + (Dickemass1 / 2 * mf) - 50 - (2 * dh), Single), CType(100 + (2 * dh), Single), CType(100 + (2 * dh), Single), 90, CType(b1, Single))
            g.DrawLine(dPen, CType(x0 - Spaltmass * mf / 2 - dx, Single), CType(y0 + (Dickemass1 / 2 * mf) + 10, Single), CType(x0 - Spaltmass * mf / 2 - dx, Single), CType(y0 + (Dickemass1 / 2 * mf) + 50 + 3, Single))

            'Maße 
            dy = Math.Tan(deg2rad(b1)) * ((mf * Dickemass1) - (nm1 * mf) - 10 - (st1) * mf / 2 - (rad1u * mf) + (rad1u * mf * Math.Sin(deg2rad(b1))))



            g.DrawLine(hPen, CType(x0 - Spaltmass * mf / 2 - dx, Single), CType(y0 + (Dickemass1 / 2 * mf) + 50, Single), CType(x0 - Spaltmass * mf / 2 - dx - 2, Single), CType(y0 + (Dickemass1 / 2 * mf) + 50, Single))

            dy = Math.Tan(deg2rad(b1)) * ((mf * Dickemass1) - (nm1 * mf) + 50 + 3 - (st1) * mf / 2 - (rad1u * mf) + (rad1u * mf * Math.Sin(deg2rad(b1))))
            dh = Math.Tan(deg2rad(b1)) * ((mf * Dickemass1) - (nm1 * mf) + 10 - (st1) * mf / 2 - (rad1u * mf) + (rad1u * mf * Math.Sin(deg2rad(b1))))

            g.DrawLine(dPen, CType(x0 - Spaltmass * mf / 2 - dx - dh, Integer), CType(y0 + (Dickemass1 / 2 * mf) + 10, Single), CType(x0 - Spaltmass * mf / 2 - dx - dy * Math.Cos(deg2rad(b1)), Integer), CType(y0 + ((Dickemass1 * mf) / 2) - ((Dickemass1 * mf) - (nm1 * mf) - (st1) * mf / 2 - (rad1u * mf) + (rad1u * mf * Math.Sin(deg2rad(b1)))) + ((Dickemass1 * mf) - (nm1 * mf) - (st1) * mf / 2 - (rad1u * mf) + (rad1u * mf * Math.Sin(deg2rad(b1))) + 53) * Math.Cos(deg2rad(b1)), Integer))

            dy = Math.Tan(deg2rad(b1)) * ((mf * Dickemass1) - (nm1 * mf) + 50 - (st1) * mf / 2 - (rad1u * mf) + (rad1u * mf * Math.Sin(deg2rad(b1))))
            g.DrawLine(hPen, CType(x0 - Spaltmass * mf / 2 - dx - dy * Math.Cos(deg2rad(b1)), Single), CType(y0 + ((Dickemass1 * mf) / 2) - ((Dickemass1 * mf) - (nm1 * mf) - (st1) * mf / 2 - (rad1u * mf) + (rad1u * mf * Math.Sin(deg2rad(b1)))) + ((Dickemass1 * mf) - (nm1 * mf) - (st1) * mf / 2 - (rad1u * mf) + (rad1u * mf * Math.Sin(deg2rad(b1))) + 50) * Math.Cos(deg2rad(b1)), Single), CType(x0 + 8 * Math.Cos(deg2rad(b1)) - (Spaltmass * mf / 2) - dx - dy * Math.Cos(deg2rad(b1)), Single), CType(y0 + 8 * Math.Sin(deg2rad(b1)) + ((Dickemass1 * mf) / 2) - ((Dickemass1 * mf) - (nm1 * mf) - (st1) * mf / 2 - (rad1u * mf) + (rad1u * mf * Math.Sin(deg2rad(b1)))) + ((Dickemass1 * mf) - (nm1 * mf) - (st1) * mf / 2 - (rad1u * mf) + (rad1u * mf * Math.Sin(deg2rad(b1))) + 50) * Math.Cos(deg2rad(b1)), Single))


            dy = Math.Tan(deg2rad(b1 / 2)) * ((nm1 * mf) + 50 - (st1) * mf / 2 - (rad1u * mf) + (rad1u * mf * Math.Sin(deg2rad(b1 / 2))))
            g.DrawString(b1 & " °", usedFont, textfarbe, CType(x0 - Spaltmass * mf / 2 - 10 - dx - dy * Math.Cos(deg2rad(b1 / 2)), Integer), CType(y0 + ((Dickemass1 * mf) / 2) - 20 - ((Dickemass1 * mf) - (nm1 * mf) - (st1) * mf / 2 - (rad1u * mf) + (rad1u * mf * Math.Sin(deg2rad(b1 / 2)))) + ((Dickemass1 * mf) - (nm1 * mf) - (st1) * mf / 2 - (rad1u * mf) + (rad1u * mf * Math.Sin(deg2rad(b1 / 2))) + 53) * Math.Cos(deg2rad(b1 / 2)), Integer))

        End If

        ' These rotations reverse the 90 - Winkel tilt, using the same pivot choice as above, so
        ' each pair cancels exactly and the shapes that follow are back in the rotated-by-90
        ' frame.
        If Winkel < 90 And Nahtart1 = "I" Then
            Dim rotateCenter As PointF
            rotateCenter = origin
            rotateCenter.X = origin.X + (Nahtparameter(30) * Dickemass1 * mf / 2)


            matrix.RotateAt(-(90 - Winkel), rotateCenter, Drawing2D.MatrixOrder.Append)
            g.Transform = matrix
        ElseIf Winkel > 90 And Nahtart1 = "I" Then
            Dim rotateCenter As PointF
            rotateCenter = origin
            rotateCenter.X = origin.X - (Nahtparameter(30) * Dickemass1 * mf / 2)


            matrix.RotateAt(-(90 - Winkel), rotateCenter, Drawing2D.MatrixOrder.Append)
            g.Transform = matrix


        ElseIf Nahtart1 = "Y" Or Nahtart1 = "U" Then
            Dim rotateCenter As PointF
            rotateCenter = origin
            rotateCenter.X = origin.X - (Nahtparameter(30) * Dickemass1 * mf / 2)


            matrix.RotateAt(-(90 - Winkel), rotateCenter, Drawing2D.MatrixOrder.Append)
            g.Transform = matrix

        Else


            matrix.RotateAt(-(90 - Winkel), origin, Drawing2D.MatrixOrder.Append)
            g.Transform = matrix
        End If


        'zurückdrehen


        matrix.RotateAt(-90, origin, Drawing2D.MatrixOrder.Append)
        g.Transform = matrix

        ' This draws a second dash-dot line dymass*mf below y0, with a vertical dimension between
        ' the two lines. Arrows come from 20-unit tails outside each end. Spaltmass is still
        ' doubled here, so a gap of 2 with mf 10 moves the dimension 20 further right.
        If dymass <> 0 And CType(Nahtparameter(29), Boolean) = False Then
            g.DrawLine(p1Pen, x0 - 20, CType(y0 + (dymass * mf), Single), CType(x0 + Spaltmass * mf / 2 + 150, Single), CType(y0 + (dymass * mf), Single))
            g.DrawLine(dPen, CType(x0 + Spaltmass * mf / 2 + 75, Single), y0, CType(x0 + Spaltmass * mf / 2 + 75, Single), CType(y0 + (dymass * mf), Single))

            g.DrawLine(hPen, CType(x0 + Spaltmass * mf / 2 + 75, Single), y0, CType(x0 + Spaltmass * mf / 2 + 75, Single), y0 - 20)
            g.DrawLine(hPen, CType(x0 + Spaltmass * mf / 2 + 75, Single), y0 + (dymass * mf), CType(x0 + Spaltmass * mf / 2 + 75, Single), CType(y0 + (dymass * mf) + 20, Single))

            g.DrawString(dymass, usedFont, textfarbe, CType(x0 + Spaltmass * mf / 2 + 75, Single), y0 - 10, topformat)
        End If

        ' Scale here prepends 1/s, cancelling the first scale, and the appended -alf rotation
        ' cancels the alf one. So g is left with an identity transform, whatever transform it held
        ' before this call.
        matrix.Scale(1 / Nahtparameter(30), 1 / Nahtparameter(30))
        matrix.RotateAt(-1 * alf, origin, Drawing2D.MatrixOrder.Append)
        g.Transform = matrix
        usedFont.Dispose()
        usedFont2.Dispose()
        sPen.Dispose()
        aPen.Dispose()
        hPen.Dispose()
        dPen.Dispose()
        rPen.Dispose()
        p1Pen.Dispose()
        arrCap.Dispose()
        arrPath.Dispose()
        matrix.Dispose()

        ' The first entry is the anchor y0 converted to Decimal, the second is the fixed value
        ' 400, and the rest are zero.
        Kehlnaht = New Decimal() {y0, 400, 0, 0, 0, 0}
    End Function
    ''' <summary>
    ''' The untyped parameter and result are late-bound Objects, so Decimal or Single arguments work
    ''' and callers pass the result straight to Math functions. For example, 45 gives about 0.7854
    ''' and 180 gives π.
    ''' </summary>
    Public Function deg2rad(ByVal winkel)
        winkel = (winkel * Math.PI) / 180
        deg2rad = winkel
    End Function


End Class
