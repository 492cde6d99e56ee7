Namespace Entity
''' <summary>
''' A message as the console API takes it when one is created. JavaScriptSerializer writes the
''' property names as they are, so they must keep the service's spelling.
''' </summary>
Public Class EmailMessageItemDTO
    Public Property Subject As String
    Public Property idList As Integer
    Public Property Content As String
    Public Property Embed As Boolean
    Public Property IsConfirmation As Boolean
    Public Property Fields As List(Of EmailDynamicFieldDTO)
    Public Property Notes As String
    Public Property Tags As List(Of EmailTagDTO)
    Public Property TrackingInfo As EmailTrackingInfoDTO
End Class

''' <summary>
''' A message tag; messages are sent with an empty list of them.
''' </summary>
Public Class EmailTagDTO
End Class

''' <summary>
''' Link tracking of a message: on or off, the protocols tracked and extra query parameters.
''' </summary>
Public Class EmailTrackingInfoDTO
    Public Property CustomParams As String
    Public Property Enabled As Boolean
    Public Property Protocols As List(Of String)
End Class
End Namespace
