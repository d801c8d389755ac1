Imports System.Drawing.Imaging
Imports System.IO

Public Class TiffImage
    Private myfileName As String

    Public Sub New(ByVal fileName As String)
        myfileName = fileName
    End Sub

    Public ReadOnly Property FileName() As String
        Get
            FileName = myfileName
        End Get
    End Property


    Dim intDelay As Integer = 1000 'in miliseconds
    Public Property delay() As Integer
        Get
            delay = intDelay
        End Get
        Set(ByVal Value As Integer)
            ' Zero or negative values are ignored, so the delay keeps its last positive value.
            If Value > 0 Then intDelay = Value

        End Set
    End Property

    Public ReadOnly Property PageCount() As Integer
        Get
            ' The file is opened again on every read, and released before the count returns.
            Using tiffImage As Image = Image.FromFile(FileName)
                Dim objGuid As Guid = tiffImage.FrameDimensionsList(0)
                Dim objDimension As New FrameDimension(objGuid)
                Dim total As Integer = tiffImage.GetFrameCount(objDimension)
                PageCount = total
            End Using
        End Get
    End Property


    Public Function GetSpecificPage(ByVal pageNumber As Integer) As Image

        Using tiffImage As Image = Image.FromFile(FileName), ms As New MemoryStream()

            Dim objGuid As Guid = tiffImage.FrameDimensionsList(0)
            Dim objDimension As New FrameDimension(objGuid)
            ' Pages count from zero, so valid numbers run from 0 to PageCount - 1.
            tiffImage.SelectActiveFrame(objDimension, pageNumber)
            ' Saving writes only the active frame, so the returned picture holds just this one
            ' page.
            tiffImage.Save(ms, Imaging.ImageFormat.Bmp)
            ' An image read from a stream needs that stream for its whole life, so the caller gets
            ' a copy that holds its own pixels.
            Using newImage As Image = Image.FromStream(ms)
                GetSpecificPage = New Bitmap(newImage)
            End Using
        End Using


    End Function

End Class
