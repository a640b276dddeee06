' Lets the user pick a folder of JPEG photos and an output size, frame each photo by dragging and
' zooming a crop window over it, and save each crop at that size into a Recadrées subfolder.
' Typing a width or height, or choosing a folder, runs Controle, which validates the inputs and,
' once all are valid, stores them in RedimJPegData.txt; Form1_Load reads that file back at
' startup. EtablirListePhotos builds the Photos array and reloads saved framings from
' MemoRecadrages.txt, which SaveData rewrites when the form closes or the folder changes. On the
' Photos tab, LoadPhoto computes a default framing, the mouse handlers move or scale it, and
' SavePhoto writes the file before keys or a double-click move to another photo.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging


Public Class Form1

    ''' <summary>
    ''' Framing of one photo: Left, Top, right and Bottom bound the crop rectangle in source-photo
    ''' pixels, and Zoom is output pixels per source pixel. A Zoom of 0 means the photo has not been
    ''' framed yet.
    ''' </summary>
    Structure photo
        ''' <summary>
        ''' Path relative to the chosen folder, starting with the separator, so selectedFolder &amp;
        ''' Nom is the full path.
        ''' </summary>
        Public Nom As String
        ''' <summary>
        ''' Subfolder part of the path, starting with the separator; left unset for photos at the
        ''' top level of the folder.
        ''' </summary>
        Public Folder As String
        Public Top As Integer
        Public Bottom As Integer
        Public Left As Integer
        Public right As Integer
        Public Zoom As Single
        ''' <summary>
        ''' Zoom at which the crop first covered the whole photo along one axis; zooming out stops
        ''' here.
        ''' </summary>
        Public ZoomMini As Single
        ''' <summary>
        ''' Output size the framing was computed for; a framing made for another size is recomputed
        ''' by LoadPhoto.
        ''' </summary>
        Public recadreW As Integer
        Public recadreH As Integer
    End Structure

    Dim photoWidth As Integer
    Dim photoHeight As Integer
    Dim lastPhotoWidth As Integer
    Dim lastPhotoHeight As Integer
    Dim selectedFolder As String
    Dim onePhotoIsLoaded As Boolean = False
    ''' <summary>
    ''' Number of photos listed; EtablirListePhotos adds to it, so it must be 0 before that call.
    ''' </summary>
    Dim NbPhotosATraiter As Integer = 0
    Dim Photos() As photo
    Dim NewFolder As String = ""

    Dim photoHeightIsOk As Boolean
    Dim photoWidthIsOk As Boolean
    Dim dossierIsOk As Boolean
    Dim allIsOk As Boolean

    ''' <summary>
    ''' Output-size bitmap that every crop is drawn into, both for display and for saving.
    ''' </summary>
    Dim resisedPhoto As Bitmap
    ''' <summary>
    ''' Holds the full-resolution source photo in its Image after Load; every crop is read from it.
    ''' </summary>
    Dim photoLoaded As PictureBox = New PictureBox
    Dim CurrentPhoto As Integer = -1
    ''' <summary>
    ''' Index of the photo currently drawn; LoadPhoto returns at once when asked for this index
    ''' again.
    ''' </summary>
    Dim LastPhotoLoaded As Integer = -1

    Dim btnGaucheIsdown As Boolean = False
    Dim btnDroiteIsdown As Boolean = False

    ''' <summary>
    ''' Pointer position at the last processed move, or at the button press; drag deltas are
    ''' measured from it.
    ''' </summary>
    Public memoMouseX As Integer = -1
    Public memoMouseY As Integer = -1

    ''' <summary>
    ''' Set while MouseMove is working, so a move event arriving meanwhile is dropped instead of
    ''' redrawing twice.
    ''' </summary>
    Public MouseIsMoving As Boolean = False
    ''' <summary>
    ''' Checks the size and the folder, colours each control green or red, and sets allIsOk only if
    ''' all pass. When they do, it creates the output folder and saves the settings.
    ''' </summary>
    Private Sub Controle()

        allIsOk = True

        ' Each side must lie from 32 to 32767; below 32768 on both sides the product fits in an
        ' Integer.
        If photoHeight > 31 Then
            If photoHeight < 32768 Then
                photoHeightIsOk = True
            Else
                photoHeightIsOk = False
            End If
        Else
            photoHeightIsOk = False
        End If

        If photoWidth > 31 Then
            If photoWidth < 32768 Then
                photoWidthIsOk = True
            Else
                photoWidthIsOk = False
            End If
        Else
            photoWidthIsOk = False
        End If

        If photoHeightIsOk And photoWidthIsOk Then
            ' The two sides together may not exceed this many pixels: 8192 by 8192 passes, 8193 by
            ' 8192 fails and turns both boxes red.
            If (photoHeight * photoWidth) > 67108864 Then
                photoHeightIsOk = False
                photoWidthIsOk = False
            End If
        End If

        If photoHeightIsOk Then
            TextBoxHauteur.BackColor = Color.FromArgb(128, 255, 128)
        Else
            TextBoxHauteur.BackColor = Color.FromArgb(255, 128, 128)
            allIsOk = False
        End If

        If photoWidthIsOk Then
            TextBoxLargeur.BackColor = Color.FromArgb(128, 255, 128)
        Else
            TextBoxLargeur.BackColor = Color.FromArgb(255, 128, 128)
            allIsOk = False
        End If

        ' A folder with no JPEG counts as no folder.
        If selectedFolder = "" Or NbPhotosATraiter = 0 Then
            ButtonChoixPhotos.BackColor = Color.FromArgb(255, 128, 128)
            ButtonChoixPhotos.Text = "Choix du dossier de photos"
            allIsOk = False
            dossierIsOk = False
        Else
            ButtonChoixPhotos.BackColor = Color.FromArgb(128, 255, 128)
            ButtonChoixPhotos.Text = "Choix du dossier de photos" & " (" & NbPhotosATraiter.ToString & ")"
            dossierIsOk = True
        End If

        If allIsOk Then
            NewFolder = selectedFolder & "\Recadrées"

            Try
                ' A failure to create the folder is ignored; the settings are still written.
                My.Computer.FileSystem.CreateDirectory(NewFolder)
            Catch ex As Exception
            End Try

            Dim filename As String
            ' One line, folder|height|width, in the application directory; Form1_Load reads it
            ' back in this order.
            filename = My.Application.Info.DirectoryPath & "\RedimJPegData.txt"
            Dim s(0) As String
            s(0) = selectedFolder & "|" & photoHeight.ToString() & "|" & photoWidth.ToString()
            System.IO.File.WriteAllLines(filename, s)
        End If

    End Sub

    ''' <summary>
    ''' Parses the width on each keystroke and validates everything again through Controle.
    ''' </summary>
    Private Sub TextBoxLargeur_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxLargeur.TextChanged

        Try
            photoWidth = Convert.ToInt32(TextBoxLargeur.Text)
        Catch ex As Exception
            photoWidth = 0
            ' Text that does not parse loses its last character: "12a" becomes "12". Setting Text
            ' raises this event again, which parses "12" and runs Controle before this call's
            ' Controle.
            If TextBoxLargeur.Text.Length > 1 Then
                TextBoxLargeur.Text = TextBoxLargeur.Text.Substring(0, TextBoxLargeur.Text.Length - 1)
                TextBoxLargeur.SelectionStart = TextBoxLargeur.Text.Length
            ElseIf TextBoxLargeur.Text.Length = 1 Then
                TextBoxLargeur.Text = ""
            Else
                TextBoxLargeur.Text = ""
            End If
        End Try
        Controle()
    End Sub

    Private Sub TextBoxHauteur_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxHauteur.TextChanged
        Try
            photoHeight = Convert.ToInt32(TextBoxHauteur.Text)
        Catch ex As Exception
            photoHeight = 0
            If TextBoxHauteur.Text.Length > 1 Then
                TextBoxHauteur.Text = TextBoxHauteur.Text.Substring(0, TextBoxHauteur.Text.Length - 1)
                TextBoxHauteur.SelectionStart = TextBoxHauteur.Text.Length
            ElseIf TextBoxHauteur.Text.Length = 1 Then
                TextBoxHauteur.Text = ""
            Else
                TextBoxHauteur.Text = ""
            End If
        End Try

        Controle()
    End Sub

    ''' <summary>
    ''' Lists every JPEG under selectedFolder except those inside its Recadrées output folder, in
    ''' two passes: one to count, one to fill Photos. Subfolder photos come first and top-level
    ''' photos last.
    ''' </summary>
    Private Sub EtablirListePhotos()
        NewFolder = selectedFolder & System.IO.Path.DirectorySeparatorChar & "Recadrées"
        Me.Text = "Recadrage de photos : " & " " & selectedFolder
        Dim filename As String
        Try
            For Each Dossier As String In _
                My.Computer.FileSystem.GetDirectories(selectedFolder, _
                FileIO.SearchOption.SearchAllSubDirectories)
                ' Compares the path prefix, so the output folder and everything below it are
                ' skipped.
                If Dossier.Substring(0, Math.Min(Dossier.Length, NewFolder.Length)) <> NewFolder Then
                    For Each Fichier As String In _
                        My.Computer.FileSystem.GetFiles(Dossier, _
                        FileIO.SearchOption.SearchTopLevelOnly, _
                        "*.jpg")

                        NbPhotosATraiter += 1

                    Next

                End If

            Next

            For Each Fichier As String In _
                My.Computer.FileSystem.GetFiles(selectedFolder, _
                FileIO.SearchOption.SearchTopLevelOnly, _
                "*.jpg")

                NbPhotosATraiter += 1
            Next

            ' Sized from the first pass; the count is then reused as the fill index for the second
            ' pass.
            ReDim Photos(NbPhotosATraiter - 1)
            NbPhotosATraiter = 0
            Dim debutLen As Integer
            debutLen = selectedFolder.Length

            For Each Dossier As String In _
                My.Computer.FileSystem.GetDirectories(selectedFolder, _
                FileIO.SearchOption.SearchAllSubDirectories)
                If Dossier.Substring(0, Math.Min(Dossier.Length, NewFolder.Length)) <> NewFolder Then
                    For Each Fichier As String In _
                        My.Computer.FileSystem.GetFiles(Dossier, _
                        FileIO.SearchOption.SearchTopLevelOnly, _
                        "*.jpg")

                        ' With folder C:\P and file C:\P\2020\a.jpg, Nom is "\2020\a.jpg" and
                        ' Folder is "\2020".
                        Photos(NbPhotosATraiter).Nom = Strings.Right(Fichier, Fichier.Length - debutLen)
                        Photos(NbPhotosATraiter).Zoom = 0
                        Photos(NbPhotosATraiter).Folder = Dossier.Substring(selectedFolder.Length)
                        NbPhotosATraiter += 1
                    Next
                End If
            Next
            For Each Fichier As String In _
                My.Computer.FileSystem.GetFiles(selectedFolder, _
                FileIO.SearchOption.SearchTopLevelOnly, _
                "*.jpg")

                Photos(NbPhotosATraiter).Nom = Strings.Right(Fichier, Fichier.Length - debutLen)
                NbPhotosATraiter += 1
            Next

            ' Start on the first photo; the Photos tab picks the photo to show when it is entered.
            CurrentPhoto = 0

            filename = selectedFolder & "\MemoRecadrages.txt"
            If System.IO.File.Exists(filename) Then
                Dim ficLu() As String = System.IO.File.ReadAllLines(filename)
                ' The last line is skipped: SaveData always ends the file with an empty entry.
                For i As Integer = 0 To ficLu.Length - 2
                    ' The fields are
                    ' Folder|Nom|Top|Bottom|Left|right|Zoom|ZoomMini|recadreH|recadreW. The
                    ' implicit conversions parse with the current culture, the same culture
                    ' ToString used in SaveData.
                    ' A line that does not parse is skipped, and the next lines are still read.
                    Try
                        Dim ficTab() As String = Microsoft.VisualBasic.Split(ficLu(i), "|")
                        For j As Integer = 0 To NbPhotosATraiter - 1
                            ' Records are matched on Nom alone; the Folder field is not used here.
                            If Photos(j).Nom = ficTab(1) Then
                                Photos(j).Top = ficTab(2)
                                Photos(j).Bottom = ficTab(3)
                                Photos(j).Left = ficTab(4)
                                Photos(j).right = ficTab(5)
                                Photos(j).Zoom = ficTab(6)
                                Photos(j).ZoomMini = ficTab(7)
                                Photos(j).recadreH = ficTab(8)
                                Photos(j).recadreW = ficTab(9)
                            End If
                        Next
                    Catch ex As Exception
                    End Try
                Next
            End If

        Catch ex As Exception
            ' A folder that could not be listed holds no photos.
            NbPhotosATraiter = 0
        End Try
    End Sub
    Private Sub ButtonChoixPhotos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonChoixPhotos.Click

        FolderBrowserDialog.Description = "Sélectionner le dossier de photos"
        ' The framings of the folder being left are kept before another is listed. A folder that
        ' cannot be written does not stop the choice.
        Try
            SaveData()
        Catch ex As Exception
        End Try
        ' Reset after SaveData, which needs the old count, and before EtablirListePhotos, which
        ' adds to it.
        NbPhotosATraiter = 0

        If FolderBrowserDialog.ShowDialog() = DialogResult.OK Then
            selectedFolder = FolderBrowserDialog.SelectedPath
            EtablirListePhotos()
        Else
            ' On cancel, no folder is selected and no photo is current, so Controle turns the
            ' folder button red.
            selectedFolder = ""
            CurrentPhoto = -1
        End If

        Controle()
    End Sub
    ''' <summary>
    ''' Sizes the preview box to the largest rectangle with the output's aspect ratio that fits
    ''' beside the zoom gauge, centres it, then shows the current photo. It runs only while the
    ''' Photos tab is shown and has a height.
    ''' </summary>
    Private Sub AjustePictureBox()

        If TabControl.SelectedIndex <> 1 Then
            Exit Sub
        End If

        If TabPagePhotos.Height = 0 Then
            Exit Sub
        End If

        PictureBox.Height = TabPagePhotos.Height
        PictureBox.Width = TabPagePhotos.Width - PictureBoxZoom.Width - 6
        Dim PicRatio As Single

        Dim oldheight As Integer, oldwidth As Integer
        oldheight = PictureBox.Height
        oldwidth = PictureBox.Width

        ' Area aspect divided by output aspect. For an 800 by 600 area and a 1920 by 1080 output,
        ' 1.333 × 0.5625 = 0.75, so the height drops to 450 and the width stays 800.
        PicRatio = (oldwidth * 1.0) / oldheight * photoHeight / photoWidth
        If PicRatio > 1 Then
            PictureBox.Width = PictureBox.Width / PicRatio
        Else
            PictureBox.Height = PictureBox.Height * PicRatio
        End If
        PictureBox.Top = (TabPagePhotos.Height - PictureBox.Height) \ 2
        PictureBox.Left = (TabPagePhotos.Width - PictureBoxZoom.Width - 6 - PictureBox.Width) \ 2
        If CurrentPhoto >= 0 Then
            LoadPhoto(CurrentPhoto)
        End If
    End Sub
    ''' <summary>
    ''' Opening the Photos tab needs valid settings; otherwise the first tab is shown again.
    ''' </summary>
    Private Sub TabPagePhotos_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabPagePhotos.Enter
        If allIsOk Then
            ' KeyPreview lets Form1_KeyDown receive the navigation keys before the focused control
            ' does.
            Me.KeyPreview = True
            CurrentPhoto = 0
            ' The folder or the size may have changed since the last visit, so the photo is loaded
            ' afresh.
            LastPhotoLoaded = -1
            ' CurrentPhoto ends on the last photo of the leading run already framed at the current
            ' size: with photos 0 and 1 framed and 2 not, it is 1; with none framed, it is 0.
            For i As Integer = 0 To NbPhotosATraiter - 1
                If Photos(i).Zoom = 0 Or Photos(i).recadreH <> photoHeight Or Photos(i).recadreW <> photoWidth Then
                    Exit For
                End If
                CurrentPhoto = i
            Next
            AjustePictureBox()
        Else
            Me.KeyPreview = False
            TabControl.SelectedIndex = 0
        End If
    End Sub
    Private Sub TabPagePhotos_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabPagePhotos.Leave
        ' The navigation keys belong to the Photos tab alone.
        Me.KeyPreview = False
    End Sub
    ''' <summary>
    ''' Loads a photo from disk, gives it a default framing if it has none for the current size, and
    ''' draws its crop into the preview with fast interpolation.
    ''' </summary>
    Private Sub LoadPhoto(ByVal num As Integer)
        If num = LastPhotoLoaded Then
            Exit Sub
        End If
        Dim g As Graphics

        Try
            photoLoaded.Dispose()
        Catch ex As Exception
        End Try

        Try
            resisedPhoto.Dispose()
        Catch ex As Exception
        End Try

        ' A new output bitmap per photo, so its size always follows the current width and height.
        resisedPhoto = New Bitmap(photoWidth, photoHeight)
        photoLoaded.Load(selectedFolder & Photos(CurrentPhoto).Nom)
        Me.Text = "Recadrage de photos" & " : " & selectedFolder & Photos(CurrentPhoto).Nom
        g = Graphics.FromImage(resisedPhoto)
        g.InterpolationMode = Drawing2D.InterpolationMode.Low

        ' Default framing: the smallest zoom at which the output is fully covered, with the crop
        ' centred and the excess cut off on one axis.
        If Photos(num).Zoom = 0 Or Photos(num).recadreH <> photoHeight Or Photos(num).recadreW <> photoWidth Then

            Dim ratioPhoto As Single = photoLoaded.Image.Width * 1.0 / photoLoaded.Image.Height
            Dim ratioDest As Single = photoWidth * 1.0 / photoHeight

            ' For a 4000 by 3000 photo and a 1920 by 1080 output, 1.778 > 1.333, so Zoom = 1920 /
            ' 4000 = 0.48; the crop spans 4000 by 2250 with Top 375 and Bottom 2625.
            If ratioDest > ratioPhoto Then
                Photos(num).Zoom = photoWidth * 1.0 / photoLoaded.Image.Width
            Else
                Photos(num).Zoom = photoHeight * 1.0 / photoLoaded.Image.Height
            End If

            Photos(num).Top = -((photoHeight / Photos(num).Zoom - photoLoaded.Image.Height) / 2)
            Photos(num).Left = -((photoWidth / Photos(num).Zoom - photoLoaded.Image.Width) / 2)
            Photos(num).Bottom = Photos(num).Top + Math.Round(photoHeight / Photos(num).Zoom)
            Photos(num).right = Photos(num).Left + Math.Round(photoWidth / Photos(num).Zoom)
            ' The covering zoom is the smallest allowed, so zooming out never shows past the
            ' photo's edges.
            Photos(num).ZoomMini = Photos(num).Zoom


            Photos(num).recadreH = photoHeight
            Photos(num).recadreW = photoWidth
        End If

        BuildZoom()

        Dim destRect As New Rectangle(0, 0, photoWidth, photoHeight)

        ' Maps the source rectangle onto the whole output bitmap, scaling by Zoom.
        g.DrawImage(photoLoaded.Image, destRect, _
                Photos(num).Left, _
                Photos(num).Top, _
                Photos(num).right - Photos(num).Left, _
                Photos(num).Bottom - Photos(num).Top, _
                GraphicsUnit.Pixel)
        ' The box gets a copy, so later drawing into resisedPhoto does not change what it shows.
        PictureBox.Image = resisedPhoto.Clone
        g.Dispose()
        LastPhotoLoaded = num
    End Sub

    Private Sub TabPagePhotos_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabPagePhotos.SizeChanged
        AjustePictureBox()
        BuildZoom()
    End Sub
    ''' <summary>
    ''' Marks which button drives the drag and records where it started.
    ''' </summary>
    Private Sub PictureBox_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox.MouseDown
        If e.Button = MouseButtons.Left Then
            btnGaucheIsdown = True
        End If
        If e.Button = MouseButtons.Right Then
            btnDroiteIsdown = True
        End If
        memoMouseX = e.X
        memoMouseY = e.Y
    End Sub

    Private Sub PictureBox_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox.MouseUp
        btnDroiteIsdown = False
        btnGaucheIsdown = False
    End Sub

    ''' <summary>
    ''' Every key saves the current photo first, even at either end of the list. PageUp and Up go
    ''' back; PageDown, Down and Enter go forward.
    ''' </summary>
    Private Sub Form1_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyValue
            Case Keys.PageUp
                SavePhoto()
                If CurrentPhoto > 0 Then
                    CurrentPhoto = CurrentPhoto - 1
                    LoadPhoto(CurrentPhoto)
                End If
            Case Keys.Up
                SavePhoto()
                If CurrentPhoto > 0 Then
                    CurrentPhoto = CurrentPhoto - 1
                    LoadPhoto(CurrentPhoto)
                End If
            Case Keys.PageDown
                SavePhoto()
                If CurrentPhoto < NbPhotosATraiter - 1 Then
                    CurrentPhoto = CurrentPhoto + 1
                    LoadPhoto(CurrentPhoto)
                End If
            Case Keys.Down
                SavePhoto()
                If CurrentPhoto < NbPhotosATraiter - 1 Then
                    CurrentPhoto = CurrentPhoto + 1
                    LoadPhoto(CurrentPhoto)
                End If
            Case Keys.Enter
                SavePhoto()
                If CurrentPhoto < NbPhotosATraiter - 1 Then
                    CurrentPhoto = CurrentPhoto + 1
                    LoadPhoto(CurrentPhoto)
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Returns the installed codec whose FormatID matches the format, or Nothing if there is none.
    ''' </summary>
    Private Function GetEncoder(ByVal wantedFormat As ImageFormat) As ImageCodecInfo

        Dim codecs As ImageCodecInfo() = ImageCodecInfo.GetImageDecoders()

        Dim codec As ImageCodecInfo
        For Each codec In codecs
            If codec.FormatID = wantedFormat.Guid Then
                Return codec
            End If
        Next
        Return Nothing

    End Function 'GetEncoder
    ''' <summary>
    ''' Draws the current crop into the output bitmap again with bicubic interpolation and saves it
    ''' as a quality-99 JPEG under Recadrées, keeping the subfolder layout.
    ''' </summary>
    Private Sub SavePhoto()
        Dim g As Graphics

        ' Get an ImageCodecInfo object that represents the JPEG codec.

        Dim jpegCodec As ImageCodecInfo = GetEncoder(ImageFormat.Jpeg)
        ' Create an Encoder object based on the GUID
        ' for the Quality paramter category.
        Dim myEncoder As System.Drawing.Imaging.Encoder = System.Drawing.Imaging.Encoder.Quality

        ' Create an EncoderParameters object.
        ' An EncoderParameters object has an array of EncoderParameter
        ' objects. In this case, there is only one
        ' EncoderParameter object in the array.
        Dim myEncoderParameters As New EncoderParameters(1)
        ' Save the bitmap as a JPEG file with quality level 99.
        Dim myEncoderParameter As New EncoderParameter(myEncoder, 99L)
        myEncoderParameters.Param(0) = myEncoderParameter

        ' Nom starts with the separator, so "\2020\a.jpg" is written to ...\Recadrées\2020\a.jpg.
        Dim finFichier As String = selectedFolder & System.IO.Path.DirectorySeparatorChar & "Recadrées" & Photos(CurrentPhoto).Nom
        Dim dirName As String = selectedFolder & "\Recadrées" & Photos(CurrentPhoto).Folder
        Try
            System.IO.Directory.CreateDirectory(dirName)
        Catch ex As Exception

        End Try
        Dim destRect As New Rectangle(0, 0, photoWidth, photoHeight)
        g = Graphics.FromImage(resisedPhoto)
        ' The preview uses fast Low interpolation; only the saved file gets the slower,
        ' higher-quality pass.
        g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
        g.DrawImage(photoLoaded.Image, destRect, _
                Photos(CurrentPhoto).Left, _
                Photos(CurrentPhoto).Top, _
                Photos(CurrentPhoto).right - Photos(CurrentPhoto).Left, _
                Photos(CurrentPhoto).Bottom - Photos(CurrentPhoto).Top, _
                GraphicsUnit.Pixel)
        g.Dispose()
        resisedPhoto.Save(finFichier, jpegCodec, myEncoderParameters)
        ' Marks the framing as made for this size, so the Photos tab can skip past it later.
        Photos(CurrentPhoto).recadreW = photoWidth
        Photos(CurrentPhoto).recadreH = photoHeight
    End Sub

    ''' <summary>
    ''' A left drag moves the crop window; a right drag up or down scales it around its centre. The
    ''' preview is redrawn after each accepted change.
    ''' </summary>
    Private Sub PictureBox_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox.MouseMove
        Dim g As Graphics

        If MouseIsMoving Then Exit Sub

        Dim mouseX As Integer, mouseY As Integer
        mouseX = e.X
        mouseY = e.Y
        MouseIsMoving = True

        If btnGaucheIsdown Then
            Dim dX As Integer, dY As Integer
            ' Converts screen pixels to output pixels and then to source pixels. Both axes use the
            ' box width, since the box keeps the output aspect. With an 800-wide box, a 1920
            ' output and Zoom 0.48, moving 10 px right gives −50, so the picture follows the
            ' pointer.
            dX = (memoMouseX - mouseX) * 1.0 / PictureBox.Width * resisedPhoto.Width / Photos(CurrentPhoto).Zoom
            dY = (memoMouseY - mouseY) * 1.0 / PictureBox.Width * resisedPhoto.Width / Photos(CurrentPhoto).Zoom
            Photos(CurrentPhoto).Left += dX
            Photos(CurrentPhoto).right += dX
            Photos(CurrentPhoto).Top += dY
            Photos(CurrentPhoto).Bottom += dY


            ' Shifts the window back inside the photo, keeping its size, when it crosses an edge.
            If Photos(CurrentPhoto).Left < 0 Then
                Photos(CurrentPhoto).right -= Photos(CurrentPhoto).Left
                Photos(CurrentPhoto).Left = 0
            ElseIf Photos(CurrentPhoto).right > photoLoaded.Image.Width Then
                Photos(CurrentPhoto).Left -= Photos(CurrentPhoto).right - photoLoaded.Image.Width
                Photos(CurrentPhoto).right = photoLoaded.Image.Width
            End If

            If Photos(CurrentPhoto).Top < 0 Then
                Photos(CurrentPhoto).Bottom -= Photos(CurrentPhoto).Top
                Photos(CurrentPhoto).Top = 0
            ElseIf Photos(CurrentPhoto).Bottom > photoLoaded.Image.Height Then
                Photos(CurrentPhoto).Top -= Photos(CurrentPhoto).Bottom - photoLoaded.Image.Height
                Photos(CurrentPhoto).Bottom = photoLoaded.Image.Height
            End If

            Dim destRect As New Rectangle(0, 0, photoWidth, photoHeight)
            g = Graphics.FromImage(resisedPhoto)
            g.InterpolationMode = Drawing2D.InterpolationMode.Low
            g.DrawImage(photoLoaded.Image, destRect, _
                Photos(CurrentPhoto).Left, _
                Photos(CurrentPhoto).Top, _
                Photos(CurrentPhoto).right - Photos(CurrentPhoto).Left, _
                Photos(CurrentPhoto).Bottom - Photos(CurrentPhoto).Top, _
                GraphicsUnit.Pixel)
            g.Dispose()
            ' The copy on screen until now is released.
            Dim ancienne As Image = PictureBox.Image
            PictureBox.Image = resisedPhoto.Clone
            ancienne.Dispose()
            memoMouseX = mouseX
            memoMouseY = mouseY
        End If

        If btnDroiteIsdown Then
            Dim zoomF As Single
            ' Moving the pointer up 10 px gives 1.04: Zoom rises 4% and the window's half-sizes
            ' shrink by the same factor, so the view enlarges.
            zoomF = (memoMouseY - mouseY) * 0.004 + 1
            Dim zoom As Single = Photos(CurrentPhoto).Zoom
            zoom = zoom * zoomF
            ' At the limit, zoomF becomes ZoomMini over the old zoom. At Zoom 0.48 = ZoomMini,
            ' moving down 10 px gives 0.96, which is brought back to 1.0, so nothing changes.
            If zoom < Photos(CurrentPhoto).ZoomMini Then
                zoomF *= Photos(CurrentPhoto).ZoomMini / zoom
                zoom = Photos(CurrentPhoto).ZoomMini
            End If

            Dim centerX As Integer, centerY As Integer
            centerX = (Photos(CurrentPhoto).Left + Photos(CurrentPhoto).right) \ 2
            centerY = (Photos(CurrentPhoto).Top + Photos(CurrentPhoto).Bottom) \ 2

            Dim demiLargeur As Integer, demiHauteur As Integer
            demiLargeur = (centerX - Photos(CurrentPhoto).Left) / zoomF
            demiHauteur = (centerY - Photos(CurrentPhoto).Top) / zoomF

            ' Half-sizes may not exceed half the photo along either axis.
            If demiLargeur > photoLoaded.Image.Width \ 2 Then
                demiLargeur = photoLoaded.Image.Width \ 2
            End If
            If demiHauteur > photoLoaded.Image.Height \ 2 Then
                demiHauteur = photoLoaded.Image.Height \ 2
            End If

            Dim doZoom As Boolean = True
            Dim verifRatio As Single
            ' Rounding and the caps above can distort the window. A change that moves its aspect
            ' more than 0.2% from the output's is dropped, and since the pointer position is then
            ' not recorded, the next move is measured from the older point.
            verifRatio = Math.Abs(demiLargeur * 1.0 / demiHauteur / photoWidth * photoHeight - 1)
            If verifRatio > 0.002 Then
                doZoom = False
            End If

            If doZoom Then
                Photos(CurrentPhoto).Zoom = zoom
                BuildZoom()

                Photos(CurrentPhoto).Left = centerX - demiLargeur
                Photos(CurrentPhoto).right = centerX + demiLargeur
                Photos(CurrentPhoto).Top = centerY - demiHauteur
                Photos(CurrentPhoto).Bottom = centerY + demiHauteur


                If Photos(CurrentPhoto).Left < 0 Then
                    Photos(CurrentPhoto).right -= Photos(CurrentPhoto).Left
                    Photos(CurrentPhoto).Left = 0
                ElseIf Photos(CurrentPhoto).right > photoLoaded.Image.Width Then
                    Photos(CurrentPhoto).Left -= Photos(CurrentPhoto).right - photoLoaded.Image.Width
                    Photos(CurrentPhoto).right = photoLoaded.Image.Width
                End If

                If Photos(CurrentPhoto).Top < 0 Then
                    Photos(CurrentPhoto).Bottom -= Photos(CurrentPhoto).Top
                    Photos(CurrentPhoto).Top = 0
                ElseIf Photos(CurrentPhoto).Bottom > photoLoaded.Image.Height Then
                    Photos(CurrentPhoto).Top -= Photos(CurrentPhoto).Bottom - photoLoaded.Image.Height
                    Photos(CurrentPhoto).Bottom = photoLoaded.Image.Height
                End If


                Dim destRect As New Rectangle(0, 0, photoWidth, photoHeight)
                g = Graphics.FromImage(resisedPhoto)
                g.InterpolationMode = Drawing2D.InterpolationMode.Low
                g.DrawImage(photoLoaded.Image, destRect, _
                    Photos(CurrentPhoto).Left, _
                    Photos(CurrentPhoto).Top, _
                    Photos(CurrentPhoto).right - Photos(CurrentPhoto).Left, _
                    Photos(CurrentPhoto).Bottom - Photos(CurrentPhoto).Top, _
                    GraphicsUnit.Pixel)
                g.Dispose()
                Dim ancienne As Image = PictureBox.Image
                PictureBox.Image = resisedPhoto.Clone
                ancienne.Dispose()
                memoMouseX = mouseX
                memoMouseY = mouseY
            End If
        End If

        MouseIsMoving = False
    End Sub
    ''' <summary>
    ''' Paints the vertical zoom gauge beside the preview, aligned with it. Green means Zoom below
    ''' 1, where source pixels are reduced; red means above 1, where they are enlarged. The bar
    ''' grows as Zoom moves away from 1.
    ''' </summary>
    Private Sub BuildZoom()
        If PictureBoxZoom.Height = 0 Then
            Exit Sub
        End If

        If CurrentPhoto < 0 Then
            Exit Sub
        End If

        PictureBoxZoom.Height = PictureBox.Height
        PictureBoxZoom.Top = PictureBox.Top

        Dim g As Graphics
        Dim zoomHeight As Integer
        Dim fillBrush As Drawing.SolidBrush
        Dim zoomWidth As Integer
        Dim photoZoom As Bitmap
        zoomWidth = PictureBoxZoom.Width
        photoZoom = New Bitmap(PictureBoxZoom.Width, PictureBoxZoom.Height)

        g = Graphics.FromImage(photoZoom)

        ' With a 450 px gauge, Zoom 0.48 gives a green bar of 450 × 0.52 = 234 px; Zoom 2 gives a
        ' red bar of 450 × 0.5 = 225 px.
        If Photos(CurrentPhoto).Zoom < 1 Then
            zoomHeight = PictureBoxZoom.Height * (1.0 - Photos(CurrentPhoto).Zoom)
            fillBrush = New Drawing.SolidBrush(Color.FromArgb(128, 255, 128))
            g.FillRectangle(fillBrush, 0, 0, zoomWidth, PictureBoxZoom.Height)
            fillBrush = New Drawing.SolidBrush(Color.FromArgb(0, 192, 0))
            g.FillRectangle(fillBrush, 0, PictureBoxZoom.Height - zoomHeight, zoomWidth, zoomHeight)
        Else
            zoomHeight = PictureBoxZoom.Height * (1.0 - 1.0 / Photos(CurrentPhoto).Zoom)
            fillBrush = New Drawing.SolidBrush(Color.FromArgb(255, 128, 128))
            g.FillRectangle(fillBrush, 0, 0, zoomWidth, PictureBoxZoom.Height)
            fillBrush = New Drawing.SolidBrush(Color.FromArgb(224, 0, 0))
            g.FillRectangle(fillBrush, 0, PictureBoxZoom.Height - zoomHeight, zoomWidth, zoomHeight)
        End If

        g.Dispose()
        PictureBoxZoom.Image = photoZoom.Clone
    End Sub

    ''' <summary>
    ''' Stores each photo's framing in MemoRecadrages.txt inside the photo folder. It is called when
    ''' the form closes and before another folder is chosen.
    ''' </summary>
    Private Sub SaveData()

        If selectedFolder = "" Then
            Exit Sub
        End If

        Dim filename As String
        filename = selectedFolder & "\MemoRecadrages.txt"
        ' One element more than the photo count: the last stays empty and is written as the final
        ' line, which EtablirListePhotos skips.
        Dim s(NbPhotosATraiter) As String

        ' Fields are written in the order EtablirListePhotos reads them, with numbers in the
        ' current culture.
        For i As Integer = 0 To NbPhotosATraiter - 1
            s(i) = Photos(i).Folder
            s(i) += "|"
            s(i) += Photos(i).Nom
            s(i) += "|"
            s(i) += Photos(i).Top.ToString
            s(i) += "|"
            s(i) += Photos(i).Bottom.ToString
            s(i) += "|"
            s(i) += Photos(i).Left.ToString
            s(i) += "|"
            s(i) += Photos(i).right.ToString
            s(i) += "|"
            s(i) += Photos(i).Zoom.ToString
            s(i) += "|"
            s(i) += Photos(i).ZoomMini.ToString
            s(i) += "|"
            s(i) += Photos(i).recadreH.ToString
            s(i) += "|"
            s(i) += Photos(i).recadreW.ToString
        Next

        System.IO.File.WriteAllLines(filename, s)
    End Sub

    Private Sub Form1_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        SaveData()
    End Sub

    ''' <summary>
    ''' Restores the last valid folder and size, lists the folder's photos and validates everything.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim filename As String
        filename = My.Application.Info.DirectoryPath & "\RedimJPegData.txt"

        If System.IO.File.Exists(filename) Then
            Dim ficLu() As String = System.IO.File.ReadAllLines(filename)


            ' Only the first line is read: folder, then height, then width.
            Dim data() As String = Microsoft.VisualBasic.Split(ficLu(0), "|")
            selectedFolder = data(0)
            photoHeight = CInt(data(1))
            photoWidth = CInt(data(2))
            EtablirListePhotos()

            Controle()

            ' Setting Text raises TextChanged, which parses the value and runs Controle again;
            ' invalid sizes leave the box empty.
            If photoHeightIsOk Then
                TextBoxHauteur.Text = data(1)
            End If
            If photoWidthIsOk Then
                TextBoxLargeur.Text = data(2)
            End If
        End If


    End Sub

    ''' <summary>
    ''' A double-click saves the current crop and moves on, like Enter.
    ''' </summary>
    Private Sub PictureBox_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox.DoubleClick
        SavePhoto()
        If CurrentPhoto < NbPhotosATraiter - 1 Then
            CurrentPhoto = CurrentPhoto + 1
            LoadPhoto(CurrentPhoto)
        End If
    End Sub

End Class
