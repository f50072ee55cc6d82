' The jobs of pelmeRo, each through the form as Sub Main makes it, against the channel-list
' stand-in that the test command starts as the program's proxy.
Public Class JobTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new JobTests for each test, and Dispose disposes this form, so the next
    ''' My.Forms access hands that test a fresh default instance.
    ''' </summary>
    Private ReadOnly form As internettv

    ' Each test starts the program in an empty run folder, as the start command does.
    Public Sub New()
        ' Relative paths checked below, such as freeiptv.csv, the logos and countid.txt, resolve
        ' against this folder, so it must be current before Show runs the form's Load.
        Directory.SetCurrentDirectory(Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName)
        form = pelmeRo.My.Forms.internettv
        form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
    End Sub

    ' Hands the keys to the form as it gets them from the keyboard.
    Private Sub Press(ByVal ParamArray keys() As Keys)
        For Each key As Keys In keys
            ' ProcessCmdKey is protected, hence the NonPublic and Instance lookup; an empty
            ' Message goes along, and the key is passed as keyData.
            GetType(internettv).GetMethod("ProcessCmdKey", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(form, New Object() {New Message(), key})
        Next
    End Sub

    <Fact>
    Public Sub StartOpensTheWindowWithItsGuide()
        Assert.Equal("FreeIPTV Internet TV Player - v 1.3", form.Text)
        Assert.True(form.Visible And form.pnlGuide.Visible And form.StatusStrip1.Visible)
        Assert.NotNull(form.BackgroundImage)
        Assert.NotNull(form.imgLogo.Image)
        For Each list As ListBox In {form.lstCategory, form.lstSubCategory, form.lstItem}
            Assert.Same(form.pnlGuide, list.Parent)
        Next
        Assert.Contains("KEYBOARD SHORTCUTS", form.Label4.Text)
    End Sub

    <Fact>
    Public Sub LoadListsEachCategoryOfTheTypeOnceAndFetchesTheLogos()
        Assert.True(File.Exists("freeiptv.csv"))
        Assert.True(File.Exists("GOAL.BMP") And File.Exists("EARTH.BMP"))
        Assert.False(File.Exists("NOLOGO.BMP"))
        ' Categories appear in first-seen order, each once, even where several rows share one.
        Assert.Equal({"Sports", "News"}, form.lstCategory.Items.Cast(Of String)())
        Assert.Equal(0, form.lstCategory.SelectedIndex)
        ' Sports' Tennis rows have no logo, too few fields or a non-numeric id.
        Press(Keys.Right)
        ' Right on a category fills the subcategories; only Football is left once the Tennis rows
        ' are dropped.
        Assert.Equal({"Football"}, form.lstSubCategory.Items.Cast(Of String)())
        Assert.Equal("http://www.channellist.example/content/program/welcome.wav", form.SoundPlayer.URL)
        Assert.Equal("http://www.channellist.example/welcome-internettv.wmv", form.InternettvPlayer.URL)
    End Sub

    <Fact>
    Public Sub ArrowsAndEnterMoveThroughTheGuide()
        Press(Keys.Up)
        Assert.Equal(0, form.lstCategory.SelectedIndex)
        ' Up at index 0 stays at 0, and with two categories the second Down stays at 1.
        Press(Keys.Down, Keys.Down)
        Assert.Equal(1, form.lstCategory.SelectedIndex)
        Press(Keys.Right)
        Assert.Equal({"World", "Business"}, form.lstSubCategory.Items.Cast(Of String)())
        Assert.True(form.lstSubCategory.Enabled And Not form.lstCategory.Enabled)
        Press(Keys.Enter)
        ' Each item reads id, a colon, channelname, a space and longname.
        Assert.Equal({"3:GLOBE Globe News", "5:EARTH Earth Today"}, form.lstItem.Items.Cast(Of String)())
        Press(Keys.Left)
        Assert.True(form.lstSubCategory.Enabled And Not form.lstItem.Enabled)
        ' Left returns to the categories, Enter reopens News at World, Down picks Business, and
        ' Right lists its channels.
        Press(Keys.Left, Keys.Enter, Keys.Down, Keys.Right)
        Assert.Equal({"4:MARKET Market Watch"}, form.lstItem.Items.Cast(Of String)())
        ' The first Escape hides the guide and Enter shows it again; the welcome stream keeps
        ' playing throughout.
        Press(Keys.Escape, Keys.Enter)
        Assert.True(form.pnlGuide.Visible And form.lstItem.Enabled)
        Assert.Equal("http://www.channellist.example/welcome-internettv.wmv", form.InternettvPlayer.URL)
    End Sub

    <Fact>
    Public Sub EnterOrRightOnAChannelPlaysItAndCountsTheView()
        ' This goes to News, World, then its items, and Down picks 5:EARTH before Enter plays it.
        Press(Keys.Down, Keys.Right, Keys.Right, Keys.Down, Keys.Enter)
        Assert.Equal("http://media.channellist.example/earth.wmv", form.InternettvPlayer.URL)
        Assert.Equal({"EARTH", "Earth Today", "http://earth.example", "Reports from every continent"}, {form.lblChannelName.Text, form.lblLongname.Text, form.lblURL.Text, form.lblDescription.Text})
        Assert.Equal(New Drawing.Size(64, 48), form.imgLogo.Image.Size)
        Assert.False(form.pnlGuide.Visible)
        ' The view count comes from channelcount.php; Right on the same channel plays it again and
        ' adds one view.
        Dim views As Integer = CInt(File.ReadAllText("countid.txt"))
        Press(Keys.Right)
        Assert.Equal(views + 1, CInt(File.ReadAllText("countid.txt")))
        Assert.False(form.pnlGuide.Visible)
    End Sub

    <Fact>
    Public Sub FTogglesFullscreenOnlyWhilePlaying()
        ' With the player stopped, F must leave full screen off.
        form.InternettvPlayer.URL = ""
        Press(Keys.F)
        Assert.False(form.InternettvPlayer.fullScreen)
        ' This goes to Sports, Football, and Enter plays its first channel, so F now switches to
        ' full screen.
        Press(Keys.Right, Keys.Right, Keys.Enter, Keys.F)
        Assert.True(form.InternettvPlayer.fullScreen)
        Press(Keys.F)
        Assert.False(form.InternettvPlayer.fullScreen)
        Assert.Equal("Returned from fullscreen", form.ToolStripStatusLabel1.Text)
    End Sub

    <Fact>
    Public Sub EscapeHidesTheGuideThenStopsAndCloses()
        Press(Keys.Escape)
        Assert.False(form.pnlGuide.Visible)
        Assert.False(form.IsDisposed)
        ' A second Escape, with the guide already hidden, stops the stream and closes the form.
        Press(Keys.Escape)
        Assert.Equal("", form.InternettvPlayer.URL)
        Assert.True(form.IsDisposed)
    End Sub

    <Fact>
    Public Sub TheStatusBarShowsThePlayersStatus()
        form.InternettvPlayer.URL = ""
        Assert.Equal(form.InternettvPlayer.status, form.ToolStripStatusLabel1.Text)
    End Sub

    <Fact>
    Public Sub ThePlayerFollowsTheFormSize()
        form.Size = New Drawing.Size(800, 600)
        ' The player stays 10 pixels narrower and 30 shorter than the form.
        Assert.Equal(New Drawing.Size(form.Width - 10, form.Height - 30), form.InternettvPlayer.Size)
    End Sub

    <Fact>
    Public Sub ClosingLeavesFullscreenAndClearsTheStream()
        ' The welcome stream is playing from Load, so F goes straight to full screen.
        Press(Keys.F)
        Assert.True(form.InternettvPlayer.fullScreen)
        ' Close on a form opened with Show also disposes it.
        form.Close()
        Assert.False(form.InternettvPlayer.fullScreen)
        Assert.Equal("", form.InternettvPlayer.URL)
        Assert.True(form.IsDisposed)
    End Sub
End Class
