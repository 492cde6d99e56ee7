' Shows the mail-marketing form only if Primo.exe sits two folders above the executable's folder,
' and it stores that folder and the Primo.exe and ParGen.cnf paths in shared fields. Main sets up
' the controls, sizes the form and then centres it; centring comes last because it reads the final
' size. A startup exception is reported in a message box.
Imports System.IO
Imports System.Windows

Public Class Program
    ''' <summary>
    ''' Main later replaces this with the ParGen.cnf path.
    ''' </summary>
    Public Shared myParGenConfig As String = Directory.GetParent(Application.StartupPath).ToString
    Public Shared MainPathApp As String = ""
    Public Shared MainPathExe As String = ""
    Public Shared OptionalSpecialFilter() As String
    Public INI As clsFileIni

    <STAThread()>
    Public Shared Sub Main()

        Try

            Application.EnableVisualStyles()
            Application.SetCompatibleTextRenderingDefault(False)


            Dim pstr As String = Application.ExecutablePath

            ' di is the parent of the executable's folder. For C:\App\bin\Release\x.exe, di is
            ' C:\App\bin and MainPathApp becomes C:\App.
            Dim di As DirectoryInfo = Directory.GetParent(New FileInfo(Application.ExecutablePath).DirectoryName)

            MainPathApp = Convert.ToString(di.Parent.FullName)
            pstr = Convert.ToString(di.Parent.FullName) & "\Primo.exe"
            MainPathExe = pstr
            myParGenConfig = Convert.ToString(di.Parent.FullName) & "\ParGen.cnf"

            Dim obj As FrmMailMarketing = New FrmMailMarketing

            If File.Exists(pstr) Then
                CostruzioneControlli(obj)
                StartPositionForm(obj)
                PlaceCenterScreen(obj)
                Application.Run(obj)
            Else
                MessageBox.Show("Primo.exe non presente!")
            End If

        Catch ex As Exception

            MessageBox.Show("Errore in Program - " & ex.Message)
        End Try
    End Sub

    Public Shared Sub PlaceLowerRight(ByRef mForm As System.Windows.Forms.Form)
        'Screen.FromControl also available, and there are others
        Dim objCurrentScreen As System.Windows.Forms.Screen = System.Windows.Forms.Screen.FromPoint(mForm.Location)

        ' Uses the screen holding the form's top-left point and leaves 10 pixels on the right.
        mForm.Location = New System.Drawing.Point(objCurrentScreen.WorkingArea.Right - mForm.Width - 10, objCurrentScreen.WorkingArea.Bottom - mForm.Height)
    End Sub

    Public Shared Sub PlaceCenterScreen(ByRef mForm As System.Windows.Forms.Form)
        ' A 1632x936 form on a 1920x1040 working area lands at (144, 52).
        mForm.Location = New System.Drawing.Point((Screen.PrimaryScreen.WorkingArea.Width - mForm.Width) / 2, (Screen.PrimaryScreen.WorkingArea.Height - mForm.Height) / 2)
    End Sub

    Public Shared Sub StartPositionForm(ByRef mForm As System.Windows.Forms.Form)
        FormSizeOnScreen(mForm)
    End Sub

    Public Shared Function FullscreenTheForm(ByVal mFrm As System.Windows.Forms.Form)
        Return 0
    End Function

    Public Shared Sub FormSizeOnScreen(ByVal mForm As System.Windows.Forms.Form)
        Dim tmpWidth As Integer
        Dim tmpHeight As Integer

        tmpWidth = Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width
        tmpHeight = Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height

        ' Keeps 85% of the width and 90% of the height. For example, 1920x1040 becomes 1632x936.
        tmpWidth = tmpWidth - ((tmpWidth * 15) / 100)
        tmpHeight = tmpHeight - ((tmpHeight * 10) / 100)

        mForm.Size = New Size(tmpWidth, tmpHeight)

    End Sub

    Public Shared Sub CostruzioneControlli(ByVal mFrm As FrmMailMarketing)

        ' With all four sides anchored, these controls stretch when the form is resized
        ' afterwards.
        mFrm.DGVCustomer.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        mFrm.DGVFiltriSpeciali.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        mFrm.DGVSelectedMail.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        mFrm.TabControl1.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right

        ' Sized from the form before StartPositionForm resizes it, to fill the area right of the
        ' menu panel.
        mFrm.PanelSelectCustomer.Size = New Size(mFrm.Width - mFrm.PanelMenu.Width, mFrm.Height)
        mFrm.PanelSelectCustomer.Location = New Point(mFrm.PanelMenu.Width, 0)
        ' Only the customer-selection panel starts visible.
        mFrm.PanelSelectCustomer.Visible = True
        mFrm.PanelWriteMail.Visible = False
        mFrm.PanelImpostazioni.Visible = False
        mFrm.PanelSendMail.Visible = False

        ' LineShape3 takes LineShape1's endpoints, so both are drawn in the same place.
        mFrm.LineShape3.X1 = mFrm.LineShape1.X1
        mFrm.LineShape3.X2 = mFrm.LineShape1.X2
        mFrm.LineShape3.Y1 = mFrm.LineShape1.Y1
        mFrm.LineShape3.Y2 = mFrm.LineShape1.Y2

        mFrm.BtnMenuSelectCustomer.BackgroundImageLayout = ImageLayout.Stretch
        mFrm.BtnMenuClose.FlatAppearance.BorderSize = 0

        'Tooltips
        Dim myToolTip As ToolTip = New ToolTip
        myToolTip.SetToolTip(mFrm.BtnReloadTemplate, "Ricarica Template")


    End Sub
End Class
