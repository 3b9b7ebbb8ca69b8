' Holds one parsed seam document and draws it. File_Open reads fixed XML tags into the string
' array Nahtparam, the seam type into Nahtart, and bead points and labels into Raupen and
' Numerierung, then normalises decimal separators. Draw adds screen-only entries (print flag,
' centre, root flag, scale) and dispatches on Nahtart to the matching seam class. It keeps the
' first returned value as the seam centre and, in root view, overlays numbered bead curves.
' File_Open must run before Draw, and all fields persist between calls.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Xml

Public Class WPS
    Private image_left As String = ""
    Private image_right As String = ""

    ''' <summary>
    ''' Bead points in 400-unit drawing space; Raupe k from the document is stored at index k - 1,
    ''' and bead i uses indices 3i - 2 to 3i.
    ''' </summary>
    Private Raupen() As Point

    ''' <summary>
    ''' Count read from the Raupennummer tag; Draw draws beads 1 to this value minus 1, so a count
    ''' of 0 or 1 draws none.
    ''' </summary>
    Private Raupennummer As Integer


    ''' <summary>
    ''' Bead labels, where index i belongs to bead i; index 0 is never filled.
    ''' </summary>
    Private Numerierung() As String
    Private raupenfarbe As New SolidBrush(Color.Red)

    'Nahtwerte die zurückgegeben werden (0 = Nahtmitte)
    Dim Nahtrueckgabe(5) As Decimal

    'Parameterliste für die Zeichnung
    Dim Nahtparam(40) As String
    ''' <summary>
    ''' First entry of the seam class's result; Draw compares it against bead coordinates to choose
    ''' the side a label goes on.
    ''' </summary>
    Dim nahtmitte As Decimal
    Dim Nahtart As String
    ''' <summary>
    ''' Reference size: drawing coordinates span 0 to 400, and Draw scales them to the bitmap's
    ''' longer edge.
    ''' </summary>
    Dim groesse As Decimal = 400

    ''' <summary>
    ''' drawWB selects root view, which sets index 29 for the seam class and enables the bead
    ''' overlay.
    ''' </summary>
    Public Sub Draw(ByVal bitmap As Bitmap, ByVal drawWB As Boolean)

        'erzeuge ein Grafik

        Dim g As Graphics = Graphics.FromImage(CType(bitmap, Image))

        'Berechnung des Verhältnisses der größten Bildschirmkante zu der vereinbarten größe

        Dim Bildausdehung_x As Decimal = bitmap.Width
        Dim Bildausdehung_y As Decimal = bitmap.Height


        ' Example: an 800 x 600 bitmap gives 800 / 400 = 2, so a 400-unit drawing fills the longer
        ' edge.
        Dim verhaeltnis As Decimal = (Math.Max(Bildausdehung_x, Bildausdehung_y)) / groesse

        'Vereinbarte Schriftgroesse
        Dim textgroesse As Decimal = 9

        'Rahmen um die Naht
        Dim rectpen As New Pen(System.Drawing.Color.Red, 2)

        Dim locatefont As New System.Drawing.Font("Arial", 1.3 * textgroesse)

        'Smoothing damit keine Kreise über den Text gezeichnet werden
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias


        ' Indices 24, 29 and 30 are never read from the file and are set on every call; 25 and 26
        ' are read from the file but replaced here with 200.
        Nahtparam(24) = 0   'Naht soll nicht gedruckt werden sondern am bildschirm erscheinen
        Nahtparam(25) = 0.5 * Convert.ToDouble(groesse)
        Nahtparam(26) = 0.5 * Convert.ToDouble(groesse)

        'wenn Wurzel angezeigt wird
        If drawWB = True Then
            Nahtparam(29) = 1
        Else
            Nahtparam(29) = 0
        End If


        ' Stored as text through implicit conversion; Ueberlappnaht uses it as its matrix scale
        ' factor.
        Nahtparam(30) = verhaeltnis

        ' At most one branch can match. An unknown or empty Nahtart draws no seam and keeps the
        ' previous Nahtrueckgabe (all zeros initially). Any exception clears Nahtart, so later
        ' calls skip the seam until File_Open runs again.
        Try


            'Verschiedene Nähte je nach Nahtparameter
            If Nahtart = "Stumpfnaht" Then
                Dim naht As New Stumpfnaht
                Nahtrueckgabe = naht.Stumpfnaht(Nahtparam, g)
            End If
            If Nahtart = "Kehlnaht" Then
                Dim naht As New Kehlnaht
                Nahtrueckgabe = naht.Kehlnaht(Nahtparam, g)
            End If
            If Nahtart = "Ecknaht" Then
                Dim naht As New Ecknaht
                Nahtrueckgabe = naht.Ecknaht(Nahtparam, g)
            End If
            If Nahtart = "Ueberlappnaht" Then
                Dim naht As New Ueberlappnaht
                Nahtrueckgabe = naht.Ueberlappnaht(Nahtparam, g)
            End If
            If Nahtart = "Rohr" Then
                Dim naht As New Rohr
                Nahtrueckgabe = naht.Rohr(Nahtparam, g)
            End If
            If Nahtart = "Bördelnaht" Then
                Dim naht As New Boerdelnaht
                Nahtrueckgabe = naht.Boerdelnaht(Nahtparam, g)
            End If


            'mitte der Naht (x-Achse) als Referenz
            nahtmitte = Nahtrueckgabe(0)


        Catch ex As Exception
            'die Zeichnung kann bei Fehlern den Schweißvorgang nicht stören
            Nahtart = ""

        End Try



        ' Bead points are in the same 400-unit space and are scaled here by the same factor.
        g.ScaleTransform(verhaeltnis, verhaeltnis)

        'Zeichne die Raupe

        If drawWB = True Then
            ' Beads are drawn only in root view, when more than one bead was read and image_right
            ' is still empty.
            If Raupennummer > 1 And image_right = "" Then 'Wurzeldreieck

                For i As Integer = 1 To Raupennummer - 1

                    Dim Raupe(2) As Point
                    ' Bead i takes three consecutive points, e.g. i = 2 uses Raupen(4) to
                    ' Raupen(6), and draws a cardinal spline through them.
                    Raupe(0) = Raupen(i * 3 - 2)
                    Raupe(1) = Raupen(i * 3 - 1)
                    Raupe(2) = Raupen(i * 3 - 0)
                    g.DrawCurve(rectpen, Raupe)


                    'zeichen die Raupennummer
                    'bei Kehlnaht
                    If Val(Nahtparam(19)) > 45 Or Val(Nahtparam(19)) < -45 Then
                        'Spiegeln wenn nötig
                        If nahtmitte > Raupe(1).X Then
                            ' When rotation (index 19) exceeds 45 degrees either way, the label
                            ' goes beside the middle point. X moves 2 right if the seam centre
                            ' lies further right, else 8 left, and the text is raised by 2 *
                            ' textgroesse = 18.
                            Raupe(1).X = Raupe(1).X + 2

                        Else
                            Raupe(1).X = Raupe(1).X - 8
                        End If
                        Dim posneu As Point = Raupe(1)
                        posneu.Y = posneu.Y - 2 * textgroesse
                        g.DrawString(Numerierung(i), locatefont, raupenfarbe, posneu)
                    Else
                        'Spiegeln wenn nötig
                        If nahtmitte > Raupe(1).Y Then
                            ' Otherwise the label goes above or below the middle point. Y moves 2
                            ' down if the centre lies further down, else 15 up, and the text is
                            ' shifted 18 left.
                            Raupe(1).Y = Raupe(1).Y + 2

                        Else
                            Raupe(1).Y = Raupe(1).Y - 15
                        End If
                        Dim posneu As Point = Raupe(1)
                        posneu.X = posneu.X - 2 * textgroesse
                        g.DrawString(Numerierung(i), locatefont, raupenfarbe, posneu)
                    End If


                Next

            End If
        End If

        locatefont.Dispose()
        rectpen.Dispose()
        g.Dispose()
    End Sub

    ''' <summary>
    ''' inhalt is untyped, so Length is late bound; empty content skips parsing but still reaches
    ''' the normalisation.
    ''' </summary>
    Public Sub File_Open(ByVal inhalt)


        If inhalt.Length > 0 Then

            Dim dokument As New XmlDocument
            ' Clearing the resolver stops LoadXml from fetching external DTDs or entities.
            dokument.XmlResolver = Nothing

            ' Malformed XML throws XmlException out of this method.
            dokument.LoadXml(inhalt)

            Dim root As XmlElement = dokument.DocumentElement

            Dim nodes As XmlNodeList

            'Lese in WPS Document 
            nodes = dokument.GetElementsByTagName("WPS_Document_Version")


            'Argument in Parameterliste kalibrieren
            nodes = dokument.GetElementsByTagName("Blechdicke_links")
            ' Each value is the text of the first element with that tag anywhere in the document.
            ' A missing tag makes Item(0) Nothing, and reading InnerText then throws
            ' NullReferenceException.
            Nahtparam(0) = nodes.Item(0).InnerText

            nodes = dokument.GetElementsByTagName("Blechdicke_rechts")
            Nahtparam(1) = nodes.Item(0).InnerText

            nodes = dokument.GetElementsByTagName("Spalt")
            Nahtparam(2) = nodes.Item(0).InnerText

            nodes = dokument.GetElementsByTagName("Steg")
            Nahtparam(3) = nodes.Item(0).InnerText

            nodes = dokument.GetElementsByTagName("Nahtueberhoehung")
            Nahtparam(4) = nodes.Item(0).InnerText

            nodes = dokument.GetElementsByTagName("Wurzeldurchhang")
            Nahtparam(5) = nodes.Item(0).InnerText

            nodes = dokument.GetElementsByTagName("Nahtmitte_links")
            Nahtparam(6) = nodes.Item(0).InnerText

            nodes = dokument.GetElementsByTagName("Nahtmitte_rechts")
            Nahtparam(7) = nodes.Item(0).InnerText

            nodes = dokument.GetElementsByTagName("Winkel_oben_links")
            Nahtparam(8) = nodes.Item(0).InnerText

            nodes = dokument.GetElementsByTagName("Winkel_unten_links")
            Nahtparam(9) = nodes.Item(0).InnerText

            nodes = dokument.GetElementsByTagName("Winkel_oben_rechts")
            Nahtparam(10) = nodes.Item(0).InnerText

            nodes = dokument.GetElementsByTagName("Winkel_unten_rechts")
            Nahtparam(11) = nodes.Item(0).InnerText

            nodes = dokument.GetElementsByTagName("Radius_oben_links")
            Nahtparam(12) = nodes.Item(0).InnerText

            nodes = dokument.GetElementsByTagName("Radius_unten_links")
            Nahtparam(13) = nodes.Item(0).InnerText

            nodes = dokument.GetElementsByTagName("Radius_oben_rechts")
            Nahtparam(14) = nodes.Item(0).InnerText

            nodes = dokument.GetElementsByTagName("Radius_unten_rechts")
            Nahtparam(15) = nodes.Item(0).InnerText

            nodes = dokument.GetElementsByTagName("Nahtbreite_oben")
            Nahtparam(16) = nodes.Item(0).InnerText

            nodes = dokument.GetElementsByTagName("Nahtbreite_unten")
            Nahtparam(17) = nodes.Item(0).InnerText

            nodes = dokument.GetElementsByTagName("dy_Mass")
            Nahtparam(18) = nodes.Item(0).InnerText

            nodes = dokument.GetElementsByTagName("Rotation")
            Nahtparam(19) = nodes.Item(0).InnerText

            nodes = dokument.GetElementsByTagName("Zoom")
            Nahtparam(20) = nodes.Item(0).InnerText

            nodes = dokument.GetElementsByTagName("Steg_rechts")
            Nahtparam(21) = nodes.Item(0).InnerText

            nodes = dokument.GetElementsByTagName("Nahtlaenge")
            Nahtparam(22) = nodes.Item(0).InnerText

            nodes = dokument.GetElementsByTagName("Spezifisches_Gewicht")
            Nahtparam(23) = nodes.Item(0).InnerText

            nodes = dokument.GetElementsByTagName("x0")
            Nahtparam(25) = nodes.Item(0).InnerText

            nodes = dokument.GetElementsByTagName("y0")
            Nahtparam(26) = nodes.Item(0).InnerText


            nodes = dokument.GetElementsByTagName("Nahtart1")
            Nahtparam(27) = nodes.Item(0).InnerText

            nodes = dokument.GetElementsByTagName("Nahtart2")
            Nahtparam(28) = nodes.Item(0).InnerText

            'Aussehen der Naht
            nodes = dokument.GetElementsByTagName("Kehlnaht_Winkel")
            Nahtparam(31) = nodes.Item(0).InnerText

            nodes = dokument.GetElementsByTagName("Ausrichtung")
            Nahtparam(32) = nodes.Item(0).InnerText

            nodes = dokument.GetElementsByTagName("dxmass")
            Nahtparam(33) = nodes.Item(0).InnerText

            nodes = dokument.GetElementsByTagName("I_Art")
            Nahtparam(34) = nodes.Item(0).InnerText

            nodes = dokument.GetElementsByTagName("dx_1")
            Nahtparam(35) = nodes.Item(0).InnerText

            nodes = dokument.GetElementsByTagName("dx_2")
            Nahtparam(36) = nodes.Item(0).InnerText

            nodes = dokument.GetElementsByTagName("Badsicherung")
            Nahtparam(37) = nodes.Item(0).InnerText

            nodes = dokument.GetElementsByTagName("a_Mass_links")
            Nahtparam(38) = nodes.Item(0).InnerText

            nodes = dokument.GetElementsByTagName("a_Mass_rechts")
            Nahtparam(39) = nodes.Item(0).InnerText


            'Welche Nahtart
            nodes = dokument.GetElementsByTagName("Nahtart")
            ' Must match one of the names tested in Draw exactly, including the umlaut in
            ' Bördelnaht.
            Nahtart = nodes.Item(0).InnerText

            'Anzahl der Raupen
            nodes = dokument.GetElementsByTagName("Raupennummer")
            ' Converted implicitly from text; non-numeric text throws.
            Dim anzahl As Integer = nodes.Item(0).InnerText

            'jede Raupe braucht drei Punkte im Dokument
            If anzahl < 0 OrElse (anzahl > 1 AndAlso CLng(anzahl) * 3 + 1 > dokument.GetElementsByTagName("*").Count) Then
                ' Rejects negative counts. For more than one bead, it also rejects counts needing
                ' more than the document's total element count, of any tag, as 3n + 1. For
                ' example, n = 5 needs at least 16 elements. CLng keeps the product from
                ' overflowing Integer.
                Throw New XmlException("Raupennummer passt nicht zu den Raupen im Dokument.")
            End If

            Raupennummer = anzahl

            ' Slots run 0 to 3n + 1; the loop below fills 0 to 3n, and with n of 0 or 1 every slot
            ' stays an empty point.
            ReDim Raupen(anzahl * 3 + 1)

            'Wenn Raupe vorhanden
            If anzahl > 1 Then

                'aufzeichnen der Raupenmittelpunkte
                For i As Integer = 1 To anzahl * 3 + 1
                    ' Each RaupeK holds x and y separated by a comma, e.g. text 12,34 gives X = 12
                    ' and Y = 34; these values never pass through NormalizeInput.
                    nodes = dokument.GetElementsByTagName("Raupe" & i)

                    Dim RaupenPos(2) As String
                    RaupenPos = nodes(0).InnerText.Split(",")

                    Raupen(i - 1).X = CInt(RaupenPos(0))
                    Raupen(i - 1).Y = CInt(RaupenPos(1))
                Next i

                'Bezeichnung der Raupen 
                For i As Integer = 1 To Raupennummer - 1
                    nodes = dokument.GetElementsByTagName("Raupenbezeichnung" & i)

                    ' Grows the array one slot per label while keeping earlier labels; labels 1 to
                    ' n - 1 match the beads Draw iterates.
                    ReDim Preserve Numerierung(i)

                    Numerierung(i) = nodes.Item(0).InnerText

                Next

            End If

        End If

        ' Runs after every call, also when inhalt was empty.
        NormalizeInput()

    End Sub

    ''' <summary>
    ''' Example under a culture with a decimal comma: 2.5 and 2,5 both become 2,5, so the seam
    ''' classes' implicit conversions, which use the current culture, read 2.5.
    ''' </summary>
    Private Sub NormalizeInput()
        'Inputs can have either "." or "," in it. Replace all "," and "." to the current NumberDecimalSeparator

        Dim currentDecimalSeparator As String = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        For i As Integer = 0 To Nahtparam.Length - 1
            ' In VB an empty string compares equal to Nothing, so both unset and empty entries are
            ' skipped.
            If Not Nahtparam(i) = Nothing Then
                Nahtparam(i) = Nahtparam(i).Replace(",", currentDecimalSeparator)
                Nahtparam(i) = Nahtparam(i).Replace(".", currentDecimalSeparator)
            End If
        Next
    End Sub
End Class
