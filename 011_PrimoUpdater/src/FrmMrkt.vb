' Shows the images in ClassCustomer.imagesMkt one at a time as the background of PictMkt.
' TimerImageShow advances them through GetNextImage, and LoadButtonImage builds a strip of
' position markers plus previous, next and close buttons on PanelBotton at load.
' ClassCustomer.imageIndexMkt is the shared position: GetNextImage steps it forward, and the prev
' handler moves it back before calling GetNextImage. PictMkt.Tag keeps the index on screen, so a
' click opens the matching link from imagesFileListURL. Dragging moves the window; closing may
' append image file names to Program.FileNameLisImage, deletes two temporary XML files and exits
' the application.
Imports System.Runtime.InteropServices
Imports System.IO

Public Class FrmMrkt

    ''' <summary>
    ''' Client coordinates of the last mouse press; MouseMove adds the pointer's change from them to
    ''' Left and Top.
    ''' </summary>
    Private storedx As Integer
    Private storedy As Integer
    ''' <summary>
    ''' One slot per image index 0 to 10 for the highlighted and the grey marker; LoadButtonImage
    ''' fills them and GetNextImage swaps which of each pair is visible.
    ''' </summary>
    Private PBEnable(10) As PictureBox
    Private PBNotEnable(10) As PictureBox

    Dim newPoint As New Point
    ''' <summary>
    ''' Screen distance from the form's corner to the pointer at the press, so a left drag keeps the
    ''' same point of the form under the pointer.
    ''' </summary>
    Dim mouseOffsetX As Integer
    Dim mouseOffsetY As Integer

    ''' <summary>
    ''' ClsUpdater.IsLoadedForm is called before Application.Exit ends the whole application, not
    ''' just this form.
    ''' </summary>
    Private Sub FrmMrkt_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ClsUpdater.IsLoadedForm()
        Application.Exit()
    End Sub

    Private Sub FrmMrkt_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' With the box checked, each image's file name is appended as its own line when
        ' ClsUpdater.ImageIsVisible returns True for it; the writer opens in append mode and
        ' closes per name, so earlier lines stay.
        If ChkViewImage.CheckState = CheckState.Checked Then
            For imageCount As Integer = 0 To ClassCustomer.imagesFileNameMkt.Count - 1
                If ClsUpdater.ImageIsVisible(Program.FileNameLisImage, Path.GetFileName(ClassCustomer.imagesFileNameMkt(imageCount))) = True Then
                    Dim sw As System.IO.StreamWriter
                    sw = New System.IO.StreamWriter(Program.FileNameLisImage, True)
                    sw.WriteLine(Path.GetFileName(ClassCustomer.imagesFileNameMkt(imageCount)))
                    sw.Close()
                    sw.Dispose()
                End If
            Next
        End If

        ' Both temporary XML files named below are deleted only if present, so closing works
        ' whether or not they were written.
        If File.Exists(System.IO.Path.GetTempPath & "outputxml_enc.xml") Then
            IO.File.Delete(System.IO.Path.GetTempPath & "outputxml_enc.xml")
        End If

        If File.Exists(System.IO.Path.GetTempPath & "outputxml_dec.xml") Then
            IO.File.Delete(System.IO.Path.GetTempPath & "outputxml_dec.xml")
        End If


    End Sub

    Private Sub FrmMrkt_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.SetStyle(ControlStyles.SupportsTransparentBackColor, True)


        ' Alpha 0 makes the panel see-through; its top is set one panel height below PanelBotton's
        ' top.
        PanelViewImage.BackColor = Color.FromArgb(0, 255, 255, 255)
        PanelViewImage.Location = New Point(0, PanelBotton.Top + PanelViewImage.Height)

        ' Markers and buttons are laid out from PanelBotton's width and height, so its size must
        ' be final before this call.
        LoadButtonImage(PanelBotton)

        PanelBotton.BackColor = Color.FromArgb(30, Color.Blue)
        ' With PictMkt as parent, the 30-alpha blue tint shows the current image beneath it.
        PanelBotton.Parent = PictMkt

        Me.BringToFront()
        TopMost = True

        PanelViewImage.Visible = ClsUpdater.isVisibleCheck

    End Sub

    Private Sub PictMkt_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictMkt.DoubleClick

    End Sub

    Private Sub FrmMrkt_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown, PictMkt.MouseDown


        storedx = e.X
        storedy = e.Y

        mouseOffsetX = MousePosition.X - Me.Location.X
        mouseOffsetY = MousePosition.Y - Me.Location.Y

    End Sub

    Private Sub FrmMrkt_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove, PictMkt.MouseMove

        ' Either button moves the form by the pointer's change since the press.
        If e.Button = Windows.Forms.MouseButtons.Right Or e.Button = Windows.Forms.MouseButtons.Left Then
            Me.Left = e.X - storedx + Me.Left
            Me.Top = e.Y - storedy + Me.Top
        End If

        ' A left drag then replaces that with the screen position minus the stored offset:
        ' pressing at (500, 300) with the form at (400, 250) gives offset (100, 50), and moving to
        ' (520, 310) puts the form at (420, 260).
        If e.[Button] = Windows.Forms.MouseButtons.Left Then

            'move to point
            newPoint = MousePosition
            newPoint.X -= mouseOffsetX
            newPoint.Y -= mouseOffsetY
            Me.Location = newPoint

        End If

        ' The hand cursor appears only when a link list is loaded and not empty.
        If Not (ClassCustomer.imagesFileListURL Is Nothing) Then
            If ClassCustomer.imagesFileListURL.Count > 0 Then
                Cursor.Current = Cursors.Hand
            End If
        End If

    End Sub

    Private Sub PictMkt_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictMkt.Click


        ' The slideshow pauses while the link opens; the Finally block flips the timer back, so
        ' its earlier state returns even if the lookup or Process.Start throws.
        TimerImageShow.Enabled = Not TimerImageShow.Enabled

        Try
            If Not (ClassCustomer.imagesFileListURL Is Nothing) Then

                If ClassCustomer.imagesFileListURL.Count > 0 Then

                    Dim URLMark As String = ""
                    ' PictMkt.Tag holds the index GetNextImage last displayed; an unset Tag
                    ' converts to 0.
                    URLMark = ClassCustomer.imagesFileListURL(CInt(PictMkt.Tag))

                    If URLMark.Length > 0 Then
                        Dim linkUri As Uri = Nothing
                        ' Only absolute http or https addresses reach Process.Start, which opens
                        ' them with the default handler; any other text is ignored.
                        If Uri.TryCreate(URLMark.Trim(), UriKind.Absolute, linkUri) AndAlso _
                           (linkUri.Scheme = Uri.UriSchemeHttp OrElse linkUri.Scheme = Uri.UriSchemeHttps) Then
                            Process.Start(linkUri.AbsoluteUri)
                        End If
                    End If

                End If

            End If

        Catch ex As Exception

        Finally
            TimerImageShow.Enabled = Not TimerImageShow.Enabled
        End Try

    End Sub

    Private Sub ChkViewImage_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkViewImage.CheckedChanged

    End Sub

    Private Sub BottonClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Me.Close()

    End Sub


    Private Sub TimerImageShow_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerImageShow.Tick

        GetNextImage()

    End Sub


    ''' <summary>
    ''' Picks the bitmap by the button's name and centres it: a 40x30 button with a 16x16 bitmap
    ''' draws it at (12, 7).
    ''' </summary>
    Private Sub mybtn_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim btn As Button = CType(sender, Button)
        Dim bmp As Bitmap
        If btn.Name.Contains("Prev") Then
            bmp = My.Resources.Resources.prevBtn
        ElseIf btn.Name.Contains("Next") Then
            bmp = My.Resources.Resources.nextBtn
        End If
        bmp.MakeTransparent(Color.Transparent)
        Dim sx As Integer = ((btn.Width - bmp.Width)) / 2
        Dim sy As Integer = ((btn.Height - bmp.Height)) / 2
        e.Graphics.DrawImage(bmp, sx, sy)
    End Sub


    Private Sub myPictureMoveImage_Click(sender As Object, e As EventArgs)
        Dim tmp As String = CType(CType(sender, PictureBox).Tag, String)
        ' The Tag values "next" and "prev" are set on the arrow boxes in LoadButtonImage.
        If tmp = "next" Then
            GetNextImage()
        ElseIf tmp = "prev" Then
            ' One back, round from the first to the last: GetNextImage adds one to the index.
            ClassCustomer.imageIndexMkt = (ClassCustomer.imageIndexMkt + ClassCustomer.imagesMkt.Count - 1) Mod Math.Max(ClassCustomer.imagesMkt.Count, 1) - 1
            ' With three images, from index 0 the step gives (0 + 2) Mod 3 - 1 = 1 and the call
            ' shows 2; from index 2 it gives (2 + 2) Mod 3 - 1 = 0 and the call shows 1.
            GetNextImage()
        End If

        ' A manual step leaves the slideshow running afterwards.
        TimerImageShow.Start()

    End Sub


    ''' <summary>
    ''' Chooses the left or right arrow by the control's name and records it as Tag "sx" or "dx";
    ''' the right arrow is drawn 15 pixels in from the right edge, then the box is moved onto
    ''' PictMkt with a transparent background and zoom sizing.
    ''' </summary>
    Private Sub myPicture_Paint(sender As Object, e As PaintEventArgs)
        Dim btn As PictureBox = CType(sender, PictureBox)
        Dim bmp As Bitmap
        If btn.Name.Contains("Prev") Then
            bmp = My.Resources.Resources.left_t
            btn.Tag = "sx"
        ElseIf btn.Name.Contains("Next") Then
            bmp = My.Resources.Resources.right_t
            btn.Tag = "dx"
        End If
        bmp.MakeTransparent(Color.Transparent)
        Dim sx As Integer = (btn.Width - bmp.Width) / bmp.Width
        Dim sy As Integer = (btn.Height - bmp.Height) / 2

        If btn.Tag = "sx" Then
            e.Graphics.DrawImage(bmp, sx, sy)
        ElseIf btn.Tag = "dx" Then
            e.Graphics.DrawImage(bmp, btn.Width - bmp.Width - 15, sy)
        End If

        btn.BackColor = Color.Transparent

        PictMkt.BackColor = Color.Transparent
        SetImgOpacity(bmp, 10)

        btn.Parent = PictMkt

        btn.Visible = True
        btn.SizeMode = PictureBoxSizeMode.Zoom
    End Sub


    ''' <summary>
    ''' Advances ClassCustomer.imageIndexMkt by one and shows that image. With three images, index 2
    ''' becomes 3, which is not below the count, so it resets to -1 and the next tick shows index 0;
    ''' wrapping therefore takes one tick with no change. An index of 11 or more makes the call do
    ''' nothing.
    ''' </summary>
    Private Sub GetNextImage()
        Try


            ' PBEnable and PBNotEnable hold 11 slots (0 to 10); past the last image the index
            ' goes round below.
            If ClassCustomer.imageIndexMkt < 11 Then

                ClassCustomer.imageIndexMkt += 1

                If ClassCustomer.imageIndexMkt < ClassCustomer.imagesMkt.Count Then
                    If Not ClassCustomer.imagesMkt(ClassCustomer.imageIndexMkt) Is Nothing Then

                        PictMkt.BackgroundImageLayout = ImageLayout.Stretch
                        PictMkt.BackgroundImage = ClassCustomer.imagesMkt(ClassCustomer.imageIndexMkt)

                        ' The tag lets PictMkt_Click find the link for the image now on screen.
                        Me.PictMkt.Tag = ClassCustomer.imageIndexMkt

                        For ind As Integer = 0 To PBEnable.Length - 1
                            If ind = ClassCustomer.imageIndexMkt Then
                                PBEnable(ind).Visible = True
                                PBNotEnable(ind).Visible = False
                            Else
                                PBEnable(ind).Visible = False
                                PBNotEnable(ind).Visible = True
                            End If
                        Next
                    Else
                        ' A missing image undoes the step, so the index stays on the last shown
                        ' image.
                        ClassCustomer.imageIndexMkt -= 1
                    End If

                Else

                    ClassCustomer.imageIndexMkt = -1

                End If

            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Creates one pair of 30-pixel markers per image side by side, arrow boxes on either side of
    ''' the row, and a close box at the right edge of the panel.
    ''' </summary>
    Private Sub LoadButtonImage(ByVal mPanelButton As Panel)

        Dim ForwardButton As New PictureBox
        Dim BackButton As New PictureBox

        ' Start x of the marker row: for a 400-wide panel and 3 images, 200 - (180 - 30) / 2 + 14
        ' = 139, giving markers at 139, 169 and 199.
        Dim myVar As Integer = (mPanelButton.Width / 2) - ((60 * ClassCustomer.imagesMkt.Count) - 30) / 2 + 14
        Dim locCurY As Integer = mPanelButton.Height
        Dim locStartX As Integer = myVar

        Dim locY As Integer = locCurY
        Dim locEndX As Integer = myVar
        Dim index As Integer = 0


        ' With one image or none there is no slideshow, so no markers or arrows are made and the
        ' timer is not started.
        If ClassCustomer.imagesMkt.Count > 1 Then
            mPanelButton.Visible = True
            For i As Integer = 0 To ClassCustomer.imagesMkt.Count - 1

                PBEnable(i) = New PictureBox
                PBEnable(i).Image = My.Resources.BluBaloon
                PBEnable(i).Width = 30
                PBEnable(i).BackColor = Color.FromArgb(20, Color.Transparent)

                PBNotEnable(i) = New PictureBox
                PBNotEnable(i).Image = My.Resources.GreyBaloon
                PBNotEnable(i).Width = 30
                PBNotEnable(i).BackColor = Color.FromArgb(20, Color.Transparent)

                mPanelButton.Controls.Add(PBEnable(i))
                mPanelButton.Controls.Add(PBNotEnable(i))

                ' Markers are centred vertically on the panel's bottom edge.
                PBEnable(i).Location = New Point(locStartX, locCurY - ((PBEnable(i).Height) / 2))
                PBNotEnable(i).Location = New Point(locStartX, locCurY - ((PBNotEnable(i).Height) / 2))

                PBEnable(i).Parent = mPanelButton
                PBNotEnable(i).Parent = mPanelButton

                ' Only the marker of the image currently on PictMkt starts highlighted.
                If i = Me.PictMkt.Tag Then
                    PBEnable(i).Visible = True
                    PBNotEnable(i).Visible = False
                Else
                    PBEnable(i).Visible = False
                    PBNotEnable(i).Visible = True
                End If

                locStartX = locStartX + PBEnable(i).Width
                locY = locCurY - ((PBEnable(i).Height) / 2)
                index = i

            Next

            ForwardButton.Tag = "next"
            ForwardButton.Image = My.Resources.right_16
            ForwardButton.Size = New System.Drawing.Size(16, 16)
            ForwardButton.Location = New Point(locStartX, locY)
            ForwardButton.BackColor = Color.FromArgb(20, Color.Transparent)


            BackButton.Tag = "prev"
            BackButton.Image = My.Resources.left_16
            BackButton.Size = New System.Drawing.Size(16, 16)
            ' In the 3-image case locStartX ends at 229, so the back box sits at 139 - (229 - 199)
            ' = 109, one marker width left of the row, and the forward box at 229.
            BackButton.Location = New Point(locEndX - (locStartX - PBEnable(index).Left), locY)
            BackButton.BackColor = Color.FromArgb(20, Color.Transparent)
            mPanelButton.Controls.Add(ForwardButton)
            mPanelButton.Controls.Add(BackButton)

            AddHandler BackButton.Click, AddressOf myPictureMoveImage_Click
            AddHandler ForwardButton.Click, AddressOf myPictureMoveImage_Click

            TimerImageShow.Start()

        End If

        Dim btnClose As New PictureBox

        ' The close box is a square of the panel's height at its right edge and is added even with
        ' a single image.
        btnClose.Size = (New System.Drawing.Size(mPanelButton.Height, mPanelButton.Height))
        btnClose.BackgroundImageLayout = ImageLayout.Stretch
        btnClose.BackgroundImage = My.Resources.close
        btnClose.Location = New Point((mPanelButton.Width - mPanelButton.Height), (mPanelButton.Height / 2) - (btnClose.Height / 2))
        btnClose.BackColor = Color.FromArgb(20, Color.Transparent)
        btnClose.Parent = mPanelButton
        mPanelButton.Controls.Add(btnClose)
        AddHandler btnClose.Click, AddressOf BottonClose_Click


    End Sub

    ''' <summary>
    ''' Draws a grey copy of the image onto a new bitmap: the matrix mixes 0.3 R, 0.59 G and 0.1 B
    ''' into every channel, adds 0.5 to red only and scales alpha to 0.75, so a mid-grey of 0.5 per
    ''' channel becomes red 0.995 with green and blue 0.495.
    ''' </summary>
    Function SetImgOpacity(imgPic As Image, imgOpac As Single) As Image

        ' create a Bitmap the size of the image provided  
        Dim bmp As New Bitmap(imgPic.Width, imgPic.Height)

        ' create a graphics object from the image  
        Dim gfx As Graphics = Graphics.FromImage(bmp)

        ' create a image attributes object
        Dim attributes As New Imaging.ImageAttributes

        ' create a color matrix object
        Dim cMatrix As New Imaging.ColorMatrix(New Single()() _
                 {New Single() {0.3F, 0.3F, 0.3F, 0, 0}, _
                  New Single() {0.59F, 0.59F, 0.59F, 0, 0}, _
                  New Single() {0.1F, 0.1F, 0.1F, 0, 0}, _
                  New Single() {0, 0, 0, 0.75F, 0}, _
                  New Single() {0.5F, 0, 0, 0, 1}})

        ' set the color matrix object to the image attributes
        attributes.SetColorMatrix(cMatrix)

        ' now draw the image  
        gfx.DrawImage(imgPic, New Rectangle(0, 0, bmp.Width, bmp.Height), 0, _
            0, imgPic.Width, imgPic.Height, _
            GraphicsUnit.Pixel, attributes)

        ' dispose and return the bitmap 
        gfx.Dispose()
        attributes.Dispose()

        ' The input image is left unchanged; the caller owns the new bitmap.
        Return bmp
    End Function

End Class
