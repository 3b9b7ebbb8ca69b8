Public Class ImportDrawing1xTests

    ' Every element WPS.File_Open reads, in its order, with a value. One bead (Raupennummer 2)
    ' needs Raupe1 to Raupe7; it is drawn through Raupe2 to Raupe4, in 400-unit canvas coordinates.
    Private Shared ReadOnly Elemente() As String = {
        "Blechdicke_links=4", "Blechdicke_rechts=4", "Spalt=1", "Steg=1", "Nahtueberhoehung=0",
        "Wurzeldurchhang=0", "Nahtmitte_links=3.5", "Nahtmitte_rechts=3.5", "Winkel_oben_links=30",
        "Winkel_unten_links=0", "Winkel_oben_rechts=30", "Winkel_unten_rechts=0", "Radius_oben_links=2",
        "Radius_unten_links=0", "Radius_oben_rechts=2", "Radius_unten_rechts=0", "Nahtbreite_oben=0",
        "Nahtbreite_unten=0", "dy_Mass=0", "Rotation=0", "Zoom=8", "Steg_rechts=1", "Nahtlaenge=100",
        "Spezifisches_Gewicht=7.85", "x0=0", "y0=0", "Nahtart1=Y", "Nahtart2=Y", "Kehlnaht_Winkel=90",
        "Ausrichtung=0", "dxmass=0", "I_Art=0", "dx_1=0", "dx_2=0", "Badsicherung=0", "a_Mass_links=3",
        "a_Mass_rechts=3", "Nahtart=", "Raupennummer=2", "Raupe1=0,0", "Raupe2=180,160", "Raupe3=200,150",
        "Raupe4=220,160", "Raupe5=0,0", "Raupe6=0,0", "Raupe7=0,0", "Raupenbezeichnung1=1"}

    Private Shared Function AlteDatei(nahtart As String, Optional ohne As String = "") As String
        Dim inhalt As String = "<WPS_Document><WPS_Document_Version>1.0</WPS_Document_Version>"
        For Each element As String In Elemente
            Dim teile() As String = element.Split("="c)
            If teile(0) = ohne Then Continue For
            If teile(0) = "Nahtart" Then teile(1) = nahtart
            inhalt &= "<" & teile(0) & ">" & teile(1) & "</" & teile(0) & ">"
        Next
        Dim pfad As String = Path.GetTempFileName()
        File.WriteAllText(pfad, inhalt & "</WPS_Document>")
        Return pfad
    End Function

    Private Shared Function Zeichne(import As ImportDrawing1x, wb As Boolean) As Bitmap
        ' 600 px wide: the 400-unit canvas is drawn at 1.5 times.
        Dim bild As New Bitmap(600, 450)
        Using g As Graphics = Graphics.FromImage(bild)
            g.Clear(Color.White)
        End Using
        If wb Then import.GetBitmapWB(bild) Else import.GetBitmapJD(bild)
        Return bild
    End Function

    Private Shared Function Zaehle(bild As Bitmap, x0 As Integer, y0 As Integer, x1 As Integer, y1 As Integer, rot As Boolean) As Integer
        Dim anzahl As Integer = 0
        For x As Integer = x0 To x1
            For y As Integer = y0 To y1
                Dim c As Color = bild.GetPixel(x, y)
                If If(rot, c.R > 200 AndAlso c.G < 80 AndAlso c.B < 80, c.R < 100 AndAlso c.G < 100 AndAlso c.B < 100) Then anzahl += 1
            Next
        Next
        Return anzahl
    End Function

    <Theory>
    <InlineData("Stumpfnaht")>
    <InlineData("Kehlnaht")>
    <InlineData("Ecknaht")>
    <InlineData("Ueberlappnaht")>
    <InlineData("Rohr")>
    <InlineData("Bördelnaht")>
    Public Sub Load_DrawsSeamInBothBitmaps_BeadOnlyInWB(nahtart As String)
        Dim pfad As String = AlteDatei(nahtart)
        Try
            Dim import As New ImportDrawing1x
            import.Load(pfad)

            Dim jd As Bitmap = Zeichne(import, False)
            Assert.True(Zaehle(jd, 0, 0, 599, 449, False) > 100, "no seam in the JD bitmap")
            Assert.Equal(0, Zaehle(jd, 0, 0, 599, 449, True))

            ' A seam routine that threw during the JD drawing clears the seam kind, so the plates
            ' would be missing here.
            Dim wb As Bitmap = Zeichne(import, True)
            Assert.True(Zaehle(wb, 0, 0, 599, 449, False) > 100, "no seam in the WB bitmap")
            ' The bead passes canvas point (200, 150), i.e. pixel (300, 225), only if the seam
            ' routine left the transform as it found it.
            Assert.True(Zaehle(wb, 297, 222, 303, 228, True) > 0, "no bead at its place")
            ' Hiding the dimensions must not move the plates: no pixel is dark in WB alone. With
            ' Spalt=1 at Zoom=8 the fillet and pipe gaps put plate 2 8 units from x0 in both.
            Dim nurInWB As Integer = 0
            For x As Integer = 0 To 599
                For y As Integer = 0 To 449
                    If Zaehle(wb, x, y, x, y, False) > Zaehle(jd, x, y, x, y, False) Then nurInWB += 1
                Next
            Next
            Assert.Equal(0, nurInWB)
        Finally
            File.Delete(pfad)
        End Try
    End Sub

    <Fact>
    Public Sub Load_FileWithoutNeededElement_ThrowsNullReference()
        Dim pfad As String = AlteDatei("Bördelnaht", "Nahtart")
        Try
            Dim import As New ImportDrawing1x
            Assert.Throws(Of NullReferenceException)(Sub() import.Load(pfad))
        Finally
            File.Delete(pfad)
        End Try
    End Sub

End Class
