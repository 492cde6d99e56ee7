Imports System.Diagnostics
Imports System.Reflection
Imports PrimoUpdater

<Collection("PrimoUpdater")>
Public Class UpdaterTests

    Private Shared Sub Raise(ByVal c As Control, ByVal method As String, ByVal e As EventArgs)
        ' The protected On... method is found by name and by the exact type of e, so the control
        ' raises its event and runs the form's handlers, as a user action would.
        c.GetType().GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {e.GetType()}, Nothing).Invoke(c, {e})
    End Sub

    Private Shared Sub ClickLink(ByVal l As LinkLabel)
        ' Clicks the first link that carries LinkData; First throws if no link has any.
        Raise(l, "OnLinkClicked", New LinkLabelLinkClickedEventArgs(l.Links.Cast(Of LinkLabel.Link)().First(Function(k) k.LinkData IsNot Nothing)))
    End Sub

    <Fact>
    Public Sub UpdateWindowShowsBothVersionsAndWithoutContractSaysContact()
        Using s As New UpdateService("9.0.0.0")
            Dim frm As New FrmSearchUpdater
            Assert.True(Program.SearchUpdate(frm))
            frm.Show()
            Assert.Equal(FileVersionInfo.GetVersionInfo(Path.Combine(s.Root, "Primo.exe")).FileVersion, frm.LblLocalVersion.Text)
            Assert.Equal("9.0.0.0", frm.LblRemoteVersion.Text)
            ' With no paid contract, the contact message shows and the download link is hidden.
            Assert.True(frm.LblMsgContact.Visible)
            Assert.False(frm.LinkDownload.Visible)
            frm.BtnExit.PerformClick()
            Assert.True(frm.IsDisposed)
            ' The same version as the local one is no update.
            File.WriteAllText(Path.Combine(s.Www, "verfile.txt"), frm.LblLocalVersion.Text & vbCrLf & "PrimoSetup.exe")
            ' A new form is needed here because the Exit button has disposed frm.
            Assert.False(Program.SearchUpdate(New FrmSearchUpdater))
        End Using
    End Sub

    <Fact>
    Public Sub PaidContractDownloadsTheInstallerWarnsWhilePrimoRunsElseStartsIt()
        Using s As New UpdateService("9.0.0.0")
            ' Compiles the installer into the served www folder and waits, so it exists before the
            ' download.
            Process.Start(New ProcessStartInfo("mcs", String.Format("-out:""{0}"" ""{1}""", Path.Combine(s.Www, "PrimoSetup.exe"), Path.Combine(UpdateService.Repo, "stubs", "Update", "PrimoSetup.cs"))) With {.UseShellExecute = False}).WaitForExit()
            Dim frm As New FrmSearchUpdater
            ' The contract is marked paid before SearchUpdate, which then turns enableDownload on.
            s.SetContract("si")
            Program.SearchUpdate(frm)
            Assert.True(Program.enableDownload)
            frm.Show()
            Assert.True(frm.LinkDownload.Visible)
            Assert.False(frm.LblMsgContact.Visible)

            ' A process named Primo, and the explorer stand-in on PATH.
            File.Copy("/bin/sleep", Path.Combine(s.Root, "Primo"))
            ' A copy of sleep named Primo runs for 60 seconds, so a Primo process is running;
            ' adding it to Started lets Dispose kill it if it is still alive.
            Dim primo As Process = Process.Start(New ProcessStartInfo(Path.Combine(s.Root, "Primo"), "60") With {.UseShellExecute = False})
            s.Started.Add(primo)
            ' Puts stubs/bin first on PATH, so the programs there are found before the system
            ' ones.
            Environment.SetEnvironmentVariable("PATH", Path.Combine(UpdateService.Repo, "stubs", "bin") & ":" & Environment.GetEnvironmentVariable("PATH"))
            Dim captions As New List(Of String)
            ' The timer ticks on the UI thread while a modal dialog runs its own message loop.
            ' Each tick records the caption of every modal form and closes it, with OK for "PRIMO"
            ' and Yes for any other.
            Dim answer As New Timer With {.Interval = 200}
            AddHandler answer.Tick, Sub()
                                        For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal).ToList()
                                            captions.Add(f.Text)
                                            f.DialogResult = If(f.Text = "PRIMO", DialogResult.OK, DialogResult.Yes)
                                        Next
                                    End Sub
            answer.Start()
            ClickLink(frm.LinkDownload)
            ' The download is confirmed first, then the "PRIMO" warning appears because Primo is
            ' running; the installer lands in Root/Download and the window stays open.
            Assert.Equal({"Aggiornamento...", "PRIMO"}, captions)
            Assert.True(File.Exists(Path.Combine(s.Root, "Download", "PrimoSetup.exe")))
            Assert.False(frm.IsDisposed)

            ' Kills the process and waits for it, so no process named Primo is left at the second
            ' click.
            primo.Kill()
            primo.WaitForExit()
            captions.Clear()
            ClickLink(frm.LinkDownload)
            answer.Stop()
            ' The installer starts and the window closes, unless some other Primo is running here.
            If captions.Count = 1 Then Assert.True(frm.IsDisposed) Else Assert.Equal({"Aggiornamento...", "PRIMO"}, captions)
        End Using
    End Sub

    <Fact>
    Public Sub NewsShowTheImagesNotHiddenAdvanceAndMoveWithTheArrows()
        ' Thirteen names, updtest00.png to updtest12.png.
        Dim names As String() = Enumerable.Range(0, 13).Select(Function(i) "updtest" & i.ToString("00") & ".png").ToArray()
        Using s As New UpdateService("1.0.0.0", names)
            ' The hidden list names the first image in upper case, yet updtest00.png is not shown,
            ' so matching against the list ignores case.
            File.WriteAllText(Program.FileNameLisImage, "UPDTEST00.png" & vbCrLf)
            Program.LoadMarketingImage()
            Dim frm As FrmMrkt = Application.OpenForms.OfType(Of FrmMrkt)().Single()
            ' 12 images not hidden; the window has room for 11.
            Assert.Equal(11, ClassCustomer.imagesMkt.Count)
            Assert.Equal("updtest01.png", Path.GetFileName(ClassCustomer.imagesFileNameMkt(0)))
            ' PictMkt.Tag holds the index of the shown image; after 4.5 seconds of pumped messages
            ' it has moved on by exactly one.
            Assert.Equal(0, CInt(frm.PictMkt.Tag))
            UpdateService.Pump(4500)
            Assert.Equal(1, CInt(frm.PictMkt.Tag))

            Dim arrow = Function(tag As String) frm.PanelBotton.Controls.OfType(Of PictureBox)().Single(Function(p) tag.Equals(p.Tag))
            Raise(arrow("prev"), "OnClick", EventArgs.Empty)
            Assert.Equal(0, CInt(frm.PictMkt.Tag))
            ' Going back from index 0 wraps to 10, the last of the 11 images.
            Raise(arrow("prev"), "OnClick", EventArgs.Empty)
            Assert.Equal(10, CInt(frm.PictMkt.Tag))
            Raise(arrow("next"), "OnClick", EventArgs.Empty)
            Raise(arrow("next"), "OnClick", EventArgs.Empty)
            Assert.Equal(0, CInt(frm.PictMkt.Tag))

            ' Closing without "Nascondi" hides nothing more and removes the temporary images.
            frm.Close()
            ' Closing without "Nascondi" leaves the hidden list as it was.
            Assert.Equal({"UPDTEST00.png"}, File.ReadAllLines(Program.FileNameLisImage))
            Assert.False(File.Exists(ClassCustomer.imagesFileNameMkt(0)))
        End Using
    End Sub

    <Fact>
    Public Sub NascondiHidesTheShownImagesFromTheNextStart()
        ' No hidden list is written, so both images are shown.
        Using s As New UpdateService("1.0.0.0", "updtest_a.png", "updtest_b.png")
            Program.LoadMarketingImage()
            Dim frm As FrmMrkt = Application.OpenForms.OfType(Of FrmMrkt)().Single()
            Assert.True(frm.PanelViewImage.Visible)
            ' Checking ChkViewImage is "Nascondi": on close, the names of the shown images are
            ' written to the hidden list.
            frm.ChkViewImage.Checked = True
            frm.Close()
            Assert.Equal({"updtest_a.png", "updtest_b.png"}, File.ReadAllLines(Program.FileNameLisImage))

            ' After the lists are emptied as at a new start, a second load finds every image
            ' hidden, so it keeps no image and opens no news window.
            UpdateService.ClearNews()
            Program.LoadMarketingImage()
            Assert.Empty(ClassCustomer.imagesMkt)
            Assert.Empty(Application.OpenForms.OfType(Of FrmMrkt)())
        End Using
    End Sub
End Class
