Public Class Boerdelnaht

    Private alf As Single, mf As Decimal, x0 As Integer, y0 As Integer
    Private Spaltmass, Dickemass1, Dickemass2, rad1o, rad2o As Decimal
    Private textfarbe As New SolidBrush(Color.Black)
    Private centerformat As New StringFormat()
    Private topformat As New StringFormat()
    Private leftformat As New StringFormat()

    ''' <summary>
    ''' Draws a flanged seam: each plate is bent up towards the joint by a quarter circle. Index 12
    ''' (plate 1) and 14 (plate 2) are the inner bend radii. The flange tops lie on y0 and their
    ''' outer faces stand the gap apart, centred on x0. Reads indices 0, 1, 2, 12, 14, 19, 20, 24,
    ''' 25, 26, 29 and 30, and leaves g's transform as it found it.
    ''' </summary>
    Public Function Boerdelnaht(ByVal Nahtparameter() As String, ByVal g As Graphics)
        Dickemass1 = Nahtparameter(0)
        Dickemass2 = Nahtparameter(1)
        Spaltmass = Nahtparameter(2)
        rad1o = Nahtparameter(12)
        rad2o = Nahtparameter(14)
        alf = Nahtparameter(19)
        mf = Nahtparameter(20)
        x0 = Nahtparameter(25)
        y0 = Nahtparameter(26)
        Dim unmbfont As New Font("Arial", 10)
        Dim nummerfont As New Font("Arial", 18)

        'wenn gedruckt werden soll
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
        Dim p As New Pen(Color.Black, 2)
        Dim pduenn As New Pen(Color.Black, 1)
        Dim pduenn2 As New Pen(Color.Black, 1)
        Dim pdoll As New Pen(Color.Black, 1)
        Dim points() As Point = New Point() {New Point(0, 0), New Point(-3, -8), New Point(3, -8), New Point(0, 0)}
        Dim P_Arrow As New Drawing2D.GraphicsPath
        P_Arrow.AddLines(points)
        Dim C_Arrow As New Drawing2D.CustomLineCap(Nothing, P_Arrow)
        C_Arrow.BaseInset = 0
        C_Arrow.WidthScale = 1
        C_Arrow.StrokeJoin = Drawing2D.LineJoin.Miter
        pduenn.CustomEndCap = C_Arrow
        pduenn.CustomStartCap = C_Arrow
        pduenn2.CustomStartCap = C_Arrow

        ' Transformation des Aufrufers merken, sie wird am Ende wiederhergestellt
        Dim alteTransformation As Drawing2D.Matrix = g.Transform
        Dim rotationpoint As New PointF(x0 * Nahtparameter(30), y0 * Nahtparameter(30))
        Dim matrix As New Drawing2D.Matrix
        matrix.Scale(Nahtparameter(30), Nahtparameter(30))
        matrix.RotateAt(alf, rotationpoint, Drawing2D.MatrixOrder.Append)
        g.Transform = matrix

        Dim s As Decimal = Spaltmass * mf
        ' Blech 1 links (seite -1), Blech 2 rechts (seite 1), gespiegelt an x0
        For Each seite As Integer In New Integer() {-1, 1}
            Dim t As Decimal = If(seite < 0, Dickemass1, Dickemass2) * mf
            Dim r As Decimal = If(seite < 0, rad1o, rad2o) * mf
            ' Both bend arcs share this centre, level with the flange top. Example: gap 1, thickness
            ' 2, radius 3, mf 10 put it 55 left of x0 for plate 1.
            Dim mx As Decimal = x0 + seite * (s / 2 + t + r)

            ' Biegung: the outer arc ends at the flange face towards the joint, the inner one
            ' (radius r) at the flange back. GDI+ angles turn clockwise, 90 is straight down.
            g.DrawArc(p, mx - r - t, y0 - r - t, 2 * (r + t), 2 * (r + t), If(seite < 0, 0, 90), 90)
            If r > 0 Then g.DrawArc(p, mx - r, y0 - r, 2 * r, 2 * r, If(seite < 0, 0, 90), 90)
            ' Bördelkante oben und Blechoberkante/-unterkante bis 150 neben x0
            g.DrawLine(p, mx - seite * r, y0, mx - seite * (r + t), y0)
            g.DrawLine(p, x0 + seite * 150, y0 + r, mx, y0 + r)
            g.DrawLine(p, x0 + seite * 150, y0 + r + t, mx, y0 + r + t)

            If Nahtparameter(29) = False Then
                ' Blechstärke
                g.DrawLine(pduenn, x0 + seite * 130, y0 + r, x0 + seite * 130, y0 + r + t)
                g.DrawString(If(seite < 0, Dickemass1, Dickemass2), unmbfont, textfarbe, x0 + seite * 130, y0 + r + t / 2, leftformat)

                ' Biegeradius: the leader runs from the inner arc at 45° to the centre.
                If r > 0 Then
                    g.DrawLine(pduenn2, CSng(mx - seite * r * Math.Cos(Math.PI / 4)), CSng(y0 + r * Math.Sin(Math.PI / 4)), CSng(mx), CSng(y0))
                    g.DrawString(If(seite < 0, rad1o, rad2o), unmbfont, textfarbe, mx + seite * 20, y0, topformat)
                End If
            End If

            ' Bauteilnummer
            g.DrawString(If(seite < 0, 1, 2), nummerfont, textfarbe, x0 + seite * 155, y0 + r + t / 2, centerformat)
        Next

        ' Spaltmaß über den Bördelkanten
        If Spaltmass <> 0 And Nahtparameter(29) = False Then
            g.DrawLine(pdoll, x0 - s / 2, y0 - 5, x0 - s / 2, y0 - 40)
            g.DrawLine(pdoll, x0 + s / 2, y0 - 5, x0 + s / 2, y0 - 40)
            g.DrawLine(pdoll, x0 - s / 2, y0 - 37, x0 + s / 2, y0 - 37)
            g.DrawLine(pduenn2, x0 - s / 2, y0 - 37, x0 - s / 2 - 10, y0 - 37)
            g.DrawLine(pduenn2, x0 + s / 2, y0 - 37, x0 + s / 2 + 20, y0 - 37)
            g.DrawString(Spaltmass, unmbfont, textfarbe, x0 + s / 2 + 10, y0 - 37, topformat)
        End If

        ' Rückstellen der Transformation
        g.Transform = alteTransformation
        unmbfont.Dispose()
        nummerfont.Dispose()
        p.Dispose()
        pduenn.Dispose()
        pduenn2.Dispose()
        pdoll.Dispose()
        C_Arrow.Dispose()
        P_Arrow.Dispose()
        matrix.Dispose()
        alteTransformation.Dispose()

        ' y0 is where the flange tops and the seam lie.
        Return New Decimal() {y0, 400, 0, 0, 0, 0}
    End Function

End Class
