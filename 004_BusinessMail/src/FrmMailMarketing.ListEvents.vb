' Event handlers for the mail marketing form: one button loads the recipients of the selected
' group into a list box, another opens the contact import form, and committing a list choice
' reloads the templates. The group button calls CreateNewGroup before loading recipients, and the
' list handler stores the chosen id in globalIdList.
Imports BusinessMail.MailUp


Partial Public Class FrmMailMarketing
    Inherits System.Windows.Forms.Form

    'Richiesto da Progettazione Windows Form


    Private Sub WBLinkFacebook_DocumentCompleted(sender As Object, e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles WBLinkFacebook.DocumentCompleted

    End Sub

    Private Sub Button4_Click(sender As System.Object, e As System.EventArgs) Handles Button4.Click

        CreateNewGroup()

        Me.Cursor = Cursors.WaitCursor
        ' Repaints now so the wait cursor shows before the blocking load.
        Refresh()

        mailUpInstance = APIClient

        ' Starts empty so the caption reads (0) when no group is selected.
        Dim Recipients As New Dictionary(Of Integer, String)

        If CmbGroups.SelectedIndex >= 0 Then
            Dim IdGroupDestination As Integer = CInt(CmbGroups.SelectedValue)

            Recipients = MailUpMethod.LoadRecipientGroup(mailUpInstance, IdGroupDestination)

            ' Each list item is a key-value pair: the box shows the name and its value is the
            ' integer id.
            LstBoxMailGroup.DataSource = Recipients.ToList()
            LstBoxMailGroup.DisplayMember = "Value"
            LstBoxMailGroup.ValueMember = "Key"
        End If
        Me.Cursor = Cursors.Arrow
        ' With 12 recipients the caption becomes "Solo Gruppo Destinatari (12)".
        Button4.Text = "Solo Gruppo Destinatari (" & Recipients.Count & ")"

    End Sub

    Private Sub BtnParametriLite_Click(sender As System.Object, e As System.EventArgs) Handles BtnParametriLite.Click

        FrmImportNewContact.Show()

    End Sub


    Private Sub CmbListNews_SelectionChangeCommitted(sender As Object, e As System.EventArgs) Handles CmbListNews.SelectionChangeCommitted

        globalIdList = CInt(CmbListNews.SelectedValue)

        ' Templates reload only for a positive id.
        If globalIdList > 0 Then
            LoadTemplate(CmbTemplate, globalIdList)
        End If

    End Sub

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Finally runs the base Dispose even if disposing components throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
