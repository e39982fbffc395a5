' Shows a confirmation dialog for recording the current show, and lets the user change the
' compression profile and priority before confirming. Every visible element is drawn into an
' off-screen bitmap kept in _img. CreateBackImage builds that bitmap from shared state
' (CurrentShow, oShows, oChannels and the selections held by ssControl) and assigns it to
' picBackground. The key handler changes the selections in ssControl and rebuilds the image, so
' the picture always reflects the current choice. Pressing R hands the request to ssControl;
' Escape or X closes the form without recording.
Imports System
Imports System.Drawing
Imports System.ComponentModel
Imports System.Windows.Forms

Partial Class frmRecord

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Starts True and is set to False by FormInit after the first image is drawn and the form is
    ''' centred.
    ''' </summary>
    Dim bloading As Boolean = True
    ''' <summary>
    ''' The form owns this bitmap. Each rebuild disposes the previous one before creating a new one,
    ''' so only one bitmap is held at a time.
    ''' </summary>
    Private _img As Image
    ''' <summary>
    ''' Reads the size once and draws with it both before and after centring and clearing bloading,
    ''' so the second draw happens in the form's final state.
    ''' </summary>
    Public Sub FormInit()
        Dim w As Integer = Me.Width
        Dim h As Integer = Me.Height
        CreateBackImage(w, h)
        CenterToScreen()
        bloading = False

        Me.CreateBackImage(w, h)
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' Draws the whole dialog in back-to-front order: frame, left-hand labels, right-hand values,
    ''' then the selector boxes when both selections are active. If the show or its channel cannot
    ''' be found, the freshly constructed TVShow and TVChannel are drawn instead, so the fields show
    ''' those objects' default values.
    ''' </summary>
    Sub CreateBackImage(ByVal w As Integer, ByVal h As Integer)

        'Create background image of progamme details
        Dim cs As New TVShow
        Dim ct As New TVChannel
        ' AndAlso stops the dictionary lookup for an empty key. The channel is looked up only when
        ' the show was found, so ct stays blank whenever cs does.
        If CurrentShow <> "" AndAlso oShows.ContainsKey(CurrentShow) = True Then
            cs = oShows(CurrentShow)
            If cs.ChannelKey <> "" AndAlso oChannels.ContainsKey(cs.ChannelKey) = True Then
                ct = oChannels(cs.ChannelKey)
            End If
        End If

        If _img IsNot Nothing Then _img.Dispose()
        _img = Nothing
        _img = New Bitmap(w, h)
        ' This Graphics draws only on the off-screen bitmap and is disposed before the bitmap is
        ' handed to picBackground.
        Dim g As Graphics = Graphics.FromImage(_img)

        ' The third line of help text is blank when the priority or the profile is -1, as the rows
        ' it speaks of are then not drawn.
        If ssControl.SelectedPriority = -1 OrElse ssControl.SelectedProfile = -1 Then
            epgDraw.PaintDlgBackground(g, w, h, "ADVANCED RECORD", "HIT 'R' TO RECORD - <ESC> TO EXIT", "", Color.DarkRed)
        Else
            epgDraw.PaintDlgBackground(g, w, h, "ADVANCED RECORD", "HIT 'R' TO RECORD - <ESC> TO EXIT", "ARROW KEYS CHANGE COMPRESSION/PRIORITY", Color.DarkRed)
        End If

        ' Labels sit in a 120-px column starting at x=30, so they end at x=150, exactly where the
        ' 400-px value column begins.
        Dim X As Integer = 30
        Dim W2 As Integer = 120
        oUFS.programme_title.DrawOutline(g, "Title:", New Rectangle(X, 60, W2, 40), False, -1, False)
        oUFS.programme_title.DrawOutline(g, "Description:", New Rectangle(X, 100, W2, 40), False, -1, False)
        oUFS.programme_title.DrawOutline(g, "When:", New Rectangle(X, 160, W2, 40), False, -1, False)
        oUFS.programme_title.DrawOutline(g, "Channel:", New Rectangle(X, 190, W2, 40), False, -1, False)

        ' This uses the same both-not-minus-one test as the help text and the key handler's early
        ' exits, so labels, boxes and arrow keys are enabled together.
        If ssControl.SelectedPriority <> -1 AndAlso ssControl.SelectedProfile <> -1 Then
            oUFS.programme_title.DrawOutline(g, "Compression:", New Rectangle(X, 220, W2, 40), False, -1, False)
            oUFS.programme_title.DrawOutline(g, "Priority:", New Rectangle(X, 250, W2, 40), False, -1, False)
        End If

        X = 150
        Dim WW As Integer = 400

        Dim boxHeight As Integer = 30
        oUFS.bigtime.Draw(g, cs.Title, New Rectangle(X, 60, WW, 40), False, -1, True)
        oUFS.programme_title.Draw(g, cs.Description, New Rectangle(X, 100, WW, 50), False, -1, False)
        ' Produces text such as "Mon 05/Jan - 08:30 PM (60 Mins)". Day and month names follow the
        ' current culture.
        oUFS.programme_title.Draw(g, cs.StartTime.ToString("ddd dd/MMM - hh:mm tt") & " (" & cs.Duration.ToString & " Mins)", New Rectangle(X, 160, WW, 30), False, -1, True)
        oUFS.programme_title.Draw(g, ct.MapChannel.ToString & " : " & ct.LongTitle, New Rectangle(X, 190, WW, 30), False, -1, False)

        If ssControl.SelectedPriority <> -1 AndAlso ssControl.SelectedProfile <> -1 Then
            ' The brushes and pen are created once for all eight calls, and Using disposes them
            ' after the boxes are drawn.
            Using oBox As New SolidBrush(Color.FromArgb(40, 0, 0)), oStrip As New SolidBrush(Color.FromArgb(0, 0, 0)), oFrame As New Pen(Color.DarkGray, 2)
                ' Two 30-px-high boxes span x=150 to x=550, one at y=220 for compression and one
                ' at y=260 for priority.
                g.FillRectangle(oBox, New Rectangle(X, 220, WW, boxHeight))
                g.FillRectangle(oBox, New Rectangle(X, 260, WW, boxHeight))
                ' X+300=450 and WW-300=100, so a black 100-px strip covers the right end of each
                ' box, where the arrow icons are drawn.
                g.FillRectangle(oStrip, New Rectangle(X + 300, 220, WW - 300, boxHeight))
                g.FillRectangle(oStrip, New Rectangle(X + 300, 260, WW - 300, boxHeight))
                g.DrawRectangle(oFrame, New Rectangle(X, 220, WW, boxHeight))
                g.DrawRectangle(oFrame, New Rectangle(X, 260, WW, boxHeight))
                g.DrawRectangle(oFrame, New Rectangle(X + 300, 220, WW - 300, boxHeight))
                g.DrawRectangle(oFrame, New Rectangle(X + 300, 260, WW - 300, boxHeight))
            End Using
            ' The text area is WW-100 = 300 px wide, so the selected entry's text stops before the
            ' icon strip at x=450. Each entry is fetched by its index in the list held by
            ' ssControl.
            oUFS.programme_title.Draw(g, CStr(ssControl.recProfile.GetByIndex(ssControl.SelectedProfile)), New Rectangle(X, 225, WW - 100, boxHeight), True, -1, False)
            oUFS.programme_title.Draw(g, CStr(ssControl.recPriority.GetByIndex(ssControl.SelectedPriority)), New Rectangle(X, 265, WW - 100, boxHeight), True, -1, False)
            ' Centres the icons vertically in a box. "/" gives a Double, which is rounded on
            ' assignment to Integer. For example, 16-px icons give (30-16)/2 = 7, so they are
            ' drawn at y=227 and y=267.
            Dim iconY As Integer = (boxHeight - frmMain.imgIcons.ImageSize.Height) / 2
            ' Left and right arrows sit on the compression row, matching the Left/Right keys. Up
            ' and down arrows sit on the priority row, matching the Up/Down keys. The x values 470
            ' and 500 both fall inside the 450–550 strip.
            g.DrawImage(frmMain.imgIcons.Images(epgDraw.IconStore.more_left), 470, iconY + 220)
            g.DrawImage(frmMain.imgIcons.Images(epgDraw.IconStore.more_right), 500, iconY + 220)
            g.DrawImage(frmMain.imgIcons.Images(epgDraw.IconStore.up), 470, iconY + 260)
            g.DrawImage(frmMain.imgIcons.Images(epgDraw.IconStore.down), 500, iconY + 260)
        End If
        g.Dispose()

        picBackground.Image = _img

    End Sub
    ''' <summary>
    ''' An alternative layout that draws the frame itself with a bevel skin box instead of
    ''' PaintDlgBackground. It places the help lines at fixed y values of 310 and 330, whatever the
    ''' form height. Setting CurrentSkin changes shared state on frmMain.
    ''' </summary>
    Sub aCreateBackImage(ByVal w As Integer, ByVal h As Integer)

        'Create background image of progamme details
        Dim cs As New TVShow
        Dim ct As New TVChannel
        If CurrentShow <> "" AndAlso oShows.ContainsKey(CurrentShow) = True Then
            cs = oShows(CurrentShow)
            If cs.ChannelKey <> "" AndAlso oChannels.ContainsKey(cs.ChannelKey) = True Then
                ct = oChannels(cs.ChannelKey)
            End If
        End If

        If _img IsNot Nothing Then _img.Dispose()
        _img = Nothing
        _img = New Bitmap(w, h)
        Dim g As Graphics = Graphics.FromImage(_img)

        Dim WinRect As New Rectangle(0, 0, w, h)

        frmMain.SkinBoxControl1.CurrentSkin = SkinBoxControl.SkinType.Bevel
        Dim tblank As SkinBoxControl.SkinBox = frmMain.SkinBoxControl1.CreateSkinBox(Color.DarkRed, 1)
        tblank.Draw(g, New Rectangle(0, 0, w, h))

        ' The rectangle is inset by twice the padding on every side and then moved down another
        ' twice the padding. For example, a padding of 5 gives a top of 10, then Y = 20.
        Dim TitleRect As Rectangle = Rectangle.Inflate(WinRect, -oUFS.epgChannelPadding * 2, -oUFS.epgChannelPadding * 2)
        TitleRect.Height = oUFS.epgChannelHeight
        TitleRect.Y = TitleRect.Top + (oUFS.epgChannelPadding * 2)
        ' Draws a translucent black band across the full form width behind the title, one font
        ' height tall and grown by the padding above and below.
        g.FillRectangle(New SolidBrush(Color.FromArgb(100, Color.Black)), Rectangle.Inflate(New Rectangle(0, TitleRect.Top, Me.Width, oUFS.bigtime.CoreFont.Height), 0, oUFS.epgChannelPadding))
        oUFS.bigtime.DrawOutline(g, "ADVANCED RECORD", TitleRect, True, -1, False)
        TitleRect.Y = 330
        oUFS.bigtime.DrawOutline(g, "HIT 'R' TO RECORD - <ESC> TO EXIT", TitleRect, True, -1, False)

        Dim X As Integer = 30
        Dim W2 As Integer = 120
        oUFS.programme_title.DrawOutline(g, "Title:", New Rectangle(X, 60, W2, 40), False, -1, False)
        oUFS.programme_title.DrawOutline(g, "Description:", New Rectangle(X, 100, W2, 40), False, -1, False)
        oUFS.programme_title.DrawOutline(g, "When:", New Rectangle(X, 160, W2, 40), False, -1, False)
        oUFS.programme_title.DrawOutline(g, "Channel:", New Rectangle(X, 190, W2, 40), False, -1, False)

        If ssControl.SelectedPriority <> -1 AndAlso ssControl.SelectedProfile <> -1 Then
            ' The third help line is drawn only when the selector rows are drawn.
            TitleRect.Y = 310
            oUFS.programme_title.Draw(g, "ARROW KEYS CHANGE COMPRESSION/PRIORITY", TitleRect, True, -1, False)
            oUFS.programme_title.DrawOutline(g, "Compression:", New Rectangle(X, 220, W2, 40), False, -1, False)
            oUFS.programme_title.DrawOutline(g, "Priority:", New Rectangle(X, 250, W2, 40), False, -1, False)
        End If

        X = 150
        Dim WW As Integer = 400

        Dim boxHeight As Integer = 30
        oUFS.bigtime.Draw(g, cs.Title, New Rectangle(X, 60, WW, 40), False, -1, True)
        oUFS.programme_title.Draw(g, cs.Description, New Rectangle(X, 100, WW, 50), False, -1, False)
        oUFS.programme_title.Draw(g, cs.StartTime.ToString("ddd dd/MMM - hh:mm tt") & " (" & cs.Duration.ToString & " Mins)", New Rectangle(X, 160, WW, 30), False, -1, True)
        oUFS.programme_title.Draw(g, ct.MapChannel.ToString & " : " & ct.LongTitle, New Rectangle(X, 190, WW, 30), False, -1, False)

        If ssControl.SelectedPriority <> -1 AndAlso ssControl.SelectedProfile <> -1 Then
            g.FillRectangle(New SolidBrush(Color.FromArgb(40, 0, 0)), New Rectangle(X, 220, WW, boxHeight))
            g.FillRectangle(New SolidBrush(Color.FromArgb(40, 0, 0)), New Rectangle(X, 260, WW, boxHeight))
            g.FillRectangle(New SolidBrush(Color.FromArgb(0, 0, 0)), New Rectangle(X + 300, 220, WW - 300, boxHeight))
            g.FillRectangle(New SolidBrush(Color.FromArgb(0, 0, 0)), New Rectangle(X + 300, 260, WW - 300, boxHeight))
            g.DrawRectangle(New Pen(Color.DarkGray, 2), New Rectangle(X, 220, WW, boxHeight))
            g.DrawRectangle(New Pen(Color.DarkGray, 2), New Rectangle(X, 260, WW, boxHeight))
            g.DrawRectangle(New Pen(Color.DarkGray, 2), New Rectangle(X + 300, 220, WW - 300, boxHeight))
            g.DrawRectangle(New Pen(Color.DarkGray, 2), New Rectangle(X + 300, 260, WW - 300, boxHeight))
            oUFS.programme_title.Draw(g, CStr(ssControl.recProfile.GetByIndex(ssControl.SelectedProfile)), New Rectangle(X, 225, WW - 100, boxHeight), True, -1, False)
            oUFS.programme_title.Draw(g, CStr(ssControl.recPriority.GetByIndex(ssControl.SelectedPriority)), New Rectangle(X, 265, WW - 100, boxHeight), True, -1, False)
            Dim iconY As Integer = (boxHeight - frmMain.imgIcons.ImageSize.Height) / 2
            g.DrawImage(frmMain.imgIcons.Images(epgDraw.IconStore.more_left), 470, iconY + 220)
            g.DrawImage(frmMain.imgIcons.Images(epgDraw.IconStore.more_right), 500, iconY + 220)
            g.DrawImage(frmMain.imgIcons.Images(epgDraw.IconStore.up), 470, iconY + 260)
            g.DrawImage(frmMain.imgIcons.Images(epgDraw.IconStore.down), 500, iconY + 260)
        End If

        picBackground.Image = _img

    End Sub


    ''' <summary>
    ''' Each arrow key steps one selection with wraparound and then redraws. A value of -1 means the
    ''' selector is disabled, so the key does nothing. For example, with 3 priorities, Up from 0
    ''' goes to -1 and is replaced by 2. Down from 2 reaches 3, which equals Count, and wraps to 0.
    ''' </summary>
    Private Sub frmRecord_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                If ssControl.SelectedPriority = -1 Then Exit Sub
                ssControl.SelectedPriority = ssControl.SelectedPriority - 1
                If ssControl.SelectedPriority = -1 Then
                    ssControl.SelectedPriority = ssControl.recPriority.Count - 1
                End If
                ' Rebuilds the bitmap with the new selection, then invalidates so picBackground
                ' repaints with it.
                CreateBackImage(Me.Width, Me.Height)
                picBackground.Invalidate()
                Exit Sub
            Case Keys.Down
                If ssControl.SelectedPriority = -1 Then Exit Sub
                ssControl.SelectedPriority = ssControl.SelectedPriority + 1
                If ssControl.SelectedPriority = ssControl.recPriority.Count Then
                    ssControl.SelectedPriority = 0
                End If
                CreateBackImage(Me.Width, Me.Height)
                picBackground.Invalidate()
                Exit Sub
            Case Keys.Right
                If ssControl.SelectedProfile = -1 Then Exit Sub
                ssControl.SelectedProfile = ssControl.SelectedProfile + 1
                If ssControl.SelectedProfile = ssControl.recProfile.Count Then
                    ssControl.SelectedProfile = 0
                End If
                CreateBackImage(Me.Width, Me.Height)
                picBackground.Invalidate()
                Exit Sub
            Case Keys.Left
                If ssControl.SelectedProfile = -1 Then Exit Sub
                ssControl.SelectedProfile = ssControl.SelectedProfile - 1
                If ssControl.SelectedProfile = -1 Then
                    ssControl.SelectedProfile = ssControl.recProfile.Count - 1
                End If
                CreateBackImage(Me.Width, Me.Height)
                picBackground.Invalidate()
                Exit Sub
            ' The form is hidden before the request is made, so the dialog is off screen while
            ' RequestRecording runs. It is closed afterwards.
            Case Keys.R
                Me.Hide()
                ssControl.RequestRecording()
                Me.Close()
            ' Both keys close the form without making a recording request.
            Case Keys.Escape, Keys.X
                Me.Close()
        End Select
    End Sub

    ''' <summary>
    ''' Draws the first image at the form's size when it loads. FormInit, if called, redraws it
    ''' after centring.
    ''' </summary>
    Private Sub frmRecord_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        CreateBackImage(Me.Width, Me.Height)
    End Sub

End Class
