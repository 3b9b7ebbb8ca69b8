' Draws an overlap joint onto a Graphics supplied by WPS.Draw: two plate outlines, plus their
' thickness and gap dimensions unless Nahtparameter(29) is true. Values arrive as strings in a
' fixed-index array filled by WPS.File_Open and WPS.Draw, and are converted implicitly into the
' fields. Drawing happens under a temporary matrix that scales by Nahtparameter(30) and rotates by
' alf about (x0, y0), and that matrix is undone before return. The first entry of the returned
' array, y0, becomes the seam centre in WPS.
Imports System.Drawing

Public Class Ueberlappnaht

    'Variablendeklaration
    Private alf As Single
    Private mf As Decimal, x0 As Integer, y0 As Integer
    Private Spaltmass As Decimal, Dickemass1 As Decimal, Dickemass2 As Decimal, dymass As Decimal, dxmass As Decimal
    Private nuh As Decimal, ndh As Decimal
    Private nbo As Decimal, nbu As Decimal, a1 As Decimal, b1 As Decimal, a2 As Decimal, b2 As Decimal
    Private rad1o As Decimal, rad1u As Decimal, rad2o As Decimal, rad2u As Decimal
    Private st1 As Decimal, nm1 As Decimal, st2 As Decimal, nm2 As Decimal
    Private textfarbe As New System.Drawing.SolidBrush(Color.Black)
    Private Nahtart1 As String, Nahtart2 As String
    Dim centerformat As New System.Drawing.StringFormat
    Dim topformat As New System.Drawing.StringFormat
    Dim leftformat As New System.Drawing.StringFormat
    Private Winkel As Decimal

    Private Ausrichtung As Integer
    Private I_Art As Integer 'I-Naht Art


    ''' <summary>
    ''' Every index read here must hold text convertible to the field's type; a non-numeric entry
    ''' throws, which WPS.Draw catches by clearing its seam type.
    ''' </summary>
    Function Ueberlappnaht(Nahtparameter() As String, g As Graphics)

        'Argument in Parameterliste kalibrieren
        Dickemass1 = Nahtparameter(0)
        Dickemass2 = Nahtparameter(1)
        Spaltmass = Nahtparameter(2)
        st1 = Nahtparameter(3)
        ' st2 comes from index 21, which File_Open fills from the Steg_rechts tag, so indices do
        ' not follow field order.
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
        ' alf, from the Rotation tag, is in degrees as RotateAt expects; mf, from Zoom, multiplies
        ' every thickness and gap below.
        alf = Nahtparameter(19)
        mf = Nahtparameter(20)
        ' WPS.Draw overwrites indices 25 and 26 with half its 400-unit reference size, so the
        ' plates are laid out around (200, 200).
        x0 = Nahtparameter(25)
        y0 = Nahtparameter(26)
        Nahtart1 = Nahtparameter(27)
        Nahtart2 = Nahtparameter(28)
        Winkel = Nahtparameter(31)

        Ausrichtung = Nahtparameter(32)
        dxmass = Nahtparameter(33)
        I_Art = Nahtparameter(34)

        Dim TextFont_flue As New System.Drawing.Font("Arial", 10)

        Dim TextFont_cm As New System.Drawing.Font("Arial", 18)

        'wenn gedruckt werden soll
        If Nahtparameter(24) = 1 Then
            ' Print mode swaps in much larger fonts; the screen fonts are disposed first because
            ' the variables are reassigned.
            TextFont_flue.Dispose()
            TextFont_flue = New System.Drawing.Font("Arial", 42)

            TextFont_cm.Dispose()
            TextFont_cm = New System.Drawing.Font("Arial", 74)
        End If

        '-------------------------------------------

        Dim myrect As System.Drawing.SizeF
        centerformat.Alignment = Drawing.StringAlignment.Center
        centerformat.LineAlignment = Drawing.StringAlignment.Center

        leftformat.Alignment = Drawing.StringAlignment.Near
        leftformat.LineAlignment = Drawing.StringAlignment.Center

        'Einstellen vom Ausgangspunkt für Text

        topformat.LineAlignment = Drawing.StringAlignment.Far
        ' Far line alignment puts the text's bottom edge at the given point, so the gap label sits
        ' above y0 - 10.
        topformat.Alignment = Drawing.StringAlignment.Near
        '-------------------------------------------

        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

        Dim MyPen As New System.Drawing.Pen(System.Drawing.Color.Black, 2)
        Dim hilfsPen As New System.Drawing.Pen(System.Drawing.Color.Black, 1)

        Dim hilfsPen2 As New System.Drawing.Pen(System.Drawing.Color.Black, 1)
        Dim hilfsPen4 As New System.Drawing.Pen(System.Drawing.Color.Black, 1)
        Dim drehachse As New System.Drawing.Pen(System.Drawing.Color.Red, 0.5)

        'Drehachse bleibt gestrichelt
        drehachse.DashPattern = New Single() {1, 3}

        Dim hilfsPen3 As New System.Drawing.Pen(System.Drawing.Color.Black, 1)
        hilfsPen3.DashPattern = New Single() {10, 2, 3, 2}

        '--------------------------------------------------------
        'Eigene Zeichnungsroutine
        'Pfeilkopf zeichnen

        Dim pointlist() As Point = {New Point(0, 0), New Point(-3, -8), New Point(3, -8), New Point(0, 0)}

        Dim mypath As New System.Drawing.Drawing2D.GraphicsPath

        mypath.AddLines(pointlist)

        ' The path is a triangle with its tip at the origin, 6 units wide and 8 long, used as a
        ' stroke cap so dimension lines end in arrowheads.
        Dim arrowcap As New System.Drawing.Drawing2D.CustomLineCap(Nothing, mypath)
        arrowcap.BaseInset = 0.0F
        arrowcap.WidthScale = 1.0F
        arrowcap.StrokeJoin = Drawing.Drawing2D.LineJoin.Miter

        ' hilfsPen gets arrows at both ends for the thickness dimensions; hilfsPen4 gets one only
        ' at its start, for the two gap extension lines.
        hilfsPen.CustomEndCap = arrowcap
        hilfsPen.CustomStartCap = arrowcap

        hilfsPen4.CustomStartCap = arrowcap


        ' The pivot is scaled because the rotation is appended after the scale and so acts in
        ' device space; with x0 = 200 and a factor of 2 it lies at (400, 400).
        Dim RotPoint As New System.Drawing.PointF(x0 * Nahtparameter(30), y0 * Nahtparameter(30))
        Dim drawmatrix As New Drawing2D.Matrix()
        drawmatrix.Scale(Nahtparameter(30), Nahtparameter(30))
        drawmatrix.RotateAt(alf, RotPoint, Drawing2D.MatrixOrder.Append)


        g.Transform = drawmatrix


        'Blech1 zeichnen
        g.DrawRectangle(MyPen, x0 - 15 * 10, y0, 200, Dickemass1 * mf)

        ' The lower plate was drawn 200 wide starting at x0 - 150, and Dickemass1 * mf tall below
        ' y0; for example, thickness 5 with mf 10 gives 50 units. Its dimension line runs at x0 -
        ' 130.
        If Nahtparameter(29) = False Then
            g.DrawLine(hilfsPen, x0 - 13 * 10, y0, x0 - 13 * 10, y0 + Dickemass1 * mf)
            g.DrawString(Dickemass1, TextFont_flue, textfarbe, x0 - 13 * 10, y0 + (Dickemass1 * mf / 2), leftformat)
            g.DrawString(1, TextFont_cm, textfarbe, x0 - 9 * 10, y0 + (Dickemass1 * mf / 2), centerformat)
        End If

        'Blech2 zeichnen
        If Spaltmass <> 0 And Nahtparameter(29) = False Then
            ' Gap dimension: a zero line at y0, a vertical from y0 up to the upper plate's bottom
            ' at y0 - Spaltmass * mf, and 20-unit arrowed extensions beyond both ends.
            g.DrawLine(hilfsPen2, x0, y0, x0 + 78, y0)  'Null für Spaltmasse

            g.DrawLine(hilfsPen2, x0 + 75, y0, x0 + 75, y0 - Spaltmass * mf)
            g.DrawLine(hilfsPen4, x0 + 75, y0 - Spaltmass * mf, x0 + 75, (y0 - Spaltmass * mf) - 20)
            g.DrawLine(hilfsPen4, x0 + 75, y0, x0 + 75, y0 + 20)

            g.DrawString(Spaltmass, TextFont_flue, textfarbe, x0 + 75, y0 - 10, topformat)

        End If

        ' The upper plate, 150 wide from x0, ends at y0 - Spaltmass * mf, so it overlaps the lower
        ' plate between x0 and x0 + 50 with the gap between them.
        g.DrawRectangle(MyPen, x0, (y0 - Dickemass2 * mf) - Spaltmass * mf, 150, Dickemass2 * mf)

        If Nahtparameter(29) = False Then
            g.DrawLine(hilfsPen, x0 + 13 * 10, (y0 - Dickemass2 * mf) - Spaltmass * mf, x0 + 13 * 10, y0 - Spaltmass * mf)

            g.DrawString(Dickemass2, TextFont_flue, textfarbe, x0 + 13 * 10, y0 - Spaltmass * mf - Dickemass2 * mf / 2, leftformat)

            g.DrawString(2, TextFont_cm, textfarbe, x0 + 9 * 10, y0 - Spaltmass * mf - Dickemass2 * mf / 2, centerformat)

        End If

        ' Scale prepends by default and cancels the first scale, and the appended reverse rotation
        ' cancels the rotation, so the matrix returns to identity for the caller.
        drawmatrix.Scale(1 / Nahtparameter(30), 1 / Nahtparameter(30))
        drawmatrix.RotateAt(-1 * alf, RotPoint, Drawing2D.MatrixOrder.Append)

        g.Transform = drawmatrix

        TextFont_flue.Dispose()
        TextFont_cm.Dispose()
        MyPen.Dispose()
        hilfsPen.Dispose()
        hilfsPen2.Dispose()
        hilfsPen3.Dispose()
        hilfsPen4.Dispose()
        drehachse.Dispose()
        arrowcap.Dispose()
        mypath.Dispose()
        drawmatrix.Dispose()
        'Liste für Wärmeberechnung
        Return New Decimal() {y0, 400, 0, 0, 0, 0}

    End Function
End Class
