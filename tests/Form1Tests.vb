''' <summary>
''' Drives Form1 as the program wires it: the dialog, the text boxes, the tabs, and the mouse and
''' keyboard events raised through the controls' own On... methods.
''' </summary>
Public Class Form1Tests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance works in its own random temp folder, made in the constructor and deleted
    ''' recursively in Dispose, since xUnit builds a new instance for every test.
    ''' </summary>
    Private ReadOnly dossier As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    ''' <summary>
    ''' The settings file sits beside the tested assembly and is shared by all tests, so it is
    ''' deleted before and after each one; otherwise a form would restore an earlier test's folder
    ''' and size.
    ''' </summary>
    Private ReadOnly dataFile As String = Path.Combine(Path.GetDirectoryName(GetType(Form1).Assembly.Location), "RedimJPegData.txt")
    ''' <summary>
    ''' Background colours are compared as ARGB integers because Color equality also compares names,
    ''' so a named colour would not equal FromArgb with the same channels.
    ''' </summary>
    Private ReadOnly vert As Integer = Color.FromArgb(128, 255, 128).ToArgb()
    Private ReadOnly rouge As Integer = Color.FromArgb(255, 128, 128).ToArgb()
    ''' <summary>
    ''' Every form opened through Ouvrir is kept here, so Dispose releases it even when an assertion
    ''' fails partway through.
    ''' </summary>
    Private ReadOnly forms As New List(Of Form1)

    Public Sub New()
        Directory.CreateDirectory(dossier)
        File.Delete(dataFile)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f As Form1 In forms
            f.Dispose()
        Next
        ' The recursive delete also removes the Recadrées output and MemoRecadrages.txt that the
        ' form writes inside the folder.
        Directory.Delete(dossier, True)
        File.Delete(dataFile)
    End Sub

    ' A photo whose left half is red and right half blue.
    Private Sub Photo(nom As String, w As Integer, h As Integer)
        Dim chemin As String = Path.Combine(dossier, nom)
        ' The name may contain subfolders, such as sub\c.jpg, and Bitmap.Save does not create
        ' missing folders.
        Directory.CreateDirectory(Path.GetDirectoryName(chemin))
        Using b As New Bitmap(w, h), g As Graphics = Graphics.FromImage(b)
            g.Clear(Color.Blue)
            ' Red covers columns 0 to w\2-1; for w = 400 that is columns 0 to 199. JPEG blurs this
            ' edge, so EstRouge uses loose thresholds.
            g.FillRectangle(Brushes.Red, 0, 0, w \ 2, h)
            b.Save(chemin, Imaging.ImageFormat.Jpeg)
        End Using
    End Sub

    Private Function Ouvrir(Optional f As Form1 = Nothing) As Form1
        ' Passing an existing form lets the start test show the form built by the application
        ' framework.
        If f Is Nothing Then f = New Form1()
        forms.Add(f)
        f.Show()
        ' DoEvents lets the Load and Shown handlers run before the test reads the form.
        Application.DoEvents()
        Return f
    End Function

    ' Clicks the button, and OK (or Cancel) in the folder dialog once it is open.
    Private Sub Choisir(f As Form1, chemin As String, Optional ok As Boolean = True)
        ' The path is preset so that the dialog opens on it and OK returns it.
        f.FolderBrowserDialog.SelectedPath = chemin
        ' The button's click shows the dialog modally and does not return, so this WinForms timer
        ' ticks on the UI thread inside the modal loop. It clicks the first open form that is not
        ' a Form1.
        Dim t As New Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               For Each o As Form In Application.OpenForms
                                   If TypeOf o IsNot Form1 Then
                                       ' Stopping first prevents a later tick from clicking a
                                       ' second time.
                                       t.Stop()
                                       CType(If(ok, o.AcceptButton, o.CancelButton), Button).PerformClick()
                                       Exit For
                                   End If
                               Next
                           End Sub
        t.Start()
        f.ButtonChoixPhotos.PerformClick()
        ' PerformClick returns only after the dialog has closed, so the timer is no longer needed.
        t.Dispose()
    End Sub

    ''' <summary>
    ''' The Photos tab is refused until a folder and a size are set, so Prêt sets both before it
    ''' switches tabs.
    ''' </summary>
    Private Function Prêt(w As Integer, h As Integer) As Form1
        Dim f As Form1 = Ouvrir()
        Choisir(f, dossier)
        f.TextBoxLargeur.Text = w.ToString()
        f.TextBoxHauteur.Text = h.ToString()
        f.TabControl.SelectedIndex = 1
        Application.DoEvents()
        Return f
    End Function

    ''' <summary>
    ''' These flags reach protected and private instance members, which GetMethod and GetProperty
    ''' skip by default.
    ''' </summary>
    Private Const caché As Reflection.BindingFlags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic

    ' Calls a protected method, such as a control's OnMouseDown, so the event goes through its wiring.
    Private Sub Protégé(type As Type, nom As String, cible As Object, ParamArray args() As Object)
        ' The method is looked up on its declaring type, and invoking it raises the event through
        ' the control's normal wiring.
        type.GetMethod(nom, caché).Invoke(cible, args)
    End Sub

    Private Sub Souris(c As Control, quoi As String, bouton As MouseButtons, x As Integer, y As Integer)
        ' One click and no wheel delta.
        Protégé(GetType(Control), quoi, c, New MouseEventArgs(bouton, 1, x, y, 0))
    End Sub

    Private Sub Glisser(f As Form1, bouton As MouseButtons, x0 As Integer, y0 As Integer, x1 As Integer, y1 As Integer)
        Souris(f.PictureBox, "OnMouseDown", bouton, x0, y0)
        For i As Integer = 1 To 10
            ' Ten evenly spaced moves, computed with integer division. For a drag from y 10 to 90,
            ' each step adds (80*i)\10, so 18, 26, up to 90.
            Souris(f.PictureBox, "OnMouseMove", bouton, x0 + (x1 - x0) * i \ 10, y0 + (y1 - y0) * i \ 10)
        Next
        Souris(f.PictureBox, "OnMouseUp", bouton, x1, y1)
    End Sub

    ' A key pressed in the control, as its window receives it.
    Private Sub Touche(c As Control, k As Keys)
        ' &H100 is the Windows key-down message. Control.ProcessKeyMessage first offers it to the
        ' parent's key preview, then to the control's own key events.
        Protégé(GetType(Control), "ProcessKeyMessage", c, Message.Create(c.Handle, &H100, New IntPtr(k), IntPtr.Zero))
    End Sub

    Private Function EstRouge(f As Form1, x As Integer, y As Integer) As Boolean
        ' Coordinates are in the cropped image, for example 300x200, not in the scaled picture
        ' box.
        Dim c As Color = CType(f.PictureBox.Image, Bitmap).GetPixel(x, y)
        Return c.R > 160 AndAlso c.B < 96
    End Function

    ' Rows of the zoom bar in the given fill colour.
    Private Function Barre(f As Form1, c As Color) As Integer
        Dim b As Bitmap = CType(f.PictureBoxZoom.Image, Bitmap)
        ' Only exact colour matches in the middle column count, so blended edge rows are left out.
        Return Enumerable.Range(0, b.Height).Count(Function(y) b.GetPixel(b.Width \ 2, y).ToArgb() = c.ToArgb())
    End Function

    <Fact>
    Public Sub StartRestoresFolderAndSize()
        Photo("a.jpg", 64, 64)
        ' The saved line is folder|height|width, as the assertions below show: 200 goes to Hauteur
        ' and 300 to Largeur.
        File.WriteAllLines(dataFile, {dossier & "|200|300"})
        ' The main form, as the application's start names it.
        Dim app As New My.MyApplication()
        ' OnCreateMainForm sets MainForm the way the VB application framework does at start,
        ' without calling Application.Run.
        Protégé(GetType(My.MyApplication), "OnCreateMainForm", app)
        Dim f As Form1 = Ouvrir(Assert.IsType(Of Form1)(GetType(My.MyApplication).GetProperty("MainForm", caché).GetValue(app)))
        Assert.Equal("Recadrage de photos :  " & dossier, f.Text)
        Assert.Equal({"Données", "Photos", "Mode d'emploi"}, f.TabControl.TabPages.Cast(Of TabPage).Select(Function(p) p.Text))
        Assert.Equal("300", f.TextBoxLargeur.Text)
        Assert.Equal("200", f.TextBoxHauteur.Text)
        ' Only a.jpg is in the folder, hence (1).
        Assert.Equal("Choix du dossier de photos (1)", f.ButtonChoixPhotos.Text)
    End Sub

    <Fact>
    Public Sub ChoosingAFolderListsSourcesButNotCrops()
        Photo("a.jpg", 64, 64)
        Photo(Path.Combine("sub", "c.jpg"), 64, 64)
        ' The Recadrées tree mirrors the sources but is not counted, so only a.jpg and sub\c.jpg
        ' give (2).
        Photo(Path.Combine("Recadrées", "a.jpg"), 64, 64)
        Photo(Path.Combine("Recadrées", "sub", "c.jpg"), 64, 64)
        Dim f As Form1 = Ouvrir()
        Choisir(f, dossier)
        Assert.Equal("Choix du dossier de photos (2)", f.ButtonChoixPhotos.Text)
        Assert.Equal(vert, f.ButtonChoixPhotos.BackColor.ToArgb())

        Dim vide As String = Path.Combine(dossier, "sub2")
        Directory.CreateDirectory(vide)
        Choisir(f, vide)
        Assert.Equal("Choix du dossier de photos", f.ButtonChoixPhotos.Text)
        Assert.Equal(rouge, f.ButtonChoixPhotos.BackColor.ToArgb())

        Choisir(f, dossier)
        ' Cancelling after a good choice turns the button red again, rather than keeping the
        ' earlier folder.
        Choisir(f, dossier, False)
        Assert.Equal(rouge, f.ButtonChoixPhotos.BackColor.ToArgb())
    End Sub

    <Fact>
    Public Sub ValidSizeWritesSettingsAndCreatesRecadrees()
        Photo("a.jpg", 64, 64)
        Dim f As Form1 = Ouvrir()
        Choisir(f, dossier)
        f.TextBoxLargeur.Text = "300x"
        ' The trailing non-digit is dropped, and the data file waits until both sizes are valid.
        Assert.Equal("300", f.TextBoxLargeur.Text)
        Assert.False(File.Exists(dataFile))
        f.TextBoxHauteur.Text = "200"
        Assert.Equal(vert, f.TextBoxLargeur.BackColor.ToArgb())
        Assert.Equal(vert, f.TextBoxHauteur.BackColor.ToArgb())
        Assert.Equal({dossier & "|200|300"}, File.ReadAllLines(dataFile))
        Assert.True(Directory.Exists(Path.Combine(dossier, "Recadrées")))
    End Sub

    <Theory>
    <InlineData("31", "32", False, True)>
    <InlineData("32", "32767", True, True)>
    <InlineData("32768", "32", False, True)>
    <InlineData("8192", "8192", True, True)>
    <InlineData("8193", "8192", False, False)>
    Public Sub SizeRules(largeur As String, hauteur As String, largeurOk As Boolean, hauteurOk As Boolean)
        Dim f As Form1 = Ouvrir()
        f.TextBoxLargeur.Text = largeur
        f.TextBoxHauteur.Text = hauteur
        Assert.Equal(If(largeurOk, vert, rouge), f.TextBoxLargeur.BackColor.ToArgb())
        Assert.Equal(If(hauteurOk, vert, rouge), f.TextBoxHauteur.BackColor.ToArgb())
    End Sub

    <Fact>
    Public Sub PhotosTabShowsFittedCentredPhotoOrSendsBack()
        Dim f As Form1 = Ouvrir()
        f.TabControl.SelectedIndex = 1
        ' No folder has been chosen, so the form stays on Données.
        Assert.Equal(0, f.TabControl.SelectedIndex)

        Photo("a.jpg", 400, 400)
        f = Prêt(300, 200)
        Assert.Equal(1, f.TabControl.SelectedIndex)
        Assert.Equal(New Size(300, 200), f.PictureBox.Image.Size)
        ' A 300x200 crop keeps a 1.5 ratio.
        Assert.InRange(f.PictureBox.Width / f.PictureBox.Height, 1.48, 1.52)
        ' The 400x400 photo is fitted to 3:2 across its full width, so the red edge at photo x 200
        ' lands at crop x 150.
        Assert.True(EstRouge(f, 140, 100))
        Assert.False(EstRouge(f, 160, 100))
        Assert.NotNull(f.PictureBoxZoom.Image)

        f.TabControl.SelectedIndex = 0
        f.TextBoxLargeur.Text = "200"
        ' Coming back to Photos applies the new width.
        f.TabControl.SelectedIndex = 1
        Application.DoEvents()
        Assert.Equal(New Size(200, 200), f.PictureBox.Image.Size)
    End Sub

    <Fact>
    Public Sub LeftDragMovesTheCropInsideThePhoto()
        Photo("a.jpg", 400, 200)
        Dim f As Form1 = Prêt(100, 100)
        ' A 400x200 photo fitted to a square crop shows photo columns 100 to 299, putting the red
        ' edge at crop x 50.
        Assert.False(EstRouge(f, 75, 50))
        Dim w As Integer = f.PictureBox.Width
        ' The whole-width drag moves the crop left until it stops at the photo's left edge, which
        ' is all red.
        Glisser(f, MouseButtons.Left, 5, 50, w - 5, 50)
        Assert.True(EstRouge(f, 75, 50))
        ' The crop stopped at the photo's left edge, so a quarter back shows blue again.
        Glisser(f, MouseButtons.Left, w \ 2, 50, w \ 4, 50)
        Assert.True(EstRouge(f, 0, 50))
        Assert.False(EstRouge(f, 99, 50))
    End Sub

    <Fact>
    Public Sub RightDragZoomsNeverBelowTheFit()
        Photo("a.jpg", 400, 200)
        Dim f As Form1 = Prêt(100, 100)
        Dim vertFonce As Color = Color.FromArgb(0, 192, 0)
        Dim auCadrage As Integer = Barre(f, vertFonce)
        Assert.True(auCadrage > 0)

        ' A downward drag would zoom out below the fit, so the bar keeps its size.
        Glisser(f, MouseButtons.Right, 50, 10, 50, 90)
        Assert.Equal(auCadrage, Barre(f, vertFonce))
        Assert.False(EstRouge(f, 75, 50))

        ' An upward drag zooms in and shrinks the dark green part.
        Glisser(f, MouseButtons.Right, 50, 90, 50, 40)
        Assert.InRange(Barre(f, vertFonce), 1, auCadrage - 1)

        ' A long upward drag leaves no dark green rows and some red ones.
        Glisser(f, MouseButtons.Right, 50, 300, 50, 0)
        Assert.Equal(0, Barre(f, vertFonce))
        Assert.True(Barre(f, Color.FromArgb(224, 0, 0)) > 0)
    End Sub

    <Fact>
    Public Sub KeysSaveTheCropAndMove()
        Photo("a.jpg", 400, 400)
        Photo(Path.Combine("sub", "c.jpg"), 400, 400)
        Dim f As Form1 = Prêt(300, 200)
        ' The first photo shown here is sub\c.jpg.
        Assert.EndsWith("c.jpg", f.Text)

        ' Enter saves the crop at the chosen size under Recadrées, mirroring the subfolder, then
        ' moves to the next photo.
        Touche(f, Keys.Enter)
        Using crop As Image = Image.FromFile(Path.Combine(dossier, "Recadrées", "sub", "c.jpg"))
            Assert.Equal(New Size(300, 200), crop.Size)
        End Using
        Assert.EndsWith("a.jpg", f.Text)

        ' Up also saves the current crop, then moves back.
        Touche(f, Keys.Up)
        Assert.True(File.Exists(Path.Combine(dossier, "Recadrées", "a.jpg")))
        Assert.EndsWith("c.jpg", f.Text)

        ' Back on Données, a key typed in a text box neither saves nor moves.
        f.TabControl.SelectedIndex = 0
        Touche(f.TextBoxHauteur, Keys.Enter)
        Assert.EndsWith("c.jpg", f.Text)
    End Sub

    <Fact>
    Public Sub FramingsComeBackAtTheNextStart()
        Photo("a.jpg", 400, 200)
        Photo("b.jpg", 400, 200)
        Photo("c.jpg", 400, 200)
        Dim f As Form1 = Prêt(100, 100)
        Dim premier As String = f.Text
        ' The left drag changes the first photo's framing before Enter saves it and moves on.
        Glisser(f, MouseButtons.Left, 5, 50, f.PictureBox.Width - 5, 50)
        Touche(f, Keys.Enter)
        Dim second As String = f.Text
        f.Close()
        ' A blank line in MemoRecadrages.txt does not stop the reading of the lines after it.
        Dim memo As String = Path.Combine(dossier, "MemoRecadrages.txt")
        ' ReadAllLines finishes reading before WriteAllLines opens the file, so rewriting the file
        ' it reads is fine.
        File.WriteAllLines(memo, {""}.Concat(File.ReadAllLines(memo)))

        ' The new form restores the folder and size from the data file and reopens at the photo
        ' where the last session stopped.
        f = Ouvrir()
        f.TabControl.SelectedIndex = 1
        Application.DoEvents()
        Assert.Equal(second, f.Text)
        Touche(f, Keys.Up)
        Assert.Equal(premier, f.Text)
        ' The first photo comes back with its saved, shifted framing.
        Assert.True(EstRouge(f, 75, 50))
    End Sub

    <Fact>
    Public Sub ModeEmploiShowsTheHelpText()
        Dim f As Form1 = Ouvrir()
        ' The Mode d'emploi text names the memo file.
        Assert.Contains("MemoRecadrages.txt", f.RichTextBox1.Text)
    End Sub

    <Fact>
    Public Sub ResizingKeepsTheAspectCentred()
        Photo("a.jpg", 400, 400)
        Dim f As Form1 = Prêt(300, 200)
        f.ClientSize = New Size(500, 600)
        Application.DoEvents()
        Dim p As PictureBox = f.PictureBox
        Assert.InRange(p.Width / p.Height, 1.48, 1.52)
        ' The picture box is centred vertically in the Photos page.
        Assert.Equal((f.TabPagePhotos.Height - p.Height) \ 2, p.Top)
        ' Horizontally it is centred in the width left after the zoom bar and a 6-pixel gap.
        Assert.Equal((f.TabPagePhotos.Width - f.PictureBoxZoom.Width - 6 - p.Width) \ 2, p.Left)
        Assert.Equal(p.Top, f.PictureBoxZoom.Top)
        ' The zoom bar is kept level with the picture box and the same height.
        Assert.Equal(p.Height, f.PictureBoxZoom.Height)
    End Sub
End Class
