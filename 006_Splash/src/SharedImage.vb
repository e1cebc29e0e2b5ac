''' <summary>
''' An image used by the shapes or pages of a document, kept once in the document however often it
''' is used; Release is called by each user that no longer needs it. A lightweight image is one of
''' the program's own resources, known by name and not stored in the document.
''' </summary>
Public Class SharedImage
    Inherits Datum

    Private m_objMemoryImage As MemoryImage
    Private m_strResourceName As String
    Private m_intUses As Integer

    Friend Sub New()
    End Sub

    Public Sub New(ByVal objImage As MemoryImage, ByVal intUses As Integer)
        m_objMemoryImage = objImage
        m_intUses = intUses
    End Sub

    Public Shared Function CreateForResource(ByVal strResourceName As String) As SharedImage
        Return New SharedImage With {.m_strResourceName = strResourceName}
    End Function

    Public ReadOnly Property IsLightweight As Boolean
        Get
            Return m_strResourceName IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property ResourceName As String
        Get
            Return m_strResourceName
        End Get
    End Property

    Public ReadOnly Property MemoryImage As MemoryImage
        Get
            Return m_objMemoryImage
        End Get
    End Property

    Private ReadOnly m_colSized As New Dictionary(Of Integer, Image)

    ''' <summary>
    ''' The image, or with intSize a copy no larger than intSize pixels either way (kept for reuse).
    ''' </summary>
    Public Function GetImage(Optional ByVal intSize As Integer = 0) As Image
        Dim img As Image
        If IsLightweight Then
            img = DirectCast(GUIUtilities.RM.GetObject(m_strResourceName), Image)
        Else
            img = m_objMemoryImage.GetImage
        End If
        If intSize <= 0 OrElse img Is Nothing OrElse (img.Width <= intSize AndAlso img.Height <= intSize) Then Return img
        If Not m_colSized.ContainsKey(intSize) Then
            Dim szSmall As New Size(intSize, intSize)
            GUIUtilities.CalcDestSize(img.Size, szSmall, 1)
            m_colSized.Add(intSize, GUIUtilities.ResizeImage(img, New Size(Math.Max(1, szSmall.Width), Math.Max(1, szSmall.Height))))
        End If
        Return m_colSized(intSize)
    End Function

    Public ReadOnly Property Size As Size
        Get
            Return GetImage.Size
        End Get
    End Property

#Region " Use count "
    Public ReadOnly Property Uses As Integer
        Get
            Return m_intUses
        End Get
    End Property

    Public Sub AddUse()
        m_intUses += 1
    End Sub

    Public Sub Release()
        If m_intUses > 0 Then m_intUses -= 1
    End Sub
#End Region

#Region " Datum "
    Public Overrides ReadOnly Property TypeByte As Byte
        Get
            Return FileMarkers.SharedBitmap
        End Get
    End Property

    Public Overrides Sub Load(ByVal reader As DataReader)
        MyBase.Load(reader)
        m_intUses = reader.ReadInt32
        m_objMemoryImage = New MemoryImage(reader)
    End Sub

    Public Overrides Sub Save(ByVal writer As DataWriter)
        If IsLightweight Then Throw New InvalidOperationException("A resource image is not saved in a document")
        MyBase.Save(writer)
        writer.Write(m_intUses)
        m_objMemoryImage.Save(writer)
    End Sub

    Public Overrides Sub CopyFrom(ByVal objOther As Datum, ByVal eDepth As CopyDepth, ByVal mapID As Mapping)
        MyBase.CopyFrom(objOther, eDepth, mapID)
        Dim objOtherImage As SharedImage = DirectCast(objOther, SharedImage)
        m_objMemoryImage = objOtherImage.m_objMemoryImage
        m_strResourceName = objOtherImage.m_strResourceName
        m_intUses = objOtherImage.m_intUses
    End Sub
#End Region

End Class
