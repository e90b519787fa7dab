' Fills the palette from a sign folder: for each drawing (*.dwg) in name order it reads the preview
' image that the drawing holds, adds it at 70×70 to imageListLarge, adds a DataGridView1 row
' (image, file name without extension) and the drawing's full path to ListBox1 at the same index.
' A drawing without a readable preview gets its row with a blank image.
Imports System.IO

Public Class ThumbnailReader

    Public Shared Sub ProcessDirectory(root As String)
        Dim datoteke As String() = Directory.GetFiles(root, "*.dwg")
        Array.Sort(datoteke, StringComparer.OrdinalIgnoreCase)
        For Each datoteka As String In datoteke
            imageListLarge.Images.Add(citaj_sliku(datoteka))
            mypalleteWD.DataGridView1.Rows.Add(imageListLarge.Images(imageListLarge.Images.Count - 1), Path.GetFileNameWithoutExtension(datoteka))
            mypalleteWD.ListBox1.Items.Add(datoteka)
        Next
    End Sub

    ''' <summary>
    ''' The 4-byte address at byte 0x0D of the header points to the image section: a 16-byte
    ''' sentinel, the 4-byte section size, the entry count, then per entry a code byte (2 BMP as a
    ''' DIB without file header, 6 PNG), the 4-byte start in the file and the 4-byte size.
    ''' </summary>
    Private Shared Function citaj_sliku(datoteka As String) As Image
        Try
            Dim b As Byte() = File.ReadAllBytes(datoteka)
            Dim pos As Integer = BitConverter.ToInt32(b, &HD) + 16 + 4
            Dim broj As Integer = b(pos)
            For i = 0 To broj - 1
                Dim kod As Byte = b(pos + 1 + i * 9)
                Dim pocetak As Integer = BitConverter.ToInt32(b, pos + 2 + i * 9)
                Dim velicina As Integer = BitConverter.ToInt32(b, pos + 6 + i * 9)
                Dim podaci As Byte() = New Byte(velicina - 1) {}
                Array.Copy(b, pocetak, podaci, 0, velicina)
                If kod = 2 Then
                    ' A DIB gets the 14-byte file header that Image.FromStream needs; the pixels
                    ' start after the info header and the palette of 8-bit and smaller images.
                    Dim bitova As Integer = BitConverter.ToInt16(podaci, 14)
                    Dim boja As Integer = BitConverter.ToInt32(podaci, 32)
                    If bitova <= 8 AndAlso boja = 0 Then boja = 1 << bitova
                    If bitova > 8 Then boja = 0
                    Dim zaglavlje As New MemoryStream
                    Dim w As New BinaryWriter(zaglavlje)
                    w.Write(New Byte() {AscW("B"c), AscW("M"c)})
                    w.Write(14 + velicina)
                    w.Write(0)
                    w.Write(14 + BitConverter.ToInt32(podaci, 0) + boja * 4)
                    w.Write(podaci)
                    Return New Bitmap(Image.FromStream(New MemoryStream(zaglavlje.ToArray())))
                ElseIf kod = 6 Then
                    Return New Bitmap(Image.FromStream(New MemoryStream(podaci)))
                End If
            Next
        Catch ex As Exception
        End Try
        Return New Bitmap(70, 70)
    End Function
End Class
