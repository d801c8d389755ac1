''' <summary>
''' Drives frmTiff through its menu items as a user would, under Xvfb. The Open dialog, the prompts
''' and the error box are answered by a timer that finds them among the open forms.
''' </summary>
Public Class FrmTiffTests
    Implements IDisposable

    ''' <summary>
    ''' The test at the end shows frmTiff writing its saved settings to this path beside the
    ''' executable, so deleting it here makes each test start from the form's defaults.
    ''' </summary>
    Private ReadOnly settingsFile As String = AppDomain.CurrentDomain.BaseDirectory & "settings.dat"
    Private ReadOnly tifFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "tifplayer-test.tif")
    ''' <summary>
    ''' Each page is solid, so one pixel identifies the page shown; Lime is pure green, unlike
    ''' Color.Green.
    ''' </summary>
    Private ReadOnly pageColors() As Color = {Color.Red, Color.Lime, Color.Blue}
    Private ReadOnly form As New frmTiff()
    ''' <summary>
    ''' Every caption the form takes, in order, so a test can check the frames that played even
    ''' after the title has moved on.
    ''' </summary>
    Private ReadOnly titles As New List(Of String)

    Public Sub New()
        ' xUnit builds a fresh instance for each test, so each test gets a new form, a fresh TIFF
        ' and no saved settings.
        IO.File.Delete(settingsFile)
        WriteTiff(tifFile, pageColors)
        AddHandler form.TextChanged, Sub() titles.Add(form.Text)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Closing the form before deleting the settings file also removes whatever the form wrote
        ' while closing.
        form.Close()
        IO.File.Delete(settingsFile)
        IO.File.Delete(tifFile)
    End Sub

    ''' <summary>
    ''' Writes an uncompressed RGB TIFF of 200 x 150 pages, one a colour; libgdiplus cannot save more
    ''' than one page, so Bitmap.SaveAdd is of no use here.
    ''' </summary>
    Private Shared Sub WriteTiff(ByVal path As String, ByVal colors() As Color)
        Const W = 200, H = 150
        Using out As New IO.BinaryWriter(IO.File.Create(path))
            ' The little-endian TIFF header: byte order and 42, then offset 8 of the first page's
            ' directory, which starts straight after it.
            out.Write(&H2A4949) : out.Write(8)
            For i = 0 To colors.Length - 1
                ' The three BitsPerSample shorts sit just past this page's directory (count, nine
                ' 12-byte entries, next-page offset). For page one: 8 + 2 + 108 + 4 = 122, so
                ' pixels start at 128 and the next directory at 128 + 90000 = 90128.
                Dim bits = CInt(out.BaseStream.Position) + 2 + 9 * 12 + 4
                Dim data = bits + 6
                ' Tag, type (3 short, 4 long), count and value: width, height, bits per sample, no
                ' compression, RGB, strip offset, samples per pixel, rows per strip, strip bytes.
                Dim entries(,) As Integer = {{256, 3, 1, W}, {257, 3, 1, H}, {258, 3, 3, bits}, {259, 3, 1, 1}, {262, 3, 1, 2},
                                             {273, 4, 1, data}, {277, 3, 1, 3}, {278, 3, 1, H}, {279, 4, 1, W * H * 3}}
                out.Write(CShort(9))
                For e = 0 To 8
                    ' Each entry is a short tag, a short type, an Int32 count and an Int32 value;
                    ' a single short sits in the low bytes, as the little-endian layout requires.
                    out.Write(CShort(entries(e, 0))) : out.Write(CShort(entries(e, 1))) : out.Write(entries(e, 2)) : out.Write(entries(e, 3))
                Next
                ' Offset of the next page's directory, which follows this page's pixels; 0 ends
                ' the chain on the last page.
                out.Write(If(i = colors.Length - 1, 0, data + W * H * 3))
                For b = 1 To 3
                    out.Write(CShort(8))
                Next
                Dim rgb() As Byte = {colors(i).R, colors(i).G, colors(i).B}
                ' 30000 pixels of 3 bytes give the 90000 bytes declared in StripByteCounts.
                For p = 1 To W * H
                    out.Write(rgb)
                Next
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Runs an action and answers each window that opens modally meanwhile, in turn: a reply is
    ''' typed into the window's box and accepted; past the last reply, the window is closed. Returns
    ''' each window's caption and the text that its box showed. The timer waits half a second, since
    ''' Mono's Open dialog ignores an answer that comes before it has settled.
    ''' </summary>
    Private Shared Function Answering(ByVal action As Action, ByVal ParamArray replies() As String) As List(Of String())
        Dim seen As New List(Of String())
        Dim handled As New List(Of Form)
        Dim tmr As New Timer With {.Interval = 500}
        AddHandler tmr.Tick,
            Sub()
                ' Timer ticks run on the UI thread inside the modal loop that the action starts.
                ' The handled list stops a dialog that is still closing from being answered twice.
                Dim dlg = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Modal AndAlso Not handled.Contains(f))
                If dlg Is Nothing Then Return
                handled.Add(dlg)
                Dim box = EditBox(dlg)
                ' The caption and the box's text as it first appeared, i.e. the value the prompt
                ' offered before the reply.
                seen.Add({dlg.Text, If(box Is Nothing, Nothing, box.Text)})
                ' Replies are used in order of the windows seen; the first window past the last
                ' reply is closed, which cancels it.
                Dim reply = If(seen.Count <= replies.Length, replies(seen.Count - 1), Nothing)
                If reply Is Nothing Then
                    dlg.Close()
                Else
                    box.Text = reply
                    dlg.AcceptButton.PerformClick()
                End If
            End Sub
        tmr.Start()
        ' Blocks until the action and all of its modal windows return. If no modal window
        ' appeared, the list comes back empty.
        action()
        tmr.Dispose()
        Return seen
    End Function

    Private Shared Function ClickAnswering(ByVal item As ToolStripMenuItem, ByVal ParamArray replies() As String) As List(Of String())
        Return Answering(AddressOf item.PerformClick, replies)
    End Function

    ''' <summary>
    ''' Depth-first search for the first TextBox or editable ComboBox; DropDownList combos are
    ''' skipped since their text cannot be typed.
    ''' </summary>
    Private Shared Function EditBox(ByVal parent As Control) As Control
        For Each c As Control In parent.Controls
            If TypeOf c Is TextBox OrElse (TypeOf c Is ComboBox AndAlso CType(c, ComboBox).DropDownStyle = ComboBoxStyle.DropDown) Then Return c
            Dim inner = EditBox(c)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Lets the form run until done, for 15 s at the most; an error box meanwhile fails the test.
    ''' </summary>
    Private Shared Sub WaitFor(ByVal done As Func(Of Boolean))
        Dim deadline = Now.AddSeconds(15)
        ' With no replies, any modal window that opens is closed and recorded, so a non-empty list
        ' fails the test.
        Assert.Empty(Answering(
            Sub()
                Do Until done() OrElse Now > deadline
                    ' DoEvents lets the form's own timers and paint messages run; the short sleep
                    ' keeps the loop from spinning.
                    Application.DoEvents()
                    Threading.Thread.Sleep(10)
                Loop
            End Sub))
    End Sub

    Private Function ShownColor() As Integer
        ' Pixel (10,10) of the shown image, as ARGB, for comparison with pageColors.
        Return CType(form.pctTiff.BackgroundImage, Bitmap).GetPixel(10, 10).ToArgb()
    End Function

    Private Sub OpenTif(Optional ByVal delay As String = Nothing)
        form.Show()
        ' Answers the Open dialog with the test file's path.
        ClickAnswering(form.tsiOpen, tifFile)
        If delay IsNot Nothing Then ClickAnswering(form.tsiSetDelay, delay)
    End Sub

    <Fact>
    Public Sub StartOpensTheWindowWithItsMenusAtTheDesignersSize()
        Dim app As New tif_player.My.MyApplication()
        Dim started As frmTiff = Nothing
        Dim menus As String = Nothing
        Dim size As Size
        Dim tmr As New Timer With {.Interval = 100}
        AddHandler tmr.Tick,
            Sub()
                started = Application.OpenForms.OfType(Of frmTiff)().FirstOrDefault()
                ' app.Run blocks until the main form closes, so the form is inspected from this
                ' timer and closed from it, which ends Run.
                If started Is Nothing OrElse Not started.Visible Then Return
                tmr.Stop()
                menus = String.Join(",", started.mnsTiffMain.Items.Cast(Of ToolStripMenuItem)().Select(
                    Function(m) m.Text & "(" & String.Join(",", m.DropDownItems.Cast(Of ToolStripItem)().Select(Function(i) i.Text)) & ")"))
                size = started.ClientSize
                started.Close()
            End Sub
        tmr.Start()
        app.Run(New String() {})
        tmr.Dispose()
        Assert.Equal("Tif Player", started.Text)
        Assert.Equal("File(&Open,E&xit),Animate(Set delay,Size to image,Play,Pause,Stop)", menus)
        ' A lower bound only, since the window manager under Xvfb may add to the size.
        Assert.True(size.Width >= 503 AndAlso size.Height >= 376, "client size " & size.ToString)
    End Sub

    <Fact>
    Public Sub OpenShowsPageOneAndCancelOrANonTiffDoNot()
        OpenTif()
        Assert.Equal("Tiff Player (File: " & tifFile & " frame 1)", form.Text)
        Assert.Equal(pageColors(0).ToArgb(), ShownColor())

        ' No reply closes the Open dialog; the form then falls back to its bare caption.
        ClickAnswering(form.tsiOpen)
        Assert.Equal("Tiff Player", form.Text)

        Dim notTiff = IO.Path.Combine(IO.Path.GetTempPath(), "tifplayer-test-not.tif")
        IO.File.WriteAllText(notTiff, "not a tiff")
        Dim seen = ClickAnswering(form.tsiOpen, notTiff)
        IO.File.Delete(notTiff)
        ' The Open dialog is the first window seen, and the error box for the bad file is the
        ' second.
        Assert.Equal(2, seen.Count)
        Assert.Equal("Error....", seen(1)(0))
    End Sub

    <Fact>
    Public Sub SetDelayKeepsTheLastPositiveNumber()
        form.Show()
        ' Before any file is open, Set delay shows no prompt.
        Assert.Empty(ClickAnswering(form.tsiSetDelay, "250"))
        OpenTif("250")
        ' The prompt shows 250, not abc, so a non-numeric entry is not kept.
        Assert.Equal("250", ClickAnswering(form.tsiSetDelay, "abc")(0)(1))
        Assert.Equal("250", ClickAnswering(form.tsiSetDelay)(0)(1))
    End Sub

    <Fact>
    Public Sub SizeToImageMultipliesTheImageAndFallsBackToOne()
        form.Show()
        Assert.Empty(ClickAnswering(form.mnuResize, "2"))
        OpenTif()
        ClickAnswering(form.mnuResize, "2")
        Assert.Equal(New Size(400, 300), form.Size)
        ' A factor of 0 resizes to 1 x the image, 200 x 150.
        ClickAnswering(form.mnuResize, "0")
        Assert.Equal(New Size(200, 150), form.Size)
        ClickAnswering(form.mnuResize, "3")
        ' After a valid 3, a factor of 21 also leaves the form at 1 x the image size.
        ClickAnswering(form.mnuResize, "21")
        Assert.Equal(New Size(200, 150), form.Size)
    End Sub

    <Fact>
    Public Sub PlayShowsEveryPageInTurnWithPlayDisabled()
        OpenTif("100")
        form.tsiPlay.PerformClick()
        Assert.False(form.tsiPlay.Enabled)
        WaitFor(Function() form.tsiPlay.Enabled)
        Assert.True(form.tsiPlay.Enabled)
        ' The handler in the constructor recorded every caption, so all three frames can be
        ' checked after playback has finished.
        Dim frames = titles.Where(Function(t) t.StartsWith("Frame ")).ToList()
        Assert.Equal({1, 2, 3}.Select(Function(n) "Frame " & n & ", File: " & tifFile), frames)
        Assert.Equal(pageColors(2).ToArgb(), ShownColor())
    End Sub

    <Fact>
    Public Sub PauseHoldsThePageUntilClickedAgain()
        OpenTif("300")
        form.tsiPlay.PerformClick()
        WaitFor(Function() form.Text.StartsWith("Frame 1"))
        form.tsiPause.PerformClick()
        ' A red Pause item marks the paused state.
        Assert.Equal(Color.Red, form.tsiPause.BackColor)
        Dim held = form.Text
        Dim until = Now.AddSeconds(1)
        ' With a 300 ms delay, a full second of pause would have moved past a frame if playback
        ' had not been held.
        WaitFor(Function() Now > until)
        Assert.Equal(held, form.Text)
        Assert.False(form.tsiPlay.Enabled)
        form.tsiPause.PerformClick()
        Assert.NotEqual(Color.Red, form.tsiPause.BackColor)
        WaitFor(Function() form.tsiPlay.Enabled)
        Assert.Equal("Frame 3, File: " & tifFile, form.Text)
    End Sub

    <Fact>
    Public Sub StopEndsPlaybackAndEnablesPlay()
        OpenTif("300")
        form.tsiPlay.PerformClick()
        WaitFor(Function() form.Text.StartsWith("Frame 1"))
        ' Stop leaves the current frame's caption in place rather than advancing.
        form.tsiStop.PerformClick()
        WaitFor(Function() form.tsiPlay.Enabled)
        Assert.True(form.tsiPlay.Enabled)
        Assert.Equal("Frame 1, File: " & tifFile, form.Text)
    End Sub

    <Fact>
    Public Sub ExitSavesSettingsThatTheNextStartRestores()
        OpenTif("250")
        ClickAnswering(form.mnuResize, "2")
        form.Location = New Point(30, 40)
        form.mnuExit.PerformClick()
        ' Expected order: delay, size factor, Top (Y 40), Left (X 30), then width and height, 2 x
        ' 200 by 2 x 150.
        Assert.Equal({"250", "2", "40", "30", "400", "300"}, IO.File.ReadAllLines(settingsFile))

        Using restarted As New frmTiff()
            restarted.Show()
            ' A new frmTiff restores the saved bounds when shown, before any file is opened.
            Assert.Equal(New Rectangle(30, 40, 400, 300), restarted.Bounds)
            ClickAnswering(restarted.tsiOpen, tifFile)
            Assert.Equal("250", ClickAnswering(restarted.tsiSetDelay)(0)(1))
        End Using
    End Sub
End Class
