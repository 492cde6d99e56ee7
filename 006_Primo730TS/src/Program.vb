' Starts the desktop app and shapes its main document form before showing it. Main derives every
' shared path from two directory levels above the executable, and it refuses to start unless
' Primo.exe sits in that folder. The form is then prepared in a set order: anchor the grid, size
' the form against the primary screen, then centre it. Centring only works after sizing, because
' it reads the form's final width and height.
Imports Microsoft.VisualBasic.FileIO
Imports System.ServiceModel
Imports Primo_730TS.Service_TS
Imports System.IO
Imports System.Xml.Schema

Public Class Program
    '
    ' definisce filtro parametrizzazioni Generali Main Form
    '
    Public Shared myParGenConfig As String = IO.Directory.GetParent(Application.StartupPath).ToString
    Public INI As clsFileIni
    Public Shared OptionalSpecialFilter() As String
    '
    ' PATH PER APPLICATION AND EXE
    '
    Public Shared MainPathApp As String = ""
    Public Shared MainPathExe As String = ""

    'SUB MAIN PRIMO------------------------------------------------------------------------------------------------------------------------------------------'
    '                                                                                                                                                     '
    '   PRIMA NAME SUB MAIN PRIMO                                                                                                                         '
    '                                                                                                                                                     '
    '--------------------------------------------------------------------------------------------------------------------------------------------------------'
    <STAThread()>
    Public Shared Sub Main()
        Try
            Application.EnableVisualStyles()
            Application.SetCompatibleTextRenderingDefault(False)
            Dim PathPrimoExe As String = Application.ExecutablePath
            Dim pathfinal As String = New IO.FileInfo(Application.ExecutablePath).DirectoryName
            Dim di As DirectoryInfo = Directory.GetParent(pathfinal)
            ' Example: for C:\A\B\C\x.exe, pathfinal is C:\A\B\C, di is C:\A\B and di.Parent is
            ' C:\A, which becomes MainPathApp.
            MainPathApp = Convert.ToString(di.Parent.FullName)
            PathPrimoExe = Convert.ToString(di.Parent.FullName) & "\Primo.exe"
            MainPathExe = PathPrimoExe
            myParGenConfig = Convert.ToString(di.Parent.FullName) & "\ParGen.cnf"
            Dim MyMainForm As New FrmDoc
            ' Nothing is shown unless Primo.exe exists in the folder two levels above this
            ' executable.
            If File.Exists(PathPrimoExe) = True Then
                '
                ' POSIZIONO IL FORM ALLE DIMENSIONI DELLO SCREEN
                '
                Program.CostruzioneControlli(MyMainForm)
                ' Sizing has to come before centring, since PlaceCenterScreen uses the new width
                ' and height.
                Program.StartPositionForm(MyMainForm)
                Program.PlaceCenterScreen(MyMainForm)
                Application.Run(MyMainForm)
            Else
                MessageBox.Show("Primo.exe non presente!")
                Exit Sub
            End If
        Catch ex As Exception
            ' Exceptions with this one HResult end silently, and every other one is reported in a
            ' message box.
            If (ex.HResult <> -2146233033) Then
                MessageBox.Show("Errore in Program - " + ex.Message)
            End If
        End Try

    End Sub

    Public Shared Sub PlaceLowerRight(ByRef mForm As Form)
        ' Uses the screen that contains the form's current top-left corner, so on multiple
        ' monitors it stays on that screen.
        Dim mScreen As System.Windows.Forms.Screen = System.Windows.Forms.Screen.FromPoint(mForm.Location)
        ' Leaves a 10-pixel gap from the right edge and sits flush with the bottom of the working
        ' area.
        mForm.Location = New System.Drawing.Point(mScreen.WorkingArea.Right - mForm.Width - 10, mScreen.WorkingArea.Bottom - mForm.Height)
    End Sub

    Public Shared Sub PlaceCenterScreen(ByRef mForm As Form)
        ' Example: a 1920x1040 working area and a 1632x936 form give the location (144, 52). Only
        ' primary-screen sizes are used, so a working area that does not start at 0,0 is not
        ' offset.
        mForm.Location = New System.Drawing.Point((System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width - mForm.Width) / 2, (System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height - mForm.Height) / 2)
    End Sub

    Public Shared Sub StartPositionForm(ByRef mForm As Form)
        FormSizeOnScreen(mForm)
    End Sub

    Public Shared Function FullscreenTheForm(ByVal mFrm As Form)
        Return 0
    End Function

    Public Shared Sub FormSizeOnScreen(mForm As Form)
        ' Obtain the area available on the primary screen, factoring in
        ' things like Windows Taskbar, etc.
        ' 
        Dim nWidth As Integer = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width
        Dim nHeight As Integer = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height
        ' The 15% width and 10% height cuts are computed as Double and converted back to Integer.
        ' Example: 1920x1040 becomes 1632x936.
        nWidth = nWidth - ((nWidth * 15 / 100))
        nHeight = nHeight - ((nHeight * 10 / 100))
        mForm.Size = New System.Drawing.Size(nWidth, nHeight)
    End Sub
    Public Shared Sub CostruzioneControlli(ByVal mFrm As FrmDoc)
        '
        '   CUSTOM DGV DOCUMENT
        '
        mFrm.DGVDocument.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
    End Sub
End Class
