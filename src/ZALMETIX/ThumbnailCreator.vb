Imports System.IO
Imports OpenMcdf

Namespace ZALMETIX
''' <summary>
''' Reads the preview picture that a Revit family file, an OLE compound file, keeps in its
''' "RevitPreview4.0" stream: a header, then a PNG from its signature on. Throws when the file has
''' no such stream or no PNG in it.
''' </summary>
Public Class ThumbnailCreator
    Private ReadOnly m_width As Integer
    Private ReadOnly m_height As Integer
    Private Shared ReadOnly PngSignature As Byte() = {137, 80, 78, 71, 13, 10, 26, 10}

    Public Sub New(ByVal width As Integer, ByVal height As Integer)
        m_width = width
        m_height = height
    End Sub

    ''' <summary>
    ''' The preview scaled to the size given to New.
    ''' </summary>
    Public Function GetThumbNail(ByVal path As String) As System.Drawing.Bitmap
        Dim data As New MemoryStream()
        Using root As RootStorage = RootStorage.OpenRead(path)
            Using preview As Stream = root.OpenStream("RevitPreview4.0")
                preview.CopyTo(data)
            End Using
        End Using
        Dim bytes As Byte() = data.ToArray()
        For start As Integer = 0 To bytes.Length - PngSignature.Length
            If bytes.Skip(start).Take(PngSignature.Length).SequenceEqual(PngSignature) Then
                Using png As New MemoryStream(bytes, start, bytes.Length - start)
                    Using image As System.Drawing.Image = System.Drawing.Image.FromStream(png)
                        Return New System.Drawing.Bitmap(image, m_width, m_height)
                    End Using
                End Using
            End If
        Next
        Throw New InvalidDataException("No preview image in " & path)
    End Function
End Class
End Namespace
