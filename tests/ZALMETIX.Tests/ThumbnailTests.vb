' The family browser's thumbnails: the preview image that a family file keeps.
Imports System.Drawing.Imaging
Imports OpenMcdf

Public Class ThumbnailTests

    ''' <summary>
    ''' Writes a compound file holding one stream with the given name and bytes, standing in for a
    ''' family file.
    ''' </summary>
    Private Shared Function FamilyFile(stream As String, content As Byte()) As String
        Dim file = Path.GetTempFileName
        Using root = RootStorage.Create(file)
            Using s = root.CreateStream(stream)
                s.Write(content, 0, content.Length)
            End Using
        End Using
        Return file
    End Function

    <Fact>
    Public Sub ThumbnailReadsThePreviewPictureOfAFamilyFile()
        Dim png As New MemoryStream
        Using picture As New Bitmap(8, 8)
            Graphics.FromImage(picture).Clear(Color.Red)
            picture.Save(png, ImageFormat.Png)
        End Using
        ' The preview stream holds three other bytes before the picture data.
        Dim family = FamilyFile("RevitPreview4.0", New Byte() {1, 2, 3, 137, 80}.Concat(png.ToArray).ToArray)

        Dim thumb = New Global.ZALMETIX.ZALMETIX.ThumbnailCreator(32, 32).GetThumbNail(family)

        ' The 8x8 red picture comes back scaled to the creator's 32x32, red at its centre.
        Assert.Equal(New Size(32, 32), thumb.Size)
        Assert.Equal(Color.Red.ToArgb, thumb.GetPixel(16, 16).ToArgb)
        Dim creator = New Global.ZALMETIX.ZALMETIX.ThumbnailCreator(32, 32)
        ' A file without the preview stream, and a preview stream with no picture in it, both
        ' throw.
        Assert.ThrowsAny(Of Exception)(Sub() creator.GetThumbNail(FamilyFile("Contents", png.ToArray)))
        Assert.ThrowsAny(Of Exception)(Sub() creator.GetThumbNail(FamilyFile("RevitPreview4.0", {1, 2, 3})))
    End Sub

End Class
