' Hosts a program-guide window that turns keystrokes into changes of the shared guide state and
' repaints whichever picture box suits the current display mode. Form1_KeyDown handles global
' hotkeys first and passes any other key to a per-mode handler (Overlay_Hndlr, Browse_Hndlr,
' SearchResults_Hndlr, Next_Hndlr or NowShowing_Hndlr), and most paths then end in RePaintMain.
' These handlers change module-level state such as CurrentShow, CurrentChannel, BaseMinute and
' CurrentDisplayMode, which the paint handlers read when they draw. The form also implements the
' single-instance interface: WndProc raises WndProc2 so a listener can claim messages, and
' HandleCommand takes arguments sent by another launch. Drawing waits until bLoading is False and
' bInit is True.
Option Explicit On
Imports mMain.SingleInstance
Public Class Form1
    Inherits System.Windows.Forms.Form
    Implements mMain.SingleInstance.ISingleInstanceForm
#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region
    ''' <summary>
    ''' Raised for every window message before default processing; a subscriber that sets handled to
    ''' True stops the base WndProc from running for that message.
    ''' </summary>
    Public Event WndProc2(ByVal m As System.Windows.Forms.Message, ByRef handled As Boolean) Implements mMain.SingleInstance.ISingleInstanceForm.WndProc
    ''' <summary>
    ''' Stays True until cleared elsewhere; while it is set, RePaintMain and PaintView draw nothing.
    ''' </summary>
    Public bLoading As Boolean = True
    ''' <summary>
    ''' Pictureperson size that the buffers were last built for; starting at 0x0 makes the first
    ''' CheckSizes call with a non-empty pictureBox1 rebuild them.
    ''' </summary>
    Public iLastSize As Size = New Size(0, 0)
    Public sLoadingText As String = "LOADING - PLEASE WAIT"
    ''' <summary>
    ''' Both bitmaps start at 1x1 so the Dispose calls in CheckSizes never meet Nothing on the first
    ''' resize.
    ''' </summary>
    Private imgOffscreen As Image = New Bitmap(1, 1)
    Private imgBackground As Image = New Bitmap(1, 1)
    Public bSizeDirty As Boolean = True
#Region " Class Extensions "

#Region " API Utilities "
    ''' <summary>
    ''' Message is a structure passed ByVal to the event, so subscribers get a copy; only the
    ''' handled flag comes back to decide whether the base procedure runs.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

        Dim bHandled As Boolean = False

        RaiseEvent WndProc2(m, bHandled)

        If Not bHandled Then
            MyBase.WndProc(m)
        End If

    End Sub
    ''' <summary>
    ''' Shadows the form's Handle so the interface member maps to the same window handle; reading
    ''' Control.Handle creates the window if it does not exist yet.
    ''' </summary>
    Public Shadows ReadOnly Property Handle() As IntPtr Implements ISingleInstanceForm.Handle
        Get
            Return MyBase.Handle
        End Get

    End Property
    ''' <summary>
    ''' Tries to read strCmd as a Base64-serialized string array; if that throws, the raw text is
    ''' passed on as a one-element array. An exception from the array overload, or a Nothing result
    ''' whose For Each then fails, also lands in this Catch and falls back to the raw text.
    ''' </summary>
    Public Sub HandleCommand(ByVal strCmd As String) Implements ISingleInstanceForm.HandleCommand
        Dim strArgs() As String = Nothing
        Try
            strArgs = mMain.SerialHelper.DeserializeFromBase64String(strCmd)
            HandleCommand(strArgs)
        Catch
            HandleCommand(New String() {strCmd})
        Finally
            strArgs = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Brings the form up in overlay mode with both picture boxes hidden; RePaintMain later makes
    ''' one of them visible according to the mode.
    ''' </summary>
    Public Sub HandleCommand(ByVal strArgs() As String) Implements ISingleInstanceForm.HandleCommand

        Dim strArg As String

        For Each strArg In strArgs
            ' WOULD HANDLE COMMAND LINE STUFF HERE
        Next strArg
        Try

            Me.Show()
            picChanOverlay.Visible = False
            pictureBox1.Visible = False


            EPGUtils.CurrentDisplayMode = EPGUtils.DisplayMode.Overlay
            ' Arguments are joined with ";" and searched as a substring, so any argument
            ' containing "refresh" triggers the call; for example {"tune","refresh"} gives
            ' "tune;refresh", InStr returns 6 and SendFullScreenKeys runs.
            Dim strOverride As String = Join(strArgs, ";")
            If InStr(strOverride, "refresh") > 0 Then
                ssControl.SendFullScreenKeys(Me)
            End If
        Catch

        End Try
    End Sub

    ''' <summary>
    ''' The Try block is empty, so loading only moves focus to the form.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

        Catch ex As Exception

        End Try
        Me.Focus()
    End Sub

#End Region

#Region " Static Declarations "


    ''' <summary>
    ''' Overlay mode changes only the channel: Left/Down step back and Right/Up step forward through
    ''' epgDraw, and the result is stored even when it is empty; every other listed key is ignored.
    ''' </summary>
    Public Sub Overlay_Hndlr(ByVal e As System.Windows.Forms.KeyEventArgs)
        Select Case e.KeyCode
            Case Keys.Left, Keys.Down
                '"Channel Down"
                CurrentChannel = epgDraw.GetPreviousChannel(CurrentChannel)
                ' Called after every channel change so epgDraw can adjust the vertical channel
                ' list.
                epgDraw.EnsureChannelVisible(-1)
            Case Keys.Right, Keys.Up
                '"Channel Up"
                CurrentChannel = epgDraw.GetNextChannel(CurrentChannel)
                epgDraw.EnsureChannelVisible(-1)
            Case Keys.Enter

            Case Keys.Back

            Case Keys.Tab

            Case Keys.Clear

            Case Keys.Shift

            Case Keys.Control

            Case Keys.Alt

            Case Keys.Pause

            Case Keys.CapsLock

            Case Keys.Escape

            Case Keys.Space

            Case Keys.PageUp

            Case Keys.PageDown

            Case Keys.End

            Case Keys.Home

            Case Keys.Insert

            Case Keys.Delete

            Case Keys.NumLock

        End Select

    End Sub
    ''' <summary>
    ''' Browse grid: Left/Right move CurrentShow along the same channel and scroll the time window
    ''' if needed, and Up/Down change the channel and select the show at the window's left edge.
    ''' Ctrl widens a horizontal step by a day (1440 minutes) and Shift by six hours (360).
    ''' </summary>
    Public Sub Browse_Hndlr(ByVal e As System.Windows.Forms.KeyEventArgs)
        Select Case e.KeyCode
            Case Keys.Left
                '"Move Time Up"
                If CurrentShow <> "" Then
                    If oShows.Contains(CurrentShow) Then
                        Dim iAdjust As Integer = 0
                        Dim oComparisonShow As TVShow
                        If e.Control Then
                            iAdjust = -1440
                        ElseIf e.Shift Then
                            iAdjust = -360
                        End If
                        oComparisonShow = oShows(CurrentShow)
                        Dim sNewShow As String = ""
                        ' Left edge of the visible window as a time of day on BaseDate; BaseDay is
                        ' not added here, unlike in the Up and Down cases.
                        Dim dDayToTest As Date = BaseDate.AddMinutes(BaseMinute)
                        ' Searches backward from the current show's start, moved earlier by
                        ' iAdjust; for a 20:00 show with Shift held the search starts at 14:00.
                        sNewShow = GetShowOn(oComparisonShow.ChannelKey, oComparisonShow.FullDateTime.AddMinutes(iAdjust), SearchCompare.dPrevious)
                        If sNewShow <> "" AndAlso oShows.Contains(sNewShow) Then
                            CurrentShow = sNewShow
                            oComparisonShow = oShows(CurrentShow)
                            ' If the new show ends before the left edge plus one minute, the
                            ' window moves so the show ends 60 minutes in; if it starts past the
                            ' right edge, the window moves so it starts 60 minutes in. With
                            ' BaseDate at midnight, a show ending at 18:30 gives 1110 - 60 = 1050.
                            If oComparisonShow.EndTime < dDayToTest.AddMinutes(1) Then
                                BaseMinute = DateDiff(DateInterval.Minute, BaseDate, oComparisonShow.EndTime) - 60
                            ElseIf oComparisonShow.StartTime > dDayToTest.AddMinutes(oUFS.cMaxMinutesDisplayed) Then
                                BaseMinute = DateDiff(DateInterval.Minute, BaseDate, oComparisonShow.StartTime.AddMinutes(-60))
                            End If
                        End If
                        oComparisonShow = Nothing
                    End If
                End If

                ' Snaps the window start to a 30-minute boundary, e.g. 1075 becomes 1050; VB Mod
                ' keeps the dividend's sign, so -45 becomes -30.
                If (BaseMinute Mod 30) <> 0 Then
                    BaseMinute = BaseMinute - (BaseMinute Mod 30)
                End If

            Case Keys.Right
                '"Move Time Down"
                If CurrentShow <> "" Then
                    If oShows.Contains(CurrentShow) Then
                        Dim iAdjust As Integer = 0
                        Dim oComparisonShow As TVShow
                        oComparisonShow = oShows(CurrentShow)
                        If e.Control Then
                            iAdjust = 1440
                        ElseIf e.Shift Then
                            iAdjust = 360
                        End If
                        ' Searches forward from one minute after the current show ends, plus
                        ' iAdjust; a 20:00 show lasting 30 minutes starts the search at 20:31.
                        Dim sNewShow As String = GetShowOn(oComparisonShow.ChannelKey, oComparisonShow.FullDateTime.AddMinutes(oComparisonShow.Duration + 1 + iAdjust), SearchCompare.dNext)
                        If sNewShow <> "" AndAlso oShows.Contains(sNewShow) Then
                            CurrentShow = sNewShow
                            oComparisonShow = oShows(CurrentShow)
                            ' Uses minute offsets instead of dates. With a 30-minute timeslot,
                            ' cMaxMinutesDisplayed of 120 and BaseMinute 1080, the right-edge
                            ' limit is 1080 + 120 - 15 = 1185, so a show starting at minute 1200
                            ' moves BaseMinute to 1170.
                            If oComparisonShow.EndMinute <= BaseMinute Then
                                BaseMinute = DateDiff(DateInterval.Minute, BaseDate, oComparisonShow.EndTime.AddMinutes(-oUFS.epgTimeslotMinutes))
                            ElseIf oComparisonShow.StartMinute > BaseMinute + oUFS.cMaxMinutesDisplayed - (oUFS.epgTimeslotMinutes / 2) Then
                                BaseMinute = DateDiff(DateInterval.Minute, BaseDate, oComparisonShow.StartTime.AddMinutes(-oUFS.epgTimeslotMinutes))
                            End If
                        End If
                        oComparisonShow = Nothing
                    End If
                End If

                If (BaseMinute Mod 30) <> 0 Then
                    BaseMinute = BaseMinute - (BaseMinute Mod 30)
                End If
            ' Nothing changes when there is no neighbouring channel (empty string); otherwise the
            ' channel always changes, and CurrentShow is cleared when no show is found at the
            ' probe time.
            Case Keys.Up
                'Channel Up
                Dim sPreviousChannel As String = epgDraw.GetPreviousChannel(CurrentChannel)
                If sPreviousChannel <> "" Then
                    ' Probes half a timeslot past the left edge, including BaseDay, so the chosen
                    ' show is the one covering the first visible slot.
                    Dim sNewShow As String = GetShowOn(sPreviousChannel, BaseDate.AddDays(BaseDay).AddMinutes(BaseMinute + (oUFS.epgTimeslotMinutes / 2)), SearchCompare.dPrevious)
                    '"show channel change"
                    CurrentChannel = sPreviousChannel
                    If sNewShow <> "" Then
                        CurrentShow = sNewShow
                    Else
                        CurrentShow = ""
                    End If
                    epgDraw.EnsureChannelVisible(-1)
                End If


            Case Keys.Down
                'Channel Down
                Dim sNextChannel As String = epgDraw.GetNextChannel(CurrentChannel)
                If sNextChannel <> "" Then
                    ' Uses a fixed 15-minute offset, which matches the Up case only when
                    ' epgTimeslotMinutes is 30.
                    Dim sNewShow As String = GetShowOn(sNextChannel, BaseDate.AddDays(BaseDay).AddMinutes(BaseMinute + 15), SearchCompare.dPrevious)

                    '"show channel change"
                    CurrentChannel = sNextChannel
                    If sNewShow = "" Then
                        CurrentShow = ""
                    Else
                        CurrentShow = sNewShow
                    End If

                    epgDraw.EnsureChannelVisible(-1)
                End If

            Case Keys.Enter

            Case Keys.Back

            Case Keys.Tab

            Case Keys.Clear

            Case Keys.Shift

            Case Keys.Control

            Case Keys.Alt

            Case Keys.Pause

            Case Keys.CapsLock

            Case Keys.Escape

            Case Keys.Space

            Case Keys.PageUp

            Case Keys.PageDown

            Case Keys.End

            Case Keys.Home

            Case Keys.Insert

            Case Keys.Delete

            Case Keys.NumLock

        End Select

    End Sub
    ''' <summary>
    ''' Moves the olSearchResults cursor and reads its key; Ctrl with Up or Down moves a page. Left,
    ''' Right and the remaining keys leave sNewKey empty, so the selection stays as it is.
    ''' </summary>
    Public Sub SearchResults_Hndlr(ByVal e As System.Windows.Forms.KeyEventArgs)
        Dim sNewKey As String = ""
        Select Case e.KeyCode
            Case Keys.PageDown
                olSearchResults.MovePageDown()
                sNewKey = olSearchResults.GetCurrentKey
            Case Keys.PageUp
                olSearchResults.MovePageUp()
                sNewKey = olSearchResults.GetCurrentKey
            Case Keys.Home
                olSearchResults.MoveStart()
                sNewKey = olSearchResults.GetCurrentKey
            Case Keys.End
                olSearchResults.MoveEnd()
                sNewKey = olSearchResults.GetCurrentKey
            Case Keys.Left
                'move channel down 
            Case Keys.Up
                'move page up / up one item
                If e.Control Then
                    'page up
                    olSearchResults.MovePageUp()
                Else
                    'move up one item
                    olSearchResults.MoveUp()
                End If
                sNewKey = olSearchResults.GetCurrentKey
            Case Keys.Right
                'move channel up
            Case Keys.Down
                'move page down / down one item
                If e.Control Then
                    'page down
                    olSearchResults.MovePageDown()
                Else
                    'Move down one item
                    olSearchResults.MoveDown()
                End If
                sNewKey = olSearchResults.GetCurrentKey
            Case Keys.Enter
            Case Keys.Back
            Case Keys.Tab
            Case Keys.Clear
            Case Keys.Shift
            Case Keys.Control
            Case Keys.Alt
            Case Keys.Pause
            Case Keys.CapsLock
            Case Keys.Escape
            Case Keys.Space
        End Select

        'Select New Key
        If sNewKey <> "" Then
            ' A key not present in oShows is ignored, so CurrentShow only ever points at a known
            ' show.
            If oShows.Contains(sNewKey) Then
                CurrentShow = sNewKey
            End If
        End If

    End Sub
    ''' <summary>
    ''' Now-showing list, also used for the channel browser: Right switches to the next-showing
    ''' view, and Up/Down change the channel only when a neighbour exists. Every change clears
    ''' CurrentShow.
    ''' </summary>
    Public Sub NowShowing_Hndlr(ByVal e As System.Windows.Forms.KeyEventArgs)
        Select Case e.KeyCode
            Case Keys.Left
            Case Keys.Right
                CurrentDisplayMode = DisplayMode.ShowingNext
                CurrentShow = ""
            Case Keys.Up
                Dim sPreviousChannel As String = epgDraw.GetPreviousChannel(CurrentChannel)
                If sPreviousChannel <> "" Then
                    CurrentShow = ""
                    CurrentChannel = sPreviousChannel
                    epgDraw.EnsureChannelVisible(-1)
                End If
            Case Keys.Down
                Dim sNextChannel As String = epgDraw.GetNextChannel(CurrentChannel)
                If sNextChannel <> "" Then
                    CurrentShow = ""
                    CurrentChannel = sNextChannel
                    epgDraw.EnsureChannelVisible(-1)
                End If

            Case Keys.Enter

            Case Keys.Back

            Case Keys.Tab

            Case Keys.Clear

            Case Keys.Shift

            Case Keys.Control

            Case Keys.Alt

            Case Keys.Pause

            Case Keys.CapsLock

            Case Keys.Escape

            Case Keys.Space

            Case Keys.PageUp

            Case Keys.PageDown

            Case Keys.End

            Case Keys.Home

            Case Keys.Insert

            Case Keys.Delete

            Case Keys.NumLock

        End Select
    End Sub
    ''' <summary>
    ''' Mirror of NowShowing_Hndlr: Left returns to the now-showing view and Right does nothing.
    ''' </summary>
    Public Sub Next_Hndlr(ByVal e As System.Windows.Forms.KeyEventArgs)
        Select Case e.KeyCode
            Case Keys.Left
                CurrentDisplayMode = DisplayMode.ShowingNow
                CurrentShow = ""
            Case Keys.Right
            Case Keys.Up
                Dim sPreviousChannel As String = epgDraw.GetPreviousChannel(CurrentChannel)
                If sPreviousChannel <> "" Then
                    CurrentShow = ""
                    CurrentChannel = sPreviousChannel
                    epgDraw.EnsureChannelVisible(-1)
                End If

            Case Keys.Down
                Dim sNextChannel As String = epgDraw.GetNextChannel(CurrentChannel)
                If sNextChannel <> "" Then
                    CurrentShow = ""
                    CurrentChannel = sNextChannel
                    epgDraw.EnsureChannelVisible(-1)
                End If

            Case Keys.Enter

            Case Keys.Back

            Case Keys.Tab

            Case Keys.Clear

            Case Keys.Shift

            Case Keys.Control

            Case Keys.Alt

            Case Keys.Pause

            Case Keys.CapsLock

            Case Keys.Escape

            Case Keys.Space

            Case Keys.PageUp

            Case Keys.PageDown

            Case Keys.End

            Case Keys.Home

            Case Keys.Insert

            Case Keys.Delete

            Case Keys.NumLock

        End Select
    End Sub

    'Key Handlers
    Public Sub Form1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        ' No Handles clause attaches this to an event, so it runs only when called directly; it
        ' reuses the KeyDown logic and then reactivates the window.
        Form1_KeyDown(sender, e)
        Me.Activate()
    End Sub
    ''' <summary>
    ''' Global hotkeys come first, and any other key goes to the handler for the current mode.
    ''' Exceptions are swallowed so RePaintMain still runs, except on the paths that exit early:
    ''' D1–D4 outside design mode, Ctrl+B, B while already browsing, and Ctrl+Q/F12/X, which ends
    ''' the process.
    ''' </summary>
    Private Sub Form1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Try
            EPGUtils.frmMain.TopMost = True
            Select Case e.KeyCode
                ' Ctrl+S or Ctrl+F9 opens the advanced search and the plain key opens the simple
                ' one; the view switches to results only when the dialog has set
                ' EPGUtils.srSearched.
                Case Keys.S, Keys.F9
                    If e.Control Then
                        Dim oSearchDialog As New frmAdvSearch
                        oSearchDialog.FormInit(600, 420)
                        oSearchDialog.txtSearch.Focus()
                        oSearchDialog.ShowDialog()
                        oSearchDialog.Dispose()
                        If EPGUtils.srSearched Then
                            CurrentDisplayMode = DisplayMode.SearchResults
                            ' DoEvents lets pending window messages run before the repaint at the
                            ' end of this handler.
                            Application.DoEvents()
                        End If
                        Me.Select()
                    Else
                        Dim oSearchDialog As New frmSrch
                        oSearchDialog.txtSearch.Select()
                        oSearchDialog.ShowDialog()
                        oSearchDialog.Dispose()
                        If EPGUtils.srSearched Then
                            CurrentDisplayMode = DisplayMode.SearchResults
                            Application.DoEvents()
                        End If
                    End If
                ' Searches for every show with the current show's title; srMode is set after
                ' SearchShows so the results are labelled as other episodes.
                Case Keys.T, Keys.F1
                    'toggle other episodes

                    'If browsing a show
                    If CurrentShow <> "" Then
                        If oShows.Contains(CurrentShow) Then
                            Dim sTitle As String = CType(oShows(CurrentShow), TVShow).Title
                            SearchShows(sTitle)
                            srMode = EPGUtils.SearchResultsMode.OtherEpisodes
                            CurrentDisplayMode = DisplayMode.SearchResults
                            Application.DoEvents()
                        End If
                    End If
                ' Unlike text search, these lists always switch to the results view, even when
                ' nothing matched.
                Case Keys.F2, Keys.F3, Keys.F4
                    If e.KeyCode = Keys.F2 Then
                        SearchShows(SearchResultsMode.Favorites)
                    ElseIf e.KeyCode = Keys.F3 Then
                        SearchShows(SearchResultsMode.Reminders)
                    ElseIf e.KeyCode = Keys.F4 Then
                        SearchShows(SearchResultsMode.Scheduled)
                    End If
                    CurrentDisplayMode = DisplayMode.SearchResults
                    Application.DoEvents()
                Case Keys.A, Keys.F10
                    Dim oDlgAbout As New frmAbout
                    oDlgAbout.ShowDialog()
                    oDlgAbout.Dispose()
                    oDlgAbout = Nothing

                ' These dialogs run only when DesignMode is True; otherwise the handler returns at
                ' once without repainting.
                Case Keys.D1, Keys.D2, Keys.D3, Keys.D4
                    If Not Me.DesignMode Then
                        Exit Sub
                    End If
                    Select Case e.KeyCode
                        Case Keys.D1
                            LaunchErrorDlg("Error Test", "This is a test of an error Dialog", "Press Any Key to Exit")
                        Case Keys.D2
                            LaunchResultDlg("Success Dialog Test", "This is a test of an Information Dialog." & vbCrLf & "More Info in Here!", "Press Any Key to Continue")
                        Case Keys.D3
                            LaunchOKCancelDlg("Result Dialog Test", "Do you wish to do something." & vbCrLf & "More Info in Here!", "Press 'Y' to Proceed - <ESC> to Cancel!")
                        Case Keys.D4
                            If Not LaunchOKCancelDlg("Result Dialog Test", "Do you wish to do something." & vbCrLf & "More Info in Here!", "Press 'Y' to Proceed - <ESC> to Cancel!") Then
                                LaunchErrorDlg("You Pressed Exit!", "You Pressed Exit in response to the last dialog!", "Press Any Key to Exit")
                            Else
                                LaunchResultDlg("You Pressed OK!", "You Pressed OK/Proceed in response to the last dialog!", "Press Any Key to Exit")
                            End If
                    End Select

                Case Keys.H
                    Dim oDlgHelp As New frmHelp
                    oDlgHelp.ShowDialog()
                    oDlgHelp.Dispose()
                    oDlgHelp = Nothing
                ' Settings are saved first in every case. Ctrl hides the tray icon and ends the
                ' process, with DoEvents letting the icon removal be processed first; without Ctrl
                ' the window is only hidden.
                Case Keys.Q, Keys.F12, Keys.X
                    ssControl.SaveEPGSettings()
                    If e.Control Then
                        NotifyIcon1.Visible = False
                        Application.DoEvents()
                        End
                    End If
                    Me.Hide()
                ' Toggles between overlay and the next-showing view. Entering the list resets
                ' BaseMinute to the current time floored to 30 minutes (14:47 gives 887, minus 17,
                ' so 870); leaving restores the channel saved in OriginalChannel.
                Case Keys.O, Keys.F11
                    If CurrentDisplayMode = DisplayMode.Overlay Then
                        CurrentDisplayMode = DisplayMode.ShowingNext
                        CurrentShow = ""
                        BaseMinute = (Now.Hour * 60) + Now.Minute
                        If (BaseMinute Mod 30) > 0 Then
                            BaseMinute = BaseMinute - (BaseMinute Mod 30)
                        End If
                    Else
                        '"Overlay Mode"
                        CurrentDisplayMode = DisplayMode.Overlay
                        CurrentChannel = OriginalChannel
                        epgDraw.EnsureChannelVisible(-1)
                    End If

                ' Ctrl+B opens the category dialog only when at least one category exists. Plain B
                ' enters Browse, and pressing it while already browsing returns without
                ' repainting.
                Case Keys.B, Keys.F5
                    If e.Control Then
                        If oCategories.Count < 1 Then
                            LaunchErrorDlg("NO CATEGORIES FOUND!", "Sorry - but no categories have been provided in your source data - unable to browse by category!", "Hit Any Key to Continue!")
                            Exit Sub
                        End If
                        Dim oBrowseCategoryDlg As New frmBrowseCategory
                        oBrowseCategoryDlg.FormInit()
                        oBrowseCategoryDlg.ShowDialog(Me)
                        oBrowseCategoryDlg.Dispose()
                        oBrowseCategoryDlg = Nothing
                        Me.Focus()
                        Exit Sub
                    Else
                        If CurrentDisplayMode <> DisplayMode.Browse Then
                            CurrentDisplayMode = DisplayMode.Browse
                            BaseMinute = (Now.Hour * 60) + Now.Minute
                            If (BaseMinute Mod 30) > 0 Then
                                BaseMinute = BaseMinute - (BaseMinute Mod 30)
                            End If
                            If CurrentShow <> "" Then
                                If oShows.Contains(CurrentShow) Then
                                    Dim oCurrentShow As TVShow = CType(oShows(CurrentShow), TVShow)
                                    'Run the Vertical Adjustment Code 
                                    epgDraw.EnsureChannelVisible(-1)
                                    ' Overrides the current-time start with the selected show's
                                    ' start, counted from BaseDate, so the value exceeds 1440 for
                                    ' a show on a later day.
                                    BaseMinute = DateDiff(DateInterval.Minute, BaseDate, oCurrentShow.FullDateTime)
                                    If (BaseMinute Mod 30) <> 0 Then
                                        BaseMinute = BaseMinute - (BaseMinute Mod 30)
                                    End If
                                End If
                            End If
                        Else
                            Exit Sub
                        End If
                    End If
                Case Keys.N, Keys.F6
                    CurrentDisplayMode = DisplayMode.ShowingNow
                    CurrentShow = ""
                    BaseMinute = (Now.Hour * 60) + Now.Minute
                    If (BaseMinute Mod 30) > 0 Then
                        BaseMinute = BaseMinute - (BaseMinute Mod 30)
                    End If
                ' At runtime Ctrl+C leaves the outer Select, so nothing but the repaint happens.
                Case Keys.C, Keys.F8
                    If (e.Control = True) And Not Me.DesignMode Then
                        Exit Select
                    End If
                    CurrentDisplayMode = DisplayMode.ChannelBrowser
                    CurrentShow = ""
                    BaseMinute = (Now.Hour * 60) + Now.Minute
                    If (BaseMinute Mod 30) > 0 Then
                        BaseMinute = BaseMinute - (BaseMinute Mod 30)
                    End If
                ' Cycles Small, Medium, Large and back to Small; Hidden only ever goes to Small,
                ' so this key never returns to Hidden.
                Case Keys.Z
                    If CurrentOverlaySize = OverlaySize.Hidden Then
                        CurrentOverlaySize = OverlaySize.Small
                        epgDraw.FixOverlaySizes(CurrentOverlaySize)
                    ElseIf CurrentOverlaySize = OverlaySize.Small Then
                        CurrentOverlaySize = OverlaySize.Medium
                        epgDraw.FixOverlaySizes(CurrentOverlaySize)
                    ElseIf CurrentOverlaySize = OverlaySize.Medium Then
                        CurrentOverlaySize = OverlaySize.Large
                        epgDraw.FixOverlaySizes(CurrentOverlaySize)
                    ElseIf CurrentOverlaySize = OverlaySize.Large Then
                        CurrentOverlaySize = OverlaySize.Small
                        epgDraw.FixOverlaySizes(CurrentOverlaySize)
                    End If

                Case Keys.U, Keys.F7
                    CurrentDisplayMode = DisplayMode.ShowingNext
                    CurrentShow = ""
                    BaseMinute = (Now.Hour * 60) + Now.Minute
                    If (BaseMinute Mod 30) > 0 Then
                        BaseMinute = BaseMinute - (BaseMinute Mod 30)
                    End If
                ' Tuning is allowed from the now-showing view when ssControl is available and a
                ' channel is set, or at any time in overlay mode.
                Case Keys.Enter, Keys.Space
                    '"VChan"
                    Dim iVis As Boolean
                    If ssControl.ssAvail = True AndAlso CurrentChannel <> "" AndAlso CurrentDisplayMode = DisplayMode.ShowingNow Then
                        iVis = True
                    Else
                        iVis = False
                    End If
                    If iVis Or (CurrentDisplayMode = DisplayMode.Overlay) Then
                        ' Looks up the mapped number outside the inner Try; a failed lookup
                        ' reaches the outer Catch and skips the mode switch below.
                        Dim iChnID As Integer = CType(oChannels.Item(CurrentChannel), TVChannel).MapChannel
                        Try
                            Dim oSSDev As HMNVSVBLib.IVideoChannel = epgDraw.GetSSChannel(iChnID)
                            If Not (oSSDev Is Nothing) Then
                                ' Asks ssControl to change channel using the device's name and
                                ' number; errors from the device lookup or the request are
                                ' ignored.
                                ssControl.oSSVS.RequestChannelChange(oSSDev.Name, oSSDev.Number)
                            End If
                            oSSDev = Nothing
                        Catch
                        End Try
                        ' After tuning, OriginalChannel records the channel so that leaving and
                        ' re-entering overlay with O returns to it.
                        If CurrentDisplayMode <> DisplayMode.Overlay Then
                            CurrentDisplayMode = DisplayMode.Overlay
                            OriginalChannel = CurrentChannel
                            Application.DoEvents()
                        Else
                            OriginalChannel = CurrentChannel
                        End If
                    End If


                Case Keys.R
                    ssControl.SelectedProfile = 0
                    ' Profile and priority are reset before both the dialog path and the direct
                    ' request; priority is 4 when UseDGShow is set and 0 otherwise.
                    ssControl.SelectedPriority = IIf(ssControl.UseDGShow, 4, 0)
                    If e.Control Then
                        Dim oRecOptionsForm As New frmRecord
                        oRecOptionsForm.FormInit()
                        oRecOptionsForm.ShowDialog()
                        Application.DoEvents()
                        oRecOptionsForm.Dispose()
                        oRecOptionsForm = Nothing
                        Exit Select
                    End If

                    If ssControl.RequestRecording() Then
                        '"Recording Requested"
                    Else
                        '"fail on Requesting Recording"
                    End If

                Case Keys.M
                    If CurrentShow <> "" Then
                        If oShows.Contains(CurrentShow) Then
                            Dim oCurrentShow As TVShow = CType(oShows(CurrentShow), TVShow)
                            ' sReminders is a ";"-delimited list of show keys that must start and
                            ' end with ";" for matching; removing B from ";A;B;" gives ";A;", and
                            ' adding appends "key;". Settings are saved after every toggle.
                            If InStr(ssControl.sReminders, ";" & oCurrentShow.Key & ";") > 0 Then
                                ssControl.sReminders = Replace(ssControl.sReminders, ";" & oCurrentShow.Key & ";", ";")
                            Else
                                ssControl.sReminders = ssControl.sReminders & oCurrentShow.Key & ";"
                            End If
                            ssControl.SaveEPGSettings()
                            '"Create Reminder on Remind List"
                        Else
                            '" No Show Found on Remind List"
                        End If
                    Else
                        '" No Remind List Found"
                    End If
                Case Keys.F
                    If CurrentShow <> "" Then
                        If oShows.Contains(CurrentShow) Then
                            Dim oCurrentShow As TVShow = CType(oShows(CurrentShow), TVShow)
                            ' Same toggle as reminders, but keyed on the show's title, so every
                            ' episode sharing that title counts as a favourite.
                            If InStr(ssControl.sFavorites, ";" & oCurrentShow.Title & ";") > 0 Then
                                ssControl.sFavorites = Replace(ssControl.sFavorites, ";" & oCurrentShow.Title & ";", ";")
                            Else
                                ssControl.sFavorites = ssControl.sFavorites & oCurrentShow.Title & ";"
                            End If
                            ssControl.SaveEPGSettings()
                            '"Create Show on Favourites List"
                        Else
                            '" No Show Found on Favourites List"
                        End If
                    Else
                        '" No Favourites List Found"
                    End If
                Case Else
                    Select Case CurrentDisplayMode
                        Case DisplayMode.Browse
                            Browse_Hndlr(e)
                        Case DisplayMode.Overlay
                            Overlay_Hndlr(e)
                        Case DisplayMode.SearchResults
                            SearchResults_Hndlr(e)
                        Case DisplayMode.ShowingNext
                            Next_Hndlr(e)
                        Case DisplayMode.ShowingNow
                            NowShowing_Hndlr(e)
                        ' The channel browser reuses the now-showing key handling.
                        Case DisplayMode.ChannelBrowser
                            NowShowing_Hndlr(e)
                    End Select
            End Select
        Catch
        End Try
        RePaintMain()
    End Sub

    Private Sub MenuItem1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem1.Click
        Me.Show()
    End Sub
    Private Sub MenuItem4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem4.Click
    End Sub
    ''' <summary>
    ''' Saves settings before ending the process.
    ''' </summary>
    Private Sub MenuItem6_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem6.Click
        ssControl.SaveEPGSettings()
        End
    End Sub
    ''' <summary>
    ''' Clears the channel collection before InitChannels so that reloading does not add duplicate
    ''' entries.
    ''' </summary>
    Private Sub MenuItem3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem3.Click
        oChannels.Clear()
        InitChannels()
    End Sub
#End Region

#End Region


#Region " Drawing Routines "
    Private Sub ctxMain_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctxMain.Popup

    End Sub
    ''' <summary>
    ''' Rebuilds the off-screen buffers and the background frame only when the form is taller than
    ''' 10 pixels and pictureBox1's size differs from the last recorded size, and then stores the
    ''' new size.
    ''' </summary>
    Public Sub CheckSizes()
        If Me.Height > 10 And (pictureBox1.Width <> iLastSize.Width Or pictureBox1.Height <> iLastSize.Height) Then
            ' The overlay box is hidden while the buffers are rebuilt; RePaintMain shows it again
            ' in overlay mode.
            If picChanOverlay.Visible = True Then
                picChanOverlay.Visible = False
            End If
            ' The old bitmaps are disposed before being replaced so their GDI resources are
            ' released on every resize.
            imgOffscreen.Dispose()
            imgBackground.Dispose()
            imgOffscreen = New Bitmap(pictureBox1.Width, pictureBox1.Height)
            imgBackground = New Bitmap(pictureBox1.Width, pictureBox1.Height)
            epgDraw.FixSizes(pictureBox1)
            iLastSize.Width = pictureBox1.Width
            iLastSize.Height = pictureBox1.Height
            ' The background frame is drawn once per size change into imgBackground, not on every
            ' paint.
            Using g As Graphics = Graphics.FromImage(imgBackground)
                pictureBox1.DrawExternalOverlay(g, pictureBox1.Width, pictureBox1.Height, pictureBox1.LeftTopOverlay, Nothing, pictureBox1.RightTopOverlay, Me.pbHO.Image)
            End Using
        End If
    End Sub
    ''' <summary>
    ''' Does nothing until loading has finished and initialisation is complete. Otherwise it shows
    ''' exactly one of the two picture boxes for the current mode, invalidates it, and Refresh
    ''' forces the paint to happen now.
    ''' </summary>
    Public Sub RePaintMain()
        If bLoading Or (Not bInit) Then
            Exit Sub
        End If
        CheckSizes()
        If CurrentDisplayMode <> DisplayMode.Overlay Then
            If picChanOverlay.Visible = True Then
                picChanOverlay.Visible = False
            End If
            If pictureBox1.Visible = False Then
                pictureBox1.Visible = True
            End If
            pictureBox1.Invalidate()
        Else
            If picChanOverlay.Visible = False Then
                picChanOverlay.Visible = True
            End If
            If pictureBox1.Visible = True Then
                pictureBox1.Visible = False
            End If
            picChanOverlay.Invalidate()
        End If
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' Picks the epgDraw painter for the current mode; overlay mode draws nothing here because
    ''' picChanOverlay paints itself. Exceptions are swallowed, so a failed painter can leave a
    ''' partly drawn frame.
    ''' </summary>
    Public Sub PaintView(ByVal g As System.Drawing.Graphics)
        Try
            If bLoading Then
                Exit Sub
            End If
            If CurrentDisplayMode <> DisplayMode.Overlay Then
                Select Case CurrentDisplayMode
                    Case DisplayMode.ShowingNow, DisplayMode.ShowingNext
                        epgDraw.paintNowNext(g, pictureBox1, imgIcons)
                    Case DisplayMode.ChannelBrowser
                        epgDraw.paintChannelBrowser(g, pictureBox1, imgIcons)
                    Case DisplayMode.SearchResults
                        epgDraw.paintSearchResults(g, pictureBox1, imgIcons)
                    Case DisplayMode.Browse
                        epgDraw.paintMain(g, pictureBox1, imgIcons)
                End Select
            End If
        Catch ex As Exception

        End Try
    End Sub
    Private Sub picChanOverlay_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picChanOverlay.Paint
        CheckSizes()
        Try
            ' The frame is drawn first and the overlay content on top; if PaintOverlay throws, the
            ' frame is drawn again so at least the border appears.
            pictureBox1.DrawExternalOverlay(e.Graphics, picChanOverlay.Width, picChanOverlay.Height, pictureBox1.LeftTopOverlay, Nothing, pictureBox1.RightTopOverlay, Me.pbHO.Image)
            epgDraw.PaintOverlay(e.Graphics, picChanOverlay, imgIcons)
        Catch
            pictureBox1.DrawExternalOverlay(e.Graphics, picChanOverlay.Width, picChanOverlay.Height, pictureBox1.LeftTopOverlay, Nothing, pictureBox1.RightTopOverlay, Me.pbHO.Image)
        End Try
    End Sub
    Private Sub pictureBox1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pictureBox1.Paint
        ' Sizes are checked before every paint so the painters see buffers that match the current
        ' box size.
        CheckSizes()
        PaintView(e.Graphics)
    End Sub
#End Region

End Class
