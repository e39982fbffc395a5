Imports System.Reflection

Public Class ViewTests
    ''' <summary>
    ''' xUnit builds a new instance of the class for every test, so Guide.Start runs before each
    ''' test.
    ''' </summary>
    Public Sub New()
        Guide.Start()
    End Sub

    ''' <summary>
    ''' The mode, channel and OriginalChannel are set inside one Ui call. The O/F11 test relies on
    ''' OriginalChannel being one.test when it checks the return to the tuned channel.
    ''' </summary>
    Private Sub Overlay(ByVal sChannel As String)
        Ui(Sub()
               CurrentDisplayMode = DisplayMode.Overlay
               CurrentChannel = sChannel
               OriginalChannel = "one.test"
           End Sub)
    End Sub

    <Fact>
    Public Sub OverlayStripShowsTheShowOnNowOrNoInformation()
        Overlay("two.test")
        ' CurrentShow is cleared first, so the assertion below can only pass if painting the
        ' overlay sets it.
        Ui(Sub() CurrentShow = "")
        Repaint()
        ' PaintOverlay selects the show it draws.
        Assert.Equal(Guide.ShowOn(1, Now).Key, CurrentShow)
        ' The test assumes guide channel 1 is two.test and channel 2 is three.test.
        Dim oNow As TVShow = Guide.ShowOn(2, Now)
        Try
            ' The show on now on three.test is taken out of oShows, so the overlay has nothing to
            ' select and must leave CurrentShow empty. Finally puts it back under the same key so
            ' later tests see the full guide.
            oShows.Remove(oNow.Key)
            Overlay("three.test")
            Ui(Sub() CurrentShow = "")
            Repaint()
            Assert.Equal("", CurrentShow)
        Finally
            oShows.Add(oNow.Key, oNow)
        End Try
    End Sub

    <Fact>
    Public Sub OTogglesOverlayAndTheNextViewAndReturnsToTheTunedChannel()
        Overlay("one.test")
        Press(Keys.O)
        Assert.Equal(DisplayMode.ShowingNext, CurrentDisplayMode)
        Press(Keys.Down)
        Assert.Equal("two.test", CurrentChannel)
        Press(Keys.F11)
        Assert.Equal(DisplayMode.Overlay, CurrentDisplayMode)
        Assert.Equal("one.test", CurrentChannel)
    End Sub

    <Fact>
    Public Sub OverlayChannelKeysStepAndWrap()
        Overlay("one.test")
        ' Right and Up step forward, and Left and Down step back, wrapping at the ends of the
        ' three channels: one to two, two to three, three to one, then one back to three, and
        ' three back to two.
        Press(Keys.Right)
        Assert.Equal("two.test", CurrentChannel)
        Press(Keys.Up)
        Assert.Equal("three.test", CurrentChannel)
        Press(Keys.Right)
        Assert.Equal("one.test", CurrentChannel)
        Press(Keys.Left)
        Assert.Equal("three.test", CurrentChannel)
        Press(Keys.Down)
        Assert.Equal("two.test", CurrentChannel)
    End Sub

    <Fact>
    Public Sub ZCyclesTheOverlaySizes()
        Overlay("one.test")
        ' The test starts from Large with the sizes applied, so each Z steps Small, Medium, Large
        ' and Small again. After each of the first three presses, the overlay picture's height
        ' must equal the matching oUFS value.
        Ui(Sub()
               CurrentOverlaySize = OverlaySize.Large
               epgDraw.FixOverlaySizes(CurrentOverlaySize)
           End Sub)
        Press(Keys.Z)
        Assert.Equal(OverlaySize.Small, CurrentOverlaySize)
        Assert.Equal(oUFS.epgOverlaySmall, Ui(Function() frmMain.picChanOverlay.Height))
        Press(Keys.Z)
        Assert.Equal(OverlaySize.Medium, CurrentOverlaySize)
        Assert.Equal(oUFS.epgOverlayMedium, Ui(Function() frmMain.picChanOverlay.Height))
        Press(Keys.Z)
        Assert.Equal(OverlaySize.Large, CurrentOverlaySize)
        Assert.Equal(oUFS.epgOverlayLarge, Ui(Function() frmMain.picChanOverlay.Height))
        Press(Keys.Z)
        Assert.Equal(OverlaySize.Small, CurrentOverlaySize)
    End Sub

    <Fact>
    Public Sub BrowseGridMovesBetweenShowsDaysAndChannels()
        Ui(Sub() CurrentDisplayMode = DisplayMode.Overlay)
        ' This test pairs channel 0 of the guide with one.test.
        Dim oNow As TVShow = Guide.ShowOn(0, Now)
        Ui(Sub()
               CurrentChannel = "one.test"
               CurrentShow = oNow.Key
           End Sub)
        Press(Keys.B)
        Assert.Equal(DisplayMode.Browse, CurrentDisplayMode)
        ' After B, the grid's BaseMinute must fall on a half-hour boundary.
        Assert.Equal(0, BaseMinute Mod 30)
        Repaint()
        ' Browse draws into pictureBox1 and hides the overlay picture.
        Assert.True(Ui(Function() frmMain.pictureBox1.Visible AndAlso Not frmMain.picChanOverlay.Visible))
        Dim dStart As Date = oNow.StartTime
        ' Right and Left move one hour, Shift moves seven hours and Control moves 25 hours. Each
        ' pair of presses must land back on the starting show's time.
        Press(Keys.Right)
        Assert.Equal(dStart.AddHours(1), CType(oShows(CurrentShow), TVShow).StartTime)
        Press(Keys.Left)
        Assert.Equal(dStart, CType(oShows(CurrentShow), TVShow).StartTime)
        Press(Keys.Right Or Keys.Shift)
        Assert.Equal(dStart.AddHours(7), CType(oShows(CurrentShow), TVShow).StartTime)
        Press(Keys.Left Or Keys.Shift)
        Assert.Equal(dStart, CType(oShows(CurrentShow), TVShow).StartTime)
        Press(Keys.Right Or Keys.Control)
        Assert.Equal(dStart.AddHours(25), CType(oShows(CurrentShow), TVShow).StartTime)
        Press(Keys.Left Or Keys.Control)
        Assert.Equal(dStart, CType(oShows(CurrentShow), TVShow).StartTime)
        Press(Keys.Down)
        Assert.Equal("two.test", CurrentChannel)
        ' Down moves both the channel and the selected show onto the next channel's row.
        Assert.Equal("two.test", CType(oShows(CurrentShow), TVShow).ChannelKey)
        Press(Keys.Up)
        Assert.Equal("one.test", CurrentChannel)
    End Sub

    <Fact>
    Public Sub NowAndNextViewsSwitchWithLeftAndRight()
        Ui(Sub() CurrentChannel = "one.test")
        Press(Keys.N)
        Assert.Equal(DisplayMode.ShowingNow, CurrentDisplayMode)
        Repaint()
        ' Painting the Now view selects the show on now on the current channel.
        Assert.Equal(Guide.ShowOn(0, Now).Key, CurrentShow)
        Press(Keys.Right)
        Assert.Equal(DisplayMode.ShowingNext, CurrentDisplayMode)
        Repaint()
        ' The Next view picks the show on an hour from now on the same channel.
        Assert.Equal(Guide.ShowOn(0, Now.AddHours(1)).Key, CurrentShow)
        Press(Keys.Down)
        Assert.Equal("two.test", CurrentChannel)
        ' Left returns from Next to Now without changing the channel, and F7 switches to Next.
        Press(Keys.Left)
        Assert.Equal(DisplayMode.ShowingNow, CurrentDisplayMode)
        Press(Keys.Up)
        Assert.Equal("one.test", CurrentChannel)
        Press(Keys.F7)
        Assert.Equal(DisplayMode.ShowingNext, CurrentDisplayMode)
    End Sub

    <Fact>
    Public Sub ChannelBrowserShowsTheSelectedChannel()
        Ui(Sub() CurrentChannel = "two.test")
        Press(Keys.C)
        Assert.Equal(DisplayMode.ChannelBrowser, CurrentDisplayMode)
        Repaint()
        ' CurrentChannel is two.test, paired with guide channel 1. Down moves the browser to the
        ' channel paired with index 2.
        Assert.Equal(Guide.ShowOn(1, Now).Key, CurrentShow)
        Press(Keys.Down)
        Repaint()
        Assert.Equal(Guide.ShowOn(2, Now).Key, CurrentShow)
    End Sub

    <Fact>
    Public Sub HelpTurnsItsThreePagesAndAnyOtherKeyCloses()
        ' H is started here and completed by Finish once the dialog has closed, so the keys in
        ' between reach the open help dialog.
        Dim ar As IAsyncResult = Begin(Keys.H)
        ' CurrentPage is private, so it is read through reflection on the UI thread. Right from
        ' page 3 gives page 1, so paging wraps.
        Dim page As FieldInfo = GetType(frmHelp).GetField("CurrentPage", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim oHelp As frmHelp = DialogKey(Of frmHelp)(Keys.Left, False)
        Assert.Equal(3, Ui(Function() CInt(page.GetValue(oHelp))))
        DialogKey(Of frmHelp)(Keys.Right, False)
        Assert.Equal(1, Ui(Function() CInt(page.GetValue(oHelp))))
        DialogKey(Of frmHelp)(Keys.Right, False)
        Assert.Equal(2, Ui(Function() CInt(page.GetValue(oHelp))))
        ' Q is not a paging key, so it closes the dialog, which the IsDisposed check confirms.
        DialogKey(Of frmHelp)(Keys.Q)
        Finish(ar)
        Assert.True(oHelp.IsDisposed)
    End Sub

    <Fact>
    Public Sub ACollapsedGuideKeepsItsBuffersUntilItOpensAgain()
        ' The original size is saved so Finally restores it even when the assertion fails.
        Dim oSize As Size = Ui(Function() frmMain.Size)
        Ui(Sub()
               CurrentDisplayMode = DisplayMode.Browse
               frmMain.RePaintMain()
           End Sub)
        ' The value after a full Browse repaint is the baseline.
        Dim oLast As Size = frmMain.iLastSize
        Try
            Ui(Sub()
                   ' A height of 8 collapses the window. CheckSizes must then leave iLastSize as
                   ' it was.
                   frmMain.Height = 8
                   frmMain.CheckSizes()
               End Sub)
            Assert.Equal(oLast, frmMain.iLastSize)
        Finally
            Ui(Sub()
                   frmMain.Size = oSize
                   frmMain.CheckSizes()
               End Sub)
        End Try
    End Sub

    <Fact>
    Public Sub AboutShowsAndAnyKeyCloses()
        Dim ar As IAsyncResult = Begin(Keys.A)
        ' M is an arbitrary key, and any key must close the dialog.
        Dim oAbout As frmAbout = DialogKey(Of frmAbout)(Keys.M)
        Finish(ar)
        Assert.True(oAbout.IsDisposed)
    End Sub

    <Fact>
    Public Sub MessageDialogsCloseOnXOrEscapeAndConfirmOnYEnterOrSpace()
        ' Each key gets a fresh OK/Cancel dialog. BeginInvoke runs it on the UI thread while the
        ' test thread presses keys into it, and bOk receives the result when it closes.
        For Each k As Keys In {Keys.X, Keys.Escape, Keys.Y, Keys.Enter, Keys.Space}
            Dim bOk As Boolean
            Dim ar As IAsyncResult = frmMain.BeginInvoke(New Action(Sub() bOk = LaunchOKCancelDlg("T", "M", "F")))
            ' Other keys leave it open.
            Assert.True(DialogKey(Of frmDlg)(Keys.A, False).Visible)
            DialogKey(Of frmDlg)(k)
            Finish(ar)
            ' Y, Enter and Space must confirm, while X and Escape must return False.
            Assert.Equal(k = Keys.Y OrElse k = Keys.Enter OrElse k = Keys.Space, bOk)
        Next
        ' A part repainted alone, as after another window covered it, is laid out as in the whole.
        Dim onPaint As MethodInfo = GetType(frmDlg).GetMethod("picMessage_Paint", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim Drawn As Func(Of Rectangle, Byte()) = Function(rPart) Ui(Function()
                                                                         ' Each call builds its own dialog and a bitmap sized
                                                                         ' to picMessage, and disposes both after encoding.
                                                                         Using oDlg As New frmDlg, b As New Bitmap(oDlg.picMessage.Width, oDlg.picMessage.Height)
                                                                             Using g As Graphics = Graphics.FromImage(b)
                                                                                 onPaint.Invoke(oDlg, New Object() {oDlg.picMessage, New PaintEventArgs(g, rPart)})
                                                                             End Using
                                                                             Return Png(b)
                                                                         End Using
                                                                     End Function)
        Assert.Equal(Drawn(New Rectangle(0, 0, 576, 288)), Drawn(New Rectangle(0, 0, 200, 100)))
    End Sub
End Class
