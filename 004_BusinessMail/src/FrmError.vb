Public Class FrmError

    'Traccia la variabile passata al form
    Private errorText As String

    Public Sub New(ByVal newText As String)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        errorText = newText

    End Sub

    Private Sub FrmError_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Replaces the designer text "Errore:" on first show; Nothing leaves the label empty.
        LblErrore.Text = errorText
    End Sub
End Class
