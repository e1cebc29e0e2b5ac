''' <summary>
''' How the buttons of the palettes look for a user: the kind of image behind them. Each config holds
''' two, for action buttons (0) and selection buttons (1).
''' </summary>
Public Class ButtonStyle
    Inherits Datum

    Public Enum ImageTypes
        Windows
        RoundButton
        Flat
    End Enum

    ''' <summary>
    ''' The fixed ID of the default style of selection buttons.
    ''' </summary>
    Public Shared ReadOnly idSelectionDefault As New Guid("6d1d3c84-4a77-4c8e-9f3b-2b6f4bb0a701")
    Private Shared ReadOnly idActionDefault As New Guid("6d1d3c84-4a77-4c8e-9f3b-2b6f4bb0a700")

    Public ImageType As ImageTypes = ImageTypes.Windows

    ''' <summary>
    ''' Whether this is one of the default styles (not one the user chose).
    ''' </summary>
    Public ReadOnly Property IsUserDefault As Boolean
        Get
            Return ID.Equals(idSelectionDefault) OrElse ID.Equals(idActionDefault)
        End Get
    End Property

    ''' <summary>
    ''' Gives a config the default styles it lacks.
    ''' </summary>
    Public Shared Sub EnsureConfigUserDefaultsSet(ByVal objConfig As Config)
        If objConfig.ButtonStyle(0) Is Nothing Then objConfig.ButtonStyle(0) = New ButtonStyle With {.ImageType = ImageTypes.Windows, .ID = idActionDefault}
        If objConfig.ButtonStyle(1) Is Nothing Then objConfig.ButtonStyle(1) = New ButtonStyle With {.ImageType = ImageTypes.RoundButton, .ID = idSelectionDefault}
    End Sub

    ''' <summary>
    ''' The user changed: the current user's styles become the ones used.
    ''' </summary>
    Public Shared Sub SetDefaultOnUserChange()
        If Misc.AM Is Nothing Then Return
        For Each objConfig As Config In Config.User
            If objConfig IsNot Nothing Then EnsureConfigUserDefaultsSet(objConfig)
        Next
    End Sub

    Public Overrides ReadOnly Property TypeByte As Byte
        Get
            Return FileMarkers.ButtonStyle
        End Get
    End Property

    Public Overrides Sub Load(ByVal reader As DataReader)
        MyBase.Load(reader)
        ImageType = CType(reader.ReadInt32, ImageTypes)
    End Sub

    Public Overrides Sub Save(ByVal writer As DataWriter)
        MyBase.Save(writer)
        writer.Write(CInt(ImageType))
    End Sub

    Public Overrides Sub CopyFrom(ByVal objOther As Datum, ByVal eDepth As CopyDepth, ByVal mapID As Mapping)
        MyBase.CopyFrom(objOther, eDepth, mapID)
        ImageType = DirectCast(objOther, ButtonStyle).ImageType
    End Sub

    Public Overrides Function IdenticalTo(ByVal objOther As Datum) As Boolean
        Return MyBase.IdenticalTo(objOther) AndAlso DirectCast(objOther, ButtonStyle).ImageType = ImageType
    End Function

End Class
