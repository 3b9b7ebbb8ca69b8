''' <summary>
''' Draws a dimensioned sketch of two plate ends meeting at a corner onto a GDI+ Graphics, taking
''' every measurement from a string array by fixed index. The drawing method copies the parameters
''' into fields and builds fonts, pens and an arrow cap. It then grows one Matrix by appending
''' rotations about a single pivot: first the scale and alf, then -45 degrees for side 1, then
''' Winkel for side 2, and finally rotations that cancel all of them. Each side is drawn as two
''' plate edges, a bevelled end with a root face, optional dimension lines and an angle arc, and
''' deg2rad converts every angle before it reaches Math.Sin, Cos or Tan.
''' </summary>
Public Class Ecknaht
    ''' <summary>
    ''' Rotation in degrees, read from index 19, that applies to the whole sketch and is taken back
    ''' off at the end.
    ''' </summary>
    Dim alf As Single
    ''' <summary>
    ''' Multiplies every length parameter to give drawing units; fixed offsets such as 150, 130, 50
    ''' and 10 are added unscaled.
    ''' </summary>
    Dim mf As Decimal
    Dim x0 As Integer
    Dim y0 As Integer
    Dim Spaltmass As Decimal
    Dim Dickemass1 As Decimal
    Dim Dickemass2 As Decimal
    ''' <summary>
    ''' Holds index 18 while side 1 is drawn, then is replaced by half the thickness difference
    ''' before side 2.
    ''' </summary>
    Dim dymass As Decimal
    Dim nuh As Decimal
    Dim ndh As Decimal
    Dim nbo As Decimal
    Dim nbu As Decimal
    Dim a1 As Decimal
    Dim b1 As Decimal
    Dim a2 As Decimal
    Dim b2 As Decimal
    Dim rad1o As Decimal
    Dim rad1u As Decimal
    Dim rad2o As Decimal
    Dim rad2u As Decimal
    Dim st1 As Decimal
    Dim nm1 As Decimal
    Dim st2 As Decimal
    Dim nm2 As Decimal
    Dim textfarbe As New SolidBrush(Color.Black)
    Dim Nahtart1 As String
    Dim Nahtart2 As String
    ''' <summary>
    ''' Alignments are set again on every call: topformat puts text above its anchor (LineAlignment
    ''' Far), and leftformat starts text at the anchor and centres it vertically.
    ''' </summary>
    Dim centerformat As New StringFormat
    Dim topformat As New StringFormat
    Dim leftformat As New StringFormat
    Dim dx1 As Decimal
    Dim dx2 As Decimal
    Dim Winkel As Decimal
    ''' <summary>
    ''' Reads indices up to 36, so the array needs at least 37 entries, and each numeric entry
    ''' passes through CType, so a missing or non-numeric entry throws before anything is drawn.
    ''' Whenever index 29 compares equal to False, dimension lines, extension lines and angle arcs
    ''' are drawn; otherwise only outlines and seam numbers appear. Index 30 scales the whole
    ''' sketch.
    ''' </summary>
    Public Function Ecknaht(ByVal Nahtparameter() As String, ByVal g As System.Drawing.Graphics)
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
        ' An empty Nahtart skips that side entirely; the values Y and U also switch on the nm
        ' override below, and DU, U, Y and X permit the angle arc.
        Nahtart1 = Nahtparameter(27)
        Nahtart2 = Nahtparameter(28)
        Winkel = CType(Nahtparameter(31), Decimal)
        dx1 = CType(Nahtparameter(35), Decimal)
        dx2 = CType(Nahtparameter(36), Decimal)

        Dim textfont As New Font("Arial", 10)
        Dim nahtbeizifferfont As New Font("Arial", 18)
        ' Index 24 equal to 1 swaps in far larger fonts (42 and 74 instead of 10 and 18),
        ' disposing the small ones first.
        If CType(Nahtparameter(24), Double) = 1 Then
            textfont.Dispose()
            nahtbeizifferfont.Dispose()
            textfont = New Font("Arial", 42)
            nahtbeizifferfont = New Font("Arial", 74)
        End If
        centerformat.Alignment = StringAlignment.Center
        centerformat.LineAlignment = StringAlignment.Center
        leftformat.Alignment = StringAlignment.Near
        leftformat.LineAlignment = StringAlignment.Center
        topformat.LineAlignment = StringAlignment.Far
        topformat.Alignment = StringAlignment.Near
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        Dim Hauptpen As New Pen(Color.Black, 2)
        Dim Masspen As New Pen(Color.Black, 1)
        Dim Skizzenpen As New Pen(Color.Black, 1)
        Dim Hilfspen As New Pen(Color.Black, 1)
        Dim Formatpen As New Pen(Color.Red, 0.5)
        Formatpen.DashPattern = New Single() {1, 3}
        Dim Verdeckt As New Pen(Color.Black, 1)
        Verdeckt.DashPattern = New Single() {10, 2, 3, 2}
        ' Triangle with its tip at the origin and its base 8 units behind, 6 wide; it is passed as
        ' the stroke path, so the arrowhead is outlined rather than filled.
        Dim Pfeil As Point() = {New Point(0, 0), New Point(-3, -8), New Point(3, -8), New Point(0, 0)}
        Dim pfad As New System.Drawing.Drawing2D.GraphicsPath
        pfad.AddLines(Pfeil)

        Dim arrowcap As New System.Drawing.Drawing2D.CustomLineCap(Nothing, pfad)
        ' BaseInset 0 lets the line run right up to the tip, and WidthScale 1 keeps the arrow at
        ' its path size on the 1-unit pens.
        arrowcap.BaseInset = 0
        arrowcap.WidthScale = 1
        arrowcap.StrokeJoin = Drawing2D.LineJoin.Miter
        ' Masspen gets arrows at both ends for dimension lines; Hilfspen gets one only at its
        ' start, so its short stub lines show a single arrowhead at their first point.
        Masspen.CustomEndCap = arrowcap
        Masspen.CustomStartCap = arrowcap
        Hilfspen.CustomStartCap = arrowcap

        ' Pivot is the scaled origin shifted down by half the scaled side-1 thickness; e.g. index
        ' 30 = 2, x0 = 100, y0 = 50, Dickemass1 = 10, mf = 3 gives (200, 100 + 30) = (200, 130).
        Dim Drehpunkt As New PointF(x0 * CType(Nahtparameter(30), Double), y0 * CType(Nahtparameter(30), Double))
        Dim uebergangsmatrix As New System.Drawing.Drawing2D.Matrix
        Drehpunkt.Y = Drehpunkt.Y + Dickemass1 * mf * CType(Nahtparameter(30), Double) / 2
        ' Scaling a fresh matrix and then appending RotateAt means points are scaled first and
        ' rotated second, so the pivot must already be in scaled coordinates, which is why x0, y0
        ' and the shift above are multiplied by index 30.
        uebergangsmatrix.Scale(CType(Nahtparameter(30), Single), CType(Nahtparameter(30), Single))
        uebergangsmatrix.RotateAt(alf, Drehpunkt, Drawing2D.MatrixOrder.Append)
        g.Transform = uebergangsmatrix

        ' For Y and U the root face is pushed to the bottom: Dickemass1 = 10 and st1 = 2 give nm1
        ' = 9.
        If Nahtart1 = "Y" Or Nahtart1 = "U" Then
            nm1 = Dickemass1 - st1 / 2
        Else
            nm1 = CType(Nahtparameter(6), Decimal)
        End If
        If Nahtart2 = "Y" Or Nahtart2 = "U" Then
            nm2 = Dickemass2 - st2 / 2
        Else
            nm2 = CType(Nahtparameter(7), Decimal)
        End If

        ' Side 1 gets a further -45 degrees about the same pivot, on top of scale and alf.
        uebergangsmatrix.RotateAt(-45, Drehpunkt, Drawing2D.MatrixOrder.Append)
        g.Transform = uebergangsmatrix
        'Halsseite 1
        If Nahtart1 <> "" Then
            ' Coordinates built from Decimal values are narrowed implicitly to Integer, so these
            ' points snap to whole units.
            Dim p1 As New Point(x0 + dx1 * mf - 150, y0 - Dickemass1 / 2 * mf)
            ' p2 sits half the gap left of the root face, then further left by d11 and by d12,
            ' which is tan(a1) times the bevel height, so the bevel meets the face at a1 from
            ' vertical; rad1o = 0, a1 = 45 and a bevel height of 8 put p2 8 units left of the
            ' face.
            Dim d11 As Decimal = CType(rad1o * mf, Double) * Math.Cos(deg2rad(a1))
            Dim d12 As Decimal = Math.Tan(deg2rad(a1)) * (CType(nm1 * mf - st1 * mf / 2 - rad1o * mf, Double) + rad1o * mf * Math.Sin(deg2rad(a1)))
            Dim p2 As New Point(x0 + dx1 * mf - Spaltmass * mf / 2 - d11 - d12, y0 - Dickemass1 / 2 * mf)
            g.DrawLine(Hauptpen, p1, p2)
            Dim p3 As New Point(x0 + dx1 * mf - 150, y0 + mf * Dickemass1 / 2)
            ' Bottom edge uses b1 and rad1u, and its bevel height is the thickness minus nm1 minus
            ' half of st1.
            d11 = CType(rad1u * mf, Double) * Math.Cos(deg2rad(b1))
            d12 = Math.Tan(deg2rad(b1)) * (CType(Dickemass1 * mf - nm1 * mf - st1 * mf / 2 - rad1u * mf, Double) + rad1u * mf * Math.Sin(deg2rad(b1)))
            Dim p4 As New Point(x0 + dx1 * mf - Spaltmass * mf / 2 - d11 - d12, y0 + Dickemass1 / 2 * mf)
            g.DrawLine(Hauptpen, p3, p4)
            ' Root face: a vertical segment st1*mf long whose centre is nm1*mf below the top edge;
            ' Dickemass1 = 10, nm1 = 9, st1 = 2, mf = 1 gives y0 + 3 to y0 + 5, so after the Y or
            ' U override it ends on the bottom edge.
            g.DrawLine(Hauptpen, CSng(x0 + dx1 * mf - Spaltmass * mf / 2), CSng(y0 - Dickemass1 * mf / 2 - st1 * mf / 2 + nm1 * mf), CSng(x0 + dx1 * mf - Spaltmass * mf / 2), CSng(y0 + Dickemass1 * mf / 2 + st1 * mf / 2 - Dickemass1 * mf + nm1 * mf))
            ' Lower end of the top bevel; with rad1o = 0 it falls exactly on the top of the root
            ' face.
            Dim p5 As New Point(CInt(x0 + dx1 * mf - Spaltmass * mf / 2 - CType(rad1o * mf, Double) * Math.Cos(deg2rad(a1))), CInt(y0 - Dickemass1 / 2 * mf + nm1 * mf - st1 * mf / 2 - rad1o * mf + rad1o * mf * Math.Sin(deg2rad(a1))))
            g.DrawLine(Hauptpen, p2, p5)
            ' Mirror of p5 for the bottom bevel, meeting the bottom of the root face when rad1u is
            ' 0.
            Dim p6 As New Point(CInt(x0 + dx1 * mf - Spaltmass * mf / 2 - CType(rad1u * mf, Double) * Math.Cos(deg2rad(b1))), CInt(y0 + Dickemass1 / 2 * mf - Dickemass1 * mf + nm1 * mf + st1 * mf / 2 + rad1u * mf - rad1u * mf * Math.Sin(deg2rad(b1))))
            g.DrawLine(Hauptpen, p6, p4)
            If Nahtparameter(29) = False Then
                ' Thickness dimension 130 units left of the face reference, spanning the full
                ' plate with arrowheads at both ends and the value at mid-height.
                g.DrawLine(Masspen, CSng(x0 + dx1 * mf - 130), CSng(y0 - Dickemass1 * mf / 2), CSng(x0 + dx1 * mf - 130), CSng(y0 + Dickemass1 * mf / 2))
                g.DrawString(CType(Dickemass1, String), textfont, textfarbe, CSng(x0 + dx1 * mf - 130), CSng(y0), leftformat)
            End If
            ' dymass still holds index 18 here; it is overwritten only after side 1 is finished.
            g.DrawString(CType(1, String), nahtbeizifferfont, textfarbe, CSng(x0 + dx1 * mf - 100), CSng(y0 + dymass * mf), centerformat)
        End If
        'Halsmassnahmen
        If dx1 <> 0 And Nahtparameter(29) = False Then
            ' Offset dimension for dx1: an extension line from 5 below the bottom edge to 40 past
            ' the dymass shift, a dimension line at 37 back to x0, and |dx1| written above its
            ' midpoint.
            g.DrawLine(Skizzenpen, CSng(x0 + dx1 * mf), CSng(y0 + mf * Dickemass1 / 2 + 5), CSng(x0 + dx1 * mf), CSng(y0 + mf * Dickemass1 / 2 + dymass * mf + 40))
            g.DrawLine(Masspen, CSng(x0 + dx1 * mf), CSng(y0 + mf * Dickemass1 / 2 + dymass * mf + 37), x0, CSng(y0 + mf * Dickemass1 / 2 + dymass * mf + 37))
            g.DrawString(CType(Math.Abs(dx1), String), textfont, textfarbe, CSng(x0 + dx1 * mf / 2 - 5), CSng(y0 + mf * Dickemass1 / 2 + dymass * mf + 37), topformat)
        End If
        'Winkulierung Halsseite 1
        If a1 > 0 And (Nahtart1 = "DU" Or Nahtart1 = "U" Or Nahtart1 = "Y" Or Nahtart1 = "X") And Nahtparameter(29) = False Then
            ' d21 is the bevel height h, so the arc's square box is centred on the bevel's lower
            ' end (face minus d11, top plus h) with radius h + 50, reaching 50 units above the top
            ' edge. In GDI+ with y downward, 270 points straight up and the negative sweep turns
            ' left by a1; h = 8 and a1 = 30 give radius 58 swept from vertical to 30 degrees left.
            Dim d11 As Decimal = CType(rad1o * mf, Double) * Math.Cos(deg2rad(a1))
            Dim d12 As Decimal = Math.Tan(deg2rad(a1)) * (CType(nm1 * mf - st1 * mf / 2 - rad1o * mf, Double) + rad1o * mf * Math.Sin(deg2rad(a1)))
            Dim d21 As Decimal = CType(nm1 * mf - st1 * mf / 2 - rad1o * mf, Double) + rad1o * mf * Math.Sin(deg2rad(a1))
            g.DrawArc(Skizzenpen, CSng(x0 + dx1 * mf - Spaltmass * mf / 2 - d11 - 50 - d21), CSng(y0 - Dickemass1 * mf / 2 - 50), CSng(100 + 2 * d21), CSng(100 + 2 * d21), CSng(270), CSng(-a1))
            ' Vertical reference line through the arc centre, from 10 to 53 above the top edge,
            ' just past the arc's top.
            g.DrawLine(Skizzenpen, CSng(x0 + dx1 * mf - Spaltmass * mf / 2 - d11), CSng(y0 - Dickemass1 * mf / 2 - 10), CSng(x0 + dx1 * mf - Spaltmass * mf / 2 - d11), CSng(y0 - Dickemass1 * mf / 2 - 50 - 3))
            d12 = Math.Tan(deg2rad(a1)) * (CType(nm1 * mf - 10 - st1 * mf / 2 - rad1o * mf, Double) + rad1o * mf * Math.Sin(deg2rad(a1)))
            ' Two-unit stub at the arc's top; only its start cap counts, placing an arrowhead on
            ' that end of the arc.
            g.DrawLine(Hilfspen, CSng(x0 + dx1 * mf - Spaltmass * mf / 2 - d11), CSng(y0 - Dickemass1 * mf / 2 - 50), CSng(x0 + dx1 * mf - Spaltmass * mf / 2 - d11 - 2), CSng(y0 - Dickemass1 * mf / 2 - 50))
            ' tan(a1) times a height, multiplied by cos(a1), gives sin(a1) times that distance, so
            ' the far point of the next line lies along the bevel at radius h + 53, just beyond
            ' the arc. The near point is where the bevel line crosses 10 units above the top edge.
            d21 = Math.Tan(deg2rad(a1)) * (CType(nm1 * mf + 50 + 3 - st1 * mf / 2 - rad1o * mf, Double) + rad1o * mf * Math.Sin(deg2rad(a1)))
            Dim d22 As Decimal = Math.Tan(deg2rad(a1)) * (CType(nm1 * mf + 10 - st1 * mf / 2 - rad1o * mf, Double) + rad1o * mf * Math.Sin(deg2rad(a1)))
            g.DrawLine(Skizzenpen, CInt(x0 + dx1 * mf - Spaltmass * mf / 2 - d11 - d22), CSng(y0 - Dickemass1 * mf / 2 - 10), CInt(x0 + dx1 * mf - Spaltmass * mf / 2 - d11 - d21 * Math.Cos(deg2rad(a1))), CInt(y0 - Dickemass1 * mf / 2 + (nm1 * mf - st1 * mf / 2 - rad1o * mf + rad1o * mf * Math.Sin(deg2rad(a1))) - (nm1 * mf - st1 * mf / 2 - rad1o * mf + rad1o * mf * Math.Sin(deg2rad(a1)) + 53) * Math.Cos(deg2rad(a1))))
            ' Other arc end at radius h + 50 along the bevel; the 8-unit stub runs along (cos a1,
            ' -sin a1), perpendicular to the bevel and so tangent to the arc, giving an arrowhead
            ' there.
            d21 = Math.Tan(deg2rad(a1)) * (CType(nm1 * mf + 50 - st1 * mf / 2 - rad1o * mf, Double) + rad1o * mf * Math.Sin(deg2rad(a1)))
            g.DrawLine(Hilfspen, CInt(x0 + dx1 * mf - Spaltmass * mf / 2 - d11 - d21 * Math.Cos(deg2rad(a1))), CInt(y0 - Dickemass1 * mf / 2 + (nm1 * mf - st1 * mf / 2 - rad1o * mf + rad1o * mf * Math.Sin(deg2rad(a1))) - (nm1 * mf - st1 * mf / 2 - rad1o * mf + rad1o * mf * Math.Sin(deg2rad(a1)) + 50) * Math.Cos(deg2rad(a1))), CInt(x0 + dx1 * mf + 8 * Math.Cos(deg2rad(a1)) - Spaltmass * mf / 2 - d11 - d21 * Math.Cos(deg2rad(a1))), CInt(y0 - 8 * Math.Sin(deg2rad(a1)) - Dickemass1 * mf / 2 + (nm1 * mf - st1 * mf / 2 - rad1o * mf + rad1o * mf * Math.Sin(deg2rad(a1))) - (nm1 * mf - st1 * mf / 2 - rad1o * mf + rad1o * mf * Math.Sin(deg2rad(a1)) + 50) * Math.Cos(deg2rad(a1))))
            ' Half the angle places the label near the middle of the arc, shifted 10 left and 13
            ' up.
            d21 = Math.Tan(deg2rad(a1 / 2)) * (CType(nm1 * mf + 50 - st1 * mf / 2 - rad1o * mf, Double) + rad1o * mf * Math.Sin(deg2rad(a1 / 2)))
            g.DrawString(CType(a1, String) + " °", textfont, textfarbe, CInt(x0 + dx1 * mf - Spaltmass * mf / 2 - 10 - d11 - d21 * Math.Cos(deg2rad(a1 / 2))), CInt(y0 - Dickemass1 * mf / 2 - 13 + (nm1 * mf - st1 * mf / 2 - rad1o * mf + rad1o * mf * Math.Sin(deg2rad(a1 / 2))) - (nm1 * mf - st1 * mf / 2 - rad1o * mf + rad1o * mf * Math.Sin(deg2rad(a1 / 2)) + 53) * Math.Cos(deg2rad(a1 / 2))))
        End If
        ' Dickemass1 = 10 and Dickemass2 = 6 give 2, so side 2 is centred 2*mf below y0 and its
        ' bottom edge lands at y0 + 5*mf, level with side 1's bottom edge.
        dymass = (Dickemass1 - Dickemass2) / 2
        ' Only g is cleared; the matrix still holds scale, alf and -45, so the next rotation
        ' stacks on them and side 2 ends up at alf - 45 + Winkel, e.g. Winkel = 90 puts it at
        ' right angles to side 1.
        g.ResetTransform()


        uebergangsmatrix.RotateAt(CType(Winkel, Single), Drehpunkt, Drawing2D.MatrixOrder.Append)
        g.Transform = uebergangsmatrix

        'Halsseite 2
        If Nahtart2 <> "" Then
            ' Side 2 mirrors side 1: it extends 150 units right of x0 - dx2*mf, bevel offsets are
            ' added instead of subtracted, and every y is shifted by the new dymass.
            Dim p1 As New Point(x0 - dx2 * mf + 150, CInt(y0 + dymass * mf - Dickemass2 / 2 * mf))
            Dim d11 As Decimal = rad2o * mf * Math.Cos(deg2rad(a2))
            Dim d12 As Decimal = Math.Tan(deg2rad(a2)) * (CType(nm2 * mf - st2 * mf / 2 - rad2o * mf, Double) + rad2o * mf * Math.Sin(deg2rad(a2)))
            Dim p2 As New Point(CInt(x0 - dx2 * mf + Spaltmass * mf / 2 + d11 + d12), CInt(y0 + dymass * mf - Dickemass2 / 2 * mf))
            g.DrawLine(Hauptpen, p1, p2)
            Dim p3 As New Point(x0 - dx2 * mf + 150, y0 + dymass * mf + mf * Dickemass2 / 2)
            d11 = rad2u * mf * Math.Cos(deg2rad(b2))
            d12 = Math.Tan(deg2rad(b2)) * (CType(Dickemass2 * mf - nm2 * mf - st2 * mf / 2 - rad2u * mf, Double) + rad2u * mf * Math.Sin(deg2rad(b2)))
            Dim p4 As New Point(CInt(x0 - dx2 * mf + Spaltmass * mf / 2 + d11 + d12), CInt(y0 + dymass * mf + Dickemass2 / 2 * mf))
            g.DrawLine(Hauptpen, p3, p4)
            g.DrawLine(Hauptpen, CSng(x0 - dx2 * mf + Spaltmass * mf / 2), CSng(y0 + dymass * mf - Dickemass2 * mf / 2 - st2 * mf / 2 + nm2 * mf), CSng(x0 - dx2 * mf + Spaltmass * mf / 2), CSng(y0 + dymass * mf + Dickemass2 * mf / 2 + st2 * mf / 2 - Dickemass2 * mf + nm2 * mf))
            Dim p5 As New Point(CInt(x0 - dx2 * mf + Spaltmass * mf / 2 + CType(rad2o * mf, Double) * Math.Cos(deg2rad(a2))), CInt(y0 + dymass * mf - Dickemass2 / 2 * mf + nm2 * mf - st2 * mf / 2 - rad2o * mf + rad2o * mf * Math.Sin(deg2rad(a2))))
            g.DrawLine(Hauptpen, p2, p5)
            Dim p6 As New Point(CInt(x0 - dx2 * mf + Spaltmass * mf / 2 + CType(rad2u * mf, Double) * Math.Cos(deg2rad(b2))), CInt(y0 + dymass * mf + Dickemass2 / 2 * mf - Dickemass2 * mf + nm2 * mf + st2 * mf / 2 + rad2u * mf - rad2u * mf * Math.Sin(deg2rad(b2))))
            g.DrawLine(Hauptpen, p6, p4)
            If Nahtparameter(29) = False Then
                g.DrawLine(Masspen, CSng(x0 - dx2 * mf + 130), CSng(y0 + dymass * mf - Dickemass2 * mf / 2), CSng(x0 - dx2 * mf + 130), CSng(y0 + dymass * mf + Dickemass2 * mf / 2))
                g.DrawString(CType(Dickemass2, String), textfont, textfarbe, CSng(x0 - dx2 * mf + 130), CSng(y0 + dymass * mf), leftformat)
            End If
            g.DrawString(CType(2, String), nahtbeizifferfont, textfarbe, CSng(x0 - dx2 * mf + 100), CSng(y0 + dymass * mf), centerformat)
        End If
        'Keilwinkulierung Halsseite 2


        If a2 > 0 And (Nahtart2 = "DU" Or Nahtart2 = "U" Or Nahtart2 = "Y" Or Nahtart2 = "X") And Nahtparameter(29) = False Then
            Dim d11 As Decimal = CType(rad2o * mf, Double) * Math.Cos(deg2rad(a2))
            Dim d12 As Decimal = Math.Tan(deg2rad(a2)) * (CType(nm2 * mf - st2 * mf / 2 - rad2o * mf, Double) + rad2o * mf * Math.Sin(deg2rad(a2)))
            Dim d21 As Decimal = CType(nm2 * mf - st2 * mf / 2 - rad2o * mf, Double) + rad2o * mf * Math.Sin(deg2rad(a2))
            ' A positive sweep from 270 turns the arc to the right, mirroring side 1.
            g.DrawArc(Skizzenpen, CSng(x0 - dx2 * mf + Spaltmass * mf / 2 + d11 - 50 - d21), CSng(y0 + dymass * mf - Dickemass2 * mf / 2 - 50), CSng(100 + 2 * d21), CSng(100 + 2 * d21), CSng(270), CSng(a2))
            g.DrawLine(Skizzenpen, CSng(x0 - dx2 * mf + Spaltmass * mf / 2 + d11), CSng(y0 + dymass * mf - Dickemass2 * mf / 2 - 10), CSng(x0 - dx2 * mf + Spaltmass * mf / 2 + d11), CSng(y0 + dymass * mf - Dickemass2 * mf / 2 - 50 - 3))
            d12 = Math.Tan(deg2rad(a2)) * (CType(nm2 * mf - 10 - st2 * mf / 2 - rad2o * mf, Double) + rad2o * mf * Math.Sin(deg2rad(a2)))
            g.DrawLine(Hilfspen, CSng(x0 - dx2 * mf + Spaltmass * mf / 2 + d11), CSng(y0 + dymass * mf - Dickemass2 * mf / 2 - 50), CSng(x0 - dx2 * mf + Spaltmass * mf / 2 + d11 + 2), CSng(y0 + dymass * mf - Dickemass2 * mf / 2 - 50))
            d21 = Math.Tan(deg2rad(a2)) * (CType(nm2 * mf + 50 + 3 - st2 * mf / 2 - rad2o * mf, Double) + rad2o * mf * Math.Sin(deg2rad(a2)))
            Dim d22 As Decimal = Math.Tan(deg2rad(a2)) * (CType(nm2 * mf + 10 - st2 * mf / 2 - rad2o * mf, Double) + rad2o * mf * Math.Sin(deg2rad(a2)))
            g.DrawLine(Skizzenpen, CInt(x0 - dx2 * mf + Spaltmass * mf / 2 + d11 + d22), CSng(y0 + dymass * mf - Dickemass2 * mf / 2 - 10), CInt(x0 - dx2 * mf + Spaltmass * mf / 2 + d11 + d21 * Math.Cos(deg2rad(a2))), CInt(y0 + dymass * mf - Dickemass2 * mf / 2 + (nm2 * mf - st2 * mf / 2 - rad2o * mf + rad2o * mf * Math.Sin(deg2rad(a2))) - (nm2 * mf - st2 * mf / 2 - rad2o * mf + rad2o * mf * Math.Sin(deg2rad(a2)) + 53) * Math.Cos(deg2rad(a2))))
            d21 = Math.Tan(deg2rad(a2)) * (CType(nm2 * mf + 50 - st2 * mf / 2 - rad2o * mf, Double) + rad2o * mf * Math.Sin(deg2rad(a2)))
            ' The stub runs along (-cos a2, -sin a2), perpendicular to this side's bevel
            ' direction, so its arrowhead again lies tangent to the arc.
            g.DrawLine(Hilfspen, CInt(x0 - dx2 * mf + Spaltmass * mf / 2 + d11 + d21 * Math.Cos(deg2rad(a2))), CInt(y0 + dymass * mf - Dickemass2 * mf / 2 + (nm2 * mf - st2 * mf / 2 - rad2o * mf + rad2o * mf * Math.Sin(deg2rad(a2))) - (nm2 * mf - st2 * mf / 2 - rad2o * mf + rad2o * mf * Math.Sin(deg2rad(a2)) + 50) * Math.Cos(deg2rad(a2))), CInt(x0 - dx2 * mf - 8 * Math.Cos(deg2rad(a2)) + Spaltmass * mf / 2 + d11 + d21 * Math.Cos(deg2rad(a2))), CInt(y0 + dymass * mf - 8 * Math.Sin(deg2rad(a2)) - Dickemass2 * mf / 2 + (nm2 * mf - st2 * mf / 2 - rad2o * mf + rad2o * mf * Math.Sin(deg2rad(a2))) - (nm2 * mf - st2 * mf / 2 - rad2o * mf + rad2o * mf * Math.Sin(deg2rad(a2)) + 50) * Math.Cos(deg2rad(a2))))
            d21 = Math.Tan(deg2rad(a2 / 2)) * (CType(nm2 * mf + 50 - st2 * mf / 2 - rad2o * mf, Double) + rad2o * mf * Math.Sin(deg2rad(a2 / 2)))
            g.DrawString(CType(a2, String) + " °", textfont, textfarbe, CInt(x0 - dx2 * mf + Spaltmass * mf / 2 - 10 + d11 + d21 * Math.Cos(deg2rad(a2 / 2))), CInt(y0 + dymass * mf - Dickemass2 * mf / 2 - 13 + (nm2 * mf - st2 * mf / 2 - rad2o * mf + rad2o * mf * Math.Sin(deg2rad(a2 / 2))) - (nm2 * mf - st2 * mf / 2 - rad2o * mf + rad2o * mf * Math.Sin(deg2rad(a2 / 2)) + 53) * Math.Cos(deg2rad(a2 / 2))))
        End If
        ' Uses Dickemass1 together with the recomputed dymass, drawn under the side-2 rotation.
        If dx2 <> 0 And Nahtparameter(29) = False Then
            g.DrawLine(Skizzenpen, CSng(x0 - dx2 * mf), CSng(y0 + mf * Dickemass1 / 2 + 5), CSng(x0 - dx2 * mf), CSng(y0 + mf * Dickemass1 / 2 + dymass * mf + 40))
            g.DrawLine(Masspen, CSng(x0 - dx2 * mf), CSng(y0 + mf * Dickemass1 / 2 + dymass * mf + 37), x0, CSng(y0 + mf * Dickemass1 / 2 + dymass * mf + 37))
            g.DrawString(CType(Math.Abs(dx2), String), textfont, textfarbe, CSng(x0 - dx2 * mf / 2 - 5), CSng(y0 + mf * Dickemass1 / 2 + dymass * mf + 37), topformat)
        End If
        ' These appended rotations (-45 and 90 - Winkel), plus -alf below, cancel alf - 45 +
        ' Winkel exactly, all about the same pivot.
        uebergangsmatrix.RotateAt(-45, Drehpunkt, Drawing2D.MatrixOrder.Append)
        g.Transform = uebergangsmatrix


        uebergangsmatrix.RotateAt(90 - Winkel, Drehpunkt, Drawing2D.MatrixOrder.Append)
        g.Transform = uebergangsmatrix

        ' Scale prepends by default, so 1/index 30 meets the first scale at the start of the chain
        ' and cancels it, leaving g about unrotated and unscaled apart from floating rounding.
        uebergangsmatrix.Scale(CType(1 / Nahtparameter(30), Single), CType(1 / Nahtparameter(30), Single))
        uebergangsmatrix.RotateAt(-1 * alf, Drehpunkt, Drawing2D.MatrixOrder.Append)
        g.Transform = uebergangsmatrix

        ' The fonts, pens, cap, path and matrix are created per call and released here; the brush
        ' and formats are fields reused across calls.
        textfont.Dispose()
        nahtbeizifferfont.Dispose()
        Hauptpen.Dispose()
        Masspen.Dispose()
        Skizzenpen.Dispose()
        Hilfspen.Dispose()
        Formatpen.Dispose()
        Verdeckt.Dispose()
        arrowcap.Dispose()
        pfad.Dispose()
        uebergangsmatrix.Dispose()

        ' Six Decimal values: y0 plus the scaled side-1 thickness, the constant 400, and four
        ' zeros.
        Return New Decimal() {y0 + Dickemass1 * mf, 400, 0, 0, 0, 0}
    End Function


    ''' <summary>
    ''' Parameter and result are untyped, so the multiplication is late-bound; 45 gives about 0.785.
    ''' </summary>
    Public Function deg2rad(ByVal winkel)
        winkel = winkel * Math.PI / 180
        Return winkel
    End Function

End Class
