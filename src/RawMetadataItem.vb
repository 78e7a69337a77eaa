''' <summary>
''' This class Stores raw metadata item from the Image
''' </summary>
Public Class RawMetadataItem
    ''' <summary>
    ''' Gets the location identifier Path for the this item.
    ''' </summary>
    Public location As String
    ''' <summary>
    ''' Gets or sets the value for this item
    ''' </summary>
    Public value As Object 'Frame.GetPropertyByQuery
    ''' <summary>
    ''' Gets or sets the numeric identifier for the value contained in the value property,
    ''' </summary>
    Public type As Integer 'ExifTags.Type
End Class
