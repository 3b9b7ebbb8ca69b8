' Reads a file as text into a WPS instance, which parses it. The two Get methods then render that
' parsed seam onto a caller's bitmap and differ only in the flag they pass to Draw.
Imports System.Drawing

Public Class ImportDrawing1x

    Dim wpsDokument As New WPS

    Sub Load(ByVal filename As String)

        Dim inhalt As String = ""
        Try

            Dim objReader As IO.StreamReader
            objReader = New IO.StreamReader(filename)
            inhalt = objReader.ReadToEnd()
            objReader.Close()

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

        If inhalt <> "" Then
            wpsDokument.File_Open(inhalt)
        End If

    End Sub

    Sub GetBitmapJD(ByRef bitmap As Bitmap)
        wpsDokument.Draw(bitmap, False)
    End Sub

    Sub GetBitmapWB(ByRef bitmap As Bitmap)
        wpsDokument.Draw(bitmap, True)
    End Sub

End Class
