Imports System.IO

''' <summary>
''' An image kept as the bytes of its file (PNG, JPEG ...), so that it is saved unchanged; the
''' decoded image is made when first asked for.
''' </summary>
Public Class MemoryImage

    Private m_aData() As Byte
    Private m_img As Image

    Public Sub New(ByVal aData() As Byte)
        m_aData = aData
    End Sub

    Public Sub New(ByVal strFile As String)
        Me.New(File.ReadAllBytes(strFile))
    End Sub

    ''' <summary>
    ''' Stored as PNG.
    ''' </summary>
    Public Sub New(ByVal img As Image)
        Using objStream As New MemoryStream
            img.Save(objStream, Imaging.ImageFormat.Png)
            m_aData = objStream.ToArray
        End Using
    End Sub

    ''' <summary>
    ''' The rest of the stream.
    ''' </summary>
    Public Sub New(ByVal objStream As Stream)
        Using objCopy As New MemoryStream
            objStream.CopyTo(objCopy)
            m_aData = objCopy.ToArray
        End Using
    End Sub

    ''' <summary>
    ''' intLength bytes from intOffset within the stream.
    ''' </summary>
    Public Sub New(ByVal objStream As Stream, ByVal intOffset As Long, ByVal intLength As Integer)
        objStream.Position = intOffset
        m_aData = New Byte(intLength - 1) {}
        Dim intRead As Integer = 0
        While intRead < intLength
            Dim intCount As Integer = objStream.Read(m_aData, intRead, intLength - intRead)
            If intCount <= 0 Then Throw New EndOfStreamException
            intRead += intCount
        End While
    End Sub

    Public Sub New(ByVal reader As DataReader)
        m_aData = reader.ReadBytes(reader.ReadInt32)
    End Sub

    Public Sub Save(ByVal writer As DataWriter)
        writer.Write(m_aData.Length)
        writer.Write(m_aData)
    End Sub

    Public ReadOnly Property IsNull As Boolean
        Get
            Return m_aData Is Nothing OrElse m_aData.Length = 0
        End Get
    End Property

    Public Function GetImage() As Image
        If m_img Is Nothing AndAlso Not IsNull Then
            ' Image.FromStream needs its stream for the image's lifetime; the stream is only memory.
            m_img = Image.FromStream(GetStream())
        End If
        Return m_img
    End Function

    Public Function GetStream() As Stream
        Return New MemoryStream(m_aData, False)
    End Function

    Public ReadOnly Property Size As Size
        Get
            Return GetImage.Size
        End Get
    End Property

    ''' <summary>
    ''' Replaces the image by a PNG of the given size, which it fills, scaled and cropped at the centre.
    ''' </summary>
    Public Sub ChangeToBitmap(ByVal szNew As Size)
        Dim img As Image = GetImage()
        Dim sngScale As Single = CSng(Math.Max(szNew.Width / img.Width, szNew.Height / img.Height))
        Dim szScaled As New SizeF(img.Width * sngScale, img.Height * sngScale)
        Using bmp As New Bitmap(szNew.Width, szNew.Height, Imaging.PixelFormat.Format32bppArgb)
            Using gr As Graphics = Graphics.FromImage(bmp)
                gr.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                gr.DrawImage(img, (szNew.Width - szScaled.Width) / 2, (szNew.Height - szScaled.Height) / 2, szScaled.Width, szScaled.Height)
            End Using
            Using objStream As New MemoryStream
                bmp.Save(objStream, Imaging.ImageFormat.Png)
                m_aData = objStream.ToArray
            End Using
        End Using
        m_img = Nothing
    End Sub

    ''' <summary>
    ''' The bytes are never changed in place (ChangeToBitmap replaces them), so the copy shares them.
    ''' </summary>
    Public Function Clone() As MemoryImage
        Return New MemoryImage(m_aData)
    End Function

End Class
