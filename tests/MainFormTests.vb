' The forms share one display, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives MainForm as a user does, on photos made in a temporary folder that stands in for the
''' desktop; its modal dialogs are answered from a Timer.
''' </summary>
Public Class MainFormTests
    Implements IDisposable

    Private ReadOnly desktop As String = IO.Path.Combine(IO.Path.GetTempPath(), "PicMergerTests" + Guid.NewGuid().ToString("N"))
    Private ReadOnly photos As String = IO.Path.Combine(desktop, "photos")
    Private ReadOnly forms As New List(Of MainForm)

    Public Sub New()
        IO.Directory.CreateDirectory(photos)
        ' Under Mono the folder dialog's Desktop root lists the folders of XDG_DESKTOP_DIR.
        Environment.SetEnvironmentVariable("XDG_DESKTOP_DIR", desktop)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' A form left open would be taken for the next test's dialog.
        forms.ForEach(Sub(f) f.Dispose())
        IO.Directory.Delete(desktop, True)
    End Sub

    Private Shared ReadOnly Property Settings As Global.PicMerger.My.MySettings
        Get
            Return Global.PicMerger.My.MySettings.Default
        End Get
    End Property

    Private Function StartForm() As MainForm
        Dim form As New MainForm()
        forms.Add(form)
        form.Show()
        Return form
    End Function

    ''' <summary>
    ''' Waits for the next dialog, selects the folder node under Desktop named nodeText if one is
    ''' given, and presses the button named buttonText.
    ''' </summary>
    Private Shared Sub Answer(buttonText As String, Optional nodeText As String = Nothing)
        ' A modal dialog runs its own message loop, so this Timer keeps ticking on the UI thread
        ' while the PerformClick that opened the dialog is still blocked; Answer must therefore be
        ' called before that click.
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick,
            Sub()
                ' Any open form that is not a MainForm is taken to be the dialog, which is why
                ' Dispose closes every form a test started.
                Dim dialog As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) TypeOf f IsNot MainForm)
                If dialog Is Nothing Then Return
                ' Disposing the Timer on the first tick that finds a dialog means each Answer call
                ' answers exactly one dialog.
                t.Dispose()
                If nodeText IsNot Nothing Then
                    Dim tree As TreeView = dialog.Controls.OfType(Of TreeView)().Single()
                    ' Nodes(0) is the Desktop root, whose children are the folders of the
                    ' temporary desktop; Single throws unless exactly one child carries nodeText.
                    tree.SelectedNode = tree.Nodes(0).Nodes.Cast(Of TreeNode)().Single(Function(n) n.Text = nodeText)
                End If
                dialog.Controls.OfType(Of Button)().Single(Function(b) b.Text = buttonText).PerformClick()
            End Sub
        t.Start()
    End Sub

    Private Sub PickPhotos(form As MainForm)
        ' The answer is armed first, because SelectBtn's click does not return until the dialog
        ' closes.
        Answer("OK", "photos")
        form.SelectBtn.PerformClick()
    End Sub

    ''' <summary>Presses ②作成, closes its closing message and returns the one out folder.</summary>
    Private Function Merge(form As MainForm) As String
        Answer("OK")
        form.DoBtn.PerformClick()
        ' Single fails the test unless exactly one out folder was made, and it must be inside the
        ' photo folder.
        Return IO.Directory.GetDirectories(photos, "out*").Single()
    End Function

    ''' <summary>Writes p1.jpg, p2.jpg, … at 400 x 300, each with its colour on the upper half and white below.</summary>
    Private Sub MakePhotos(ParamArray colors As Color())
        ' Colour i is written as p(i+1).jpg, so three colours give p1.jpg to p3.jpg, and name
        ' order matches argument order.
        For i As Integer = 0 To colors.Length - 1
            Using photo As New Bitmap(400, 300), g As Graphics = Graphics.FromImage(photo), brush As New SolidBrush(colors(i))
                g.Clear(Color.White)
                g.FillRectangle(brush, 0, 0, 400, 150)
                photo.Save(IO.Path.Combine(photos, "p" + (i + 1).ToString() + ".jpg"), Imaging.ImageFormat.Jpeg)
            End Using
        Next
    End Sub

    Private Shared Sub AssertPixel(expected As Color, sheet As Bitmap, x As Integer, y As Integer)
        Dim actual As Color = sheet.GetPixel(x, y)
        ' Each channel may differ by up to 47, which absorbs JPEG compression loss while still
        ' telling the test colours apart.
        Assert.True(Math.Abs(CInt(actual.R) - expected.R) < 48 AndAlso Math.Abs(CInt(actual.G) - expected.G) < 48 AndAlso
                    Math.Abs(CInt(actual.B) - expected.B) < 48, $"({x}, {y}) is {actual}, not {expected}")
    End Sub

    <Fact>
    Public Sub StartRestoresTheChoicesOfAnEarlierRun()
        ' Saving and then reloading makes the form read the persisted values rather than ones held
        ' only in memory.
        Settings.pIsKgSize = True
        Settings.pIsNum4 = False
        Settings.Save()
        Settings.Reload()

        Dim form As MainForm = StartForm()

        Assert.Equal("PicMerger1.0", form.Text)
        ' pIsKgSize True must show as a checked ChkBox, and pIsNum4 False must show as RBtn2.
        Assert.True(form.ChkBox.Checked)
        Assert.True(form.RBtn2.Checked)
    End Sub

    <Fact>
    Public Sub SelectShowsTheFolderAndCountsItsTopLevelJpgsAndCancelChangesNothing()
        MakePhotos(Color.Red, Color.Lime, Color.Blue)
        IO.Directory.CreateDirectory(IO.Path.Combine(photos, "sub"))
        ' The copy inside a subfolder must not be counted, so the expected count stays at 3.
        IO.File.Copy(IO.Path.Combine(photos, "p1.jpg"), IO.Path.Combine(photos, "sub", "p9.jpg"))
        Dim form As MainForm = StartForm()

        Answer("Cancel")
        form.SelectBtn.PerformClick()
        Assert.Equal("", form.FolderTBox.Text)
        Assert.Equal("写真数：0", form.StatLbl.Text)
        Assert.False(form.DoBtn.Enabled)

        PickPhotos(form)
        Assert.Equal(photos, form.FolderTBox.Text)
        Assert.Equal("写真数：3", form.StatLbl.Text)
        Assert.True(form.DoBtn.Enabled)
    End Sub

    <Fact>
    Public Sub MergeFourToAPostcardSheetInNameOrderInsideThePhotoFolder()
        MakePhotos(Color.Red, Color.Lime, Color.Blue, Color.Yellow, Color.Magenta)
        ' Starting from False lets the final assertion show that pressing RBtn4 saved the choice.
        Settings.pIsNum4 = False
        Dim form As MainForm = StartForm()
        form.ChkBox.Checked = True
        form.RBtn4.PerformClick()
        PickPhotos(form)

        Dim out As String = Merge(form)

        Assert.Matches("^out\d{8}_\d{6}$", IO.Path.GetFileName(out))
        ' Only the photos folder may exist on the desktop, so the merge wrote nothing beside it.
        Assert.Equal({photos}, IO.Directory.GetFileSystemEntries(desktop))
        ' Five photos in groups of four give two sheets.
        Assert.Equal({"img0.jpg", "img1.jpg"}, IO.Directory.GetFiles(out).Select(AddressOf IO.Path.GetFileName).OrderBy(Function(n) n))
        Using sheet As New Bitmap(IO.Path.Combine(out, "img0.jpg"))
            Assert.Equal(New Size(1636, 1227), sheet.Size)
            ' With cells of 818 x about 613, x 409 and 1227 are the cell centres, and y 150 and
            ' 764 fall in the coloured upper half of the top and bottom rows.
            AssertPixel(Color.Red, sheet, 409, 150)
            AssertPixel(Color.Lime, sheet, 1227, 150)
            AssertPixel(Color.Blue, sheet, 409, 764)
            AssertPixel(Color.Yellow, sheet, 1227, 764)
        End Using
        ' The short last group leaves its other cells undrawn.
        Using sheet As New Bitmap(IO.Path.Combine(out, "img1.jpg"))
            AssertPixel(Color.Magenta, sheet, 409, 150)
            AssertPixel(Color.Black, sheet, 1227, 150)
            AssertPixel(Color.Black, sheet, 409, 764)
            AssertPixel(Color.Black, sheet, 1227, 764)
        End Using
        ' The progress bar counts finished sheets: two here.
        Assert.Equal(2, form.PBar.Value)
        Assert.True(form.DoBtn.Enabled AndAlso form.SelectBtn.Enabled)
        Settings.Reload()
        Assert.True(Settings.pIsNum4)
    End Sub

    <Fact>
    Public Sub MergeTwoTurnedSideBySideAtTheSmallerSize()
        MakePhotos(Color.Red, Color.Lime, Color.Blue)
        Settings.pIsNum4 = True
        Dim form As MainForm = StartForm()
        form.ChkBox.Checked = False
        form.RBtn2.PerformClick()
        PickPhotos(form)

        Dim out As String = Merge(form)

        ' Turned clockwise, each photo's coloured upper half lies on the right of its cell.
        Using sheet As New Bitmap(IO.Path.Combine(out, "img0.jpg"))
            ' The two cells are 716 wide, so x 179 and 537 are the left and right quarters of the
            ' first cell, and x 895 and 1253 are the same quarters of the second.
            Assert.Equal(New Size(1432, 1074), sheet.Size)
            AssertPixel(Color.White, sheet, 179, 537)
            AssertPixel(Color.Red, sheet, 537, 537)
            AssertPixel(Color.White, sheet, 895, 537)
            AssertPixel(Color.Lime, sheet, 1253, 537)
        End Using
        Using sheet As New Bitmap(IO.Path.Combine(out, "img1.jpg"))
            AssertPixel(Color.Blue, sheet, 537, 537)
            ' The second cell of the last sheet stays black because only the third photo is left
            ' for that sheet.
            AssertPixel(Color.Black, sheet, 1253, 537)
        End Using
        Settings.Reload()
        ' The setting started as True, so False proves that pressing RBtn2 saved the choice.
        Assert.False(Settings.pIsNum4)
    End Sub

    <Fact>
    Public Sub MergeOfAnEmptyFolderLeavesAnEmptyOutFolder()
        Dim form As MainForm = StartForm()
        PickPhotos(form)

        Dim out As String = Merge(form)

        Assert.Empty(IO.Directory.GetFileSystemEntries(out))
        ' With no photos, no sheet is made and the progress bar stays at 0.
        Assert.Equal(0, form.PBar.Value)
    End Sub

    <Fact>
    Public Sub MergeStoppedByAnUnreadablePhotoShowsAnErrorAndFreesTheButtons()
        MakePhotos(Color.Red, Color.Lime)
        ' A text file with a .jpg name is counted as a photo but cannot be loaded as an image.
        IO.File.WriteAllText(IO.Path.Combine(photos, "p3.jpg"), "not a photo")
        Dim form As MainForm = StartForm()
        form.RBtn2.PerformClick()
        PickPhotos(form)

        ' Merge closes the error message in place of the closing one.
        Dim out As String = Merge(form)

        ' The first pair still produces img0.jpg; the bad file stops the merge in the second group
        ' before img1.jpg is written.
        Assert.Equal({"img0.jpg"}, IO.Directory.GetFiles(out).Select(AddressOf IO.Path.GetFileName))
        Assert.Equal(1, form.PBar.Value)
        Assert.True(form.DoBtn.Enabled AndAlso form.SelectBtn.Enabled)
    End Sub

    <Fact>
    Public Sub PostcardCheckBoxIsSavedAtOnceAndShownAtTheNextStart()
        Settings.pIsKgSize = False
        Settings.Save()

        ' The test itself does not call Save, so a True after Reload can only come from the form
        ' saving when the box changes.
        StartForm().ChkBox.Checked = True
        Settings.Reload()

        Assert.True(Settings.pIsKgSize)
        ' A second, fresh form must show the saved value on its check box.
        Assert.True(StartForm().ChkBox.Checked)
    End Sub
End Class
