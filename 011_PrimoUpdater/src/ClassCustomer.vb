''' <summary>
''' The customer's news: the images to show, their temporary files and their links (one index for
''' all three), and the index of the image on screen.
''' </summary>
Public Class ClassCustomer
    Public Shared imagesMkt As New List(Of Image)
    Public Shared imagesFileNameMkt As New List(Of String)
    Public Shared imagesFileListURL As New List(Of String)
    Public Shared imageIndexMkt As Integer = 0
End Class
