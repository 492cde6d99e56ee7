' Signs in to MailUp with a username and password, shows the resulting token, and then fills a
' chain of combo boxes: console lists, then the groups of the chosen list, then the recipients of
' the chosen group. All calls share one MailUp client built from app settings. mailUpInstance2 is
' pointed at that client only when lists or groups load, and the recipients button reads it, so
' login and list loading must come first. Each lookup through MailUpMethod returns an
' Integer-to-String dictionary, bound with Key as the value and Value as the shown text.
Imports System.Configuration

Public Class FrmImportNewContact

#Region "Proprieta' "

    Dim urlConsoleLite As String = ""
    ''' <summary>
    ''' Created once with the form from three app settings, so the token obtained at login stays on
    ''' this same instance for every later call.
    ''' </summary>
    Dim APIClient As New MailUp.MailUpClient(ConfigurationManager.AppSettings("MailUpClientID"), ConfigurationManager.AppSettings("MailUpClientSecret"), ConfigurationManager.AppSettings("MailUpCallbackUri"))
    ''' <summary>
    ''' Stays Nothing until LoadAllConsoleList or LoadGroupsConsoleList assigns APIClient to it.
    ''' </summary>
    Dim mailUpInstance2 As MailUp.MailUpClient

#End Region

#Region "Accesso Console "   ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    Private Sub BtnAccess_Click(sender As Object, e As EventArgs) Handles BtnAccess.Click
        ' The check uses untrimmed lengths, so a field holding only spaces passes. For user "u"
        ' and password "p", the URL ends in "?USER=u&PASSWORD=p&fromAdmin=1".
        If TxtUserConsoleLite.TextLength > 0 And TxtPswConsoleLite.TextLength > 0 And TxtUrlConsoleLite.TextLength > 0 Then

            urlConsoleLite = TxtUrlConsoleLite.Text.Trim & "?USER=" & TxtUserConsoleLite.Text.Trim & "&PASSWORD=" & TxtPswConsoleLite.Text.Trim & "&fromAdmin=1"

        End If

        Try
            ' Only user and password are required here; an empty URL field does not stop the
            ' login.
            If TxtUserConsoleLite.TextLength > 0 And TxtPswConsoleLite.TextLength > 0 Then

                LblToken.Text = LogOnMailUp(TxtUserConsoleLite.Text.Trim, TxtPswConsoleLite.Text.Trim)

            Else
                MessageBox.Show("Parametri di accesso NON configurati in ''DatiAzienda''!", "Configurazione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            ' This runs only after a login with both credentials filled.
            TxtIDAzienda.Text = clsData.accessMailUp(3).ToString.Trim
            LoadAllConsoleList(CmbConsoleLists)

        Catch exMailUp As MailUp.MailUpException

            ' MailUp errors show the library's message under a fixed heading, while other
            ' exceptions show only their own message.
            MessageBox.Show("Parametri di accesso non configurati correttamente!" & Environment.NewLine & exMailUp.Message.ToString, _
                            "Configurazione", MessageBoxButtons.OK, MessageBoxIcon.Warning)

        Catch ex As Exception

            MessageBox.Show(ex.Message.ToString, "Configurazione", MessageBoxButtons.OK, MessageBoxIcon.Warning)

        End Try
    End Sub

#End Region

#Region "Gestione Liste ------------------------------------------------------------------------------------------"
    ''' <summary>
    ''' Carica combo con tutte le liste configurate in Mailup. Filtrate per codice Azienda/Azienda se specificato
    ''' </summary>
    ''' <param name="mCmbLists"></param>
    ''' <remarks></remarks>
    Private Sub LoadAllConsoleList(ByVal mCmbLists As ComboBox, Optional mFilterByCodAz As String = "")
        Dim lists As Dictionary(Of Integer, String)

        mailUpInstance2 = APIClient

        ' The optional filter is passed through unchanged, so the empty default reaches
        ' LoadConsoleList as an empty string.
        lists = MailUpMethod.LoadConsoleList(mailUpInstance2, mFilterByCodAz)
        ' ToList turns the dictionary into KeyValuePair items, so SelectedValue yields the Integer
        ' key.
        mCmbLists.DataSource = lists.ToList
        mCmbLists.DisplayMember = "Value"
        mCmbLists.ValueMember = "Key"
    End Sub

    Private Sub LoadGroupsConsoleList(ByVal mCmbGroups As ComboBox, ByVal mFilterIdList As String)
        Dim lists As Dictionary(Of Integer, String)

        mailUpInstance2 = APIClient

        ' The ID arrives as text and is converted back with CInt, so non-numeric text throws
        ' before any MailUp call.
        lists = MailUpMethod.LoadGroups(mailUpInstance2, CInt(mFilterIdList), "")
        mCmbGroups.DataSource = lists.ToList
        mCmbGroups.DisplayMember = "Value"
        mCmbGroups.ValueMember = "Key"
    End Sub

#End Region

#Region "Utility  --------------------------------------------------------------------------------------------------"

    ''' <summary>
    ''' Returns the text for LblToken: "Token: " plus the token when the client holds one after
    ''' logon, otherwise "Accesso non effettuato".
    ''' </summary>
    Private Function LogOnMailUp(ByVal mUser As String, mPsw As String) As String

        Dim mailupInstance As MailUp.MailUpClient = APIClient
        Dim mAccess As String = ""

        If mailupInstance IsNot Nothing Then
            mailupInstance.LogOnWithUsernamePassword(mUser, mPsw)
        End If

        If mailupInstance IsNot Nothing And mailupInstance.AccessToken IsNot Nothing Then
            mAccess = "Token: " & mailupInstance.AccessToken
        Else
            mAccess = "Accesso non effettuato"
        End If

        Return mAccess

    End Function

#End Region

#Region "Grupppi / Con"
    ''' <summary>
    ''' This stays empty because group loading runs in SelectionChangeCommitted, which WinForms
    ''' raises only on a user choice and not when DataSource is set in code.
    ''' </summary>
    Private Sub CmbConsoleLists_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CmbConsoleLists.SelectedIndexChanged
    End Sub

    Private Sub CmbGroups_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CmbGroups.SelectedIndexChanged
        ' Convert.ToString turns a Nothing selection into an empty string rather than throwing.
        TxtIDGroup.Text = Convert.ToString(CmbGroups.SelectedValue)
    End Sub

    Private Sub BtnRecipientsSelectGroups_Click(sender As Object, e As EventArgs) Handles BtnRecipientsSelectGroups.Click

        Dim RecipientGroup As New Dictionary(Of Integer, String)
        Dim idGroup As Integer

        ' With no selected group, SelectedIndex is -1 and the recipient combo keeps its old
        ' contents.
        If CmbGroups.SelectedIndex >= 0 Then
            idGroup = CInt(CmbGroups.SelectedValue)
            RecipientGroup = MailUpMethod.LoadRecipientGroup(mailUpInstance2, idGroup)

            CmbRecipientsGroup.DataSource = RecipientGroup.ToList
            CmbRecipientsGroup.DisplayMember = "Value"
            CmbRecipientsGroup.ValueMember = "Key"
        End If
    End Sub

    Private Sub CmbConsoleLists_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles CmbConsoleLists.SelectionChangeCommitted

        ' '''''''' COMBOX CONSOLE LISTE COMPLETAR_ ELENCO GRUPPI '''''''''''''''''''''''''''
        TxtIDListLite.Text = CmbConsoleLists.SelectedValue.ToString

        If TxtIDListLite.TextLength > 0 Then
            ' The CInt round trip normalises the ID, so "007" becomes "7".
            LoadGroupsConsoleList(CmbGroups, CInt(TxtIDListLite.Text).ToString)
        End If
    End Sub
#End Region

End Class
