' A skinned search dialog that collects a keyword and search options, runs SearchShows and reports
' the result through srSearched and srResults. FormInit must run first: it draws the background
' bitmap into picBack, sizes and centres the form, and sets the checkbox defaults. Each checkbox
' change repaints that box's image through a shared skin control on frmMain. Enter or the link
' label runs DoSearch, Up and Down move focus, and Escape closes the form.
Imports System.Drawing.Drawing2D

Public Class frmAdvSearch
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Background bitmap owned by this form and shown in picBack; it is disposed whenever
    ''' CreateBackImage replaces it.
    ''' </summary>
    Dim _img As System.Drawing.Image
    Dim bDirty As Boolean = True
    Dim bFrontDirty As Boolean = True
    ''' <summary>
    ''' Stays True until FormInit runs; picBack_Paint checks it.
    ''' </summary>
    Dim bLoading As Boolean = True
    ''' <summary>
    ''' Tracks whether LinkLabel1 has focus, so its paint handler draws the highlighted style.
    ''' </summary>
    Dim bFocus As Boolean = False
    Dim bFocusText As Boolean = False
#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region

    ''' <summary>
    ''' The background is drawn at the requested size before the form takes that size. lbSearching
    ''' then gets equal side margins: with Left 10 and form width 300 it becomes 280 wide.
    ''' </summary>
    Public Sub FormInit(ByVal w As Int32, ByVal h As Int32)
        CreateBackImage(w, h)
        Me.Width = w
        Me.Height = h
        CenterToScreen()
        lbSearching.Width = Me.Width - (2 * lbSearching.Left)
        bLoading = False
        chkDescription.Checked = True
        chkProgramTitle.Checked = True
        chkSubtitle.Checked = True
        chkActors.Checked = True
        chkFullMatch.Checked = True
        ' Setting chkActors and chkFullMatch to True and then False always raises CheckedChanged
        ' at least once, whatever their designer state, so their images get drawn and they end up
        ' unchecked.
        chkActors.Checked = False
        chkFullMatch.Checked = False

        txtSearch.Focus()

        Me.Refresh()
    End Sub

    ''' <summary>
    ''' The bitmap is cleared to the form's TransparencyKey colour. The skin box is drawn 5 px
    ''' larger on every side, so its outer edges are clipped off. The icon sits at 2 × padding from
    ''' the left and is centred vertically: a height of 24 with a 16 px icon gives y = 4.
    ''' </summary>
    Public Sub CreateCBImage(ByRef oCB As CheckBox, ByRef oSB As SkinBoxControl, ByVal oColor As Color)
        Dim bmpCB As Image = New Bitmap(oCB.Width, oCB.Height)
        Dim g As Graphics = Graphics.FromImage(bmpCB)
        g.Clear(TransparencyKey)
        Dim rc1 As Rectangle = New Rectangle(0, 0, oCB.Width, oCB.Height)
        Dim sb1 As SkinBoxControl.SkinBox = oSB.CreateSkinBox(oColor, 1.0)
        sb1.Draw(g, Rectangle.Inflate(rc1, 5, 5))
        g.DrawImage(frmMain.imgIcons.Images(IIf(oCB.Checked, epgDraw.IconStore.check_on, epgDraw.IconStore.check_off)), oUFS.epgChannelPadding * 2, CInt((oCB.Height - frmMain.imgIcons.ImageSize.Height) / 2))
        g.Dispose()
        ' The previous image is disposed before it is replaced, so repeated toggles do not pile up
        ' bitmaps.
        If Not oCB.Image Is Nothing Then oCB.Image.Dispose()
        oCB.Image = bmpCB
    End Sub

    Public Sub CreateBackImage(ByVal w As Int32, ByVal h As Int32)
        If Not _img Is Nothing Then
            _img.Dispose()
        End If
        _img = Nothing
        _img = New Bitmap(w, h)
        Dim g As Graphics = Graphics.FromImage(_img)
        'Draw border
        Dim rcBorder As Rectangle = New Rectangle(0, 0, w, h)
        ' This changes the shared skin control on frmMain. Callers such as the checkbox handler
        ' set CurrentSkin again before they draw.
        frmMain.SkinBoxControl1.CurrentSkin = SkinBoxControl.SkinType.Bevel
        Dim sb As SkinBoxControl.SkinBox = frmMain.SkinBoxControl1.CreateSkinBox(Color.Gray, 1.0)
        sb.Draw(g, New Rectangle(0, 0, w, h))
        'Draw TitlePanel
        Dim rcTitle As Rectangle = Rectangle.Inflate(rcBorder, (-oUFS.epgChannelPadding) * 2, (-oUFS.epgChannelPadding) * 2)
        rcTitle.Height = oUFS.epgChannelHeight
        rcTitle.Y = rcTitle.Top + (oUFS.epgChannelPadding * 2)


        ' A translucent black band (alpha 100) runs across the full width. Its height is the title
        ' font height, plus the padding above and below.
        Using oBand As New SolidBrush(Color.FromArgb(100, Color.Black))
            g.FillRectangle(oBand, Rectangle.Inflate(New Rectangle(0, rcTitle.Top, w, oUFS.bigtime.CoreFont.Height), 0, oUFS.epgChannelPadding))
        End Using

        oUFS.bigtime.DrawOutline(g, "NOW SHOWING - POWER SEARCH", rcTitle, True, -1, True)

        ' The labels are placed from the current positions of the controls, so the designer layout
        ' must already exist when this runs. "SEARCH IN:" spans two checkbox rows.
        oUFS.channel.DrawOutline(g, "KEYWORD:", New Rectangle(lbSearching.Left, txtSearch.Top, txtSearch.Left - lbSearching.Left - oUFS.epgChannelPadding, txtSearch.Height), True, -1, False)
        oUFS.channel.DrawOutline(g, "SEARCH IN:", New Rectangle(lbSearching.Left, chkProgramTitle.Top, chkProgramTitle.Left - lbSearching.Left - oUFS.epgChannelPadding, (chkProgramTitle.Height * 2)), True, -1, False)
        g.Dispose()

        Me.picBack.Image = _img
    End Sub

#Region "Form"
    Private Sub picBack_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picBack.Paint
        If bLoading Or _img Is Nothing Then Exit Sub
    End Sub

    Public Sub DoSearch()
        Dim iResults As Int32 = 0
        ' The trimmed keyword needs at least 4 characters: " abc " trims to 3 and is rejected.
        If txtSearch.Text.Trim.Length < 4 Then
            lbSearching.Visible = True
            lbSearching.Text = "Keyword Must be >3 Letters!"
            Application.DoEvents()
            Return
        End If
        ' The placeholder text is compared without case and without trimming; it closes the form
        ' with srSearched False.
        If String.Compare(Me.txtSearch.Text, "<searchtext>", True) = 0 Then
            srSearched = False
            Me.Close()
            Exit Sub
        End If
        lbSearching.Visible = True
        lbSearching.Text = "Searching... Please Wait"
        lbSearching.Visible = True
        Me.Refresh()
        ' DoEvents lets the "Searching" label repaint before SearchShows blocks the UI.
        Application.DoEvents()
        iResults = SearchShows(Me.txtSearch.Text, chkProgramTitle.Checked, chkDescription.Checked, chkActors.Checked, chkSubtitle.Checked, chkFullMatch.Checked)
        ' A count above zero is stored and the form closes. Zero keeps the form open with a
        ' message so the user can try again.
        If iResults > 0 Then
            srSearched = True
            srResults = iResults
            lbSearching.Visible = False
            Application.DoEvents()
            Me.Close()
            Application.DoEvents()
        Else
            lbSearching.Text = "No Results Found!"
        End If


    End Sub
    Private Sub frmAdvSearch_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.Up : Me.SelectNextControl(Me.ActiveControl, False, False, False, True)
            ' Focus movement ignores TabStop, enters nested controls and wraps around.
            Case Keys.Down : Me.SelectNextControl(Me.ActiveControl, True, False, False, True)
            Case Keys.Enter : DoSearch()
            ' Close leaves srSearched unchanged, and a modal form is not disposed by it.
            Case Keys.Escape : Me.Close()
        End Select
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' One handler serves all five checkboxes, and each must be an SkCheckBox for the cast to
    ''' succeed. A checked box uses the Bevel skin and an unchecked box uses Inset. The skin is set
    ''' on the shared control before CreateCBImage reads from it.
    ''' </summary>
    Private Sub chkProgramTitle_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkProgramTitle.CheckedChanged, chkSubtitle.CheckedChanged, chkDescription.CheckedChanged, chkFullMatch.CheckedChanged, chkActors.CheckedChanged
        Dim chkItem As SkCheckBox = CType(sender, SkCheckBox)

        frmMain.SkinBoxControl1.CurrentSkin = IIf(chkItem.Checked, SkinBoxControl.SkinType.Bevel, SkinBoxControl.SkinType.Inset)
        CreateCBImage(chkItem, frmMain.SkinBoxControl1, IIf(chkItem.IsFocus, oUFS.channel_Back, oUFS.channel_Back))
    End Sub

    Private Sub picBack_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picBack.Click
    End Sub

#Region "Control"
    ''' <summary>
    ''' The colour swap shows focus on the text box; bFocusText mirrors it.
    ''' </summary>
    Private Sub txtSearch_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSearch.Enter
        txtSearch.BackColor = Color.White
        txtSearch.ForeColor = Color.Red
        bFocusText = True
    End Sub

    Private Sub txtSearch_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSearch.Leave
        txtSearch.BackColor = Color.LightGray
        txtSearch.ForeColor = Color.Black
        bFocusText = False
    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        DoSearch()
    End Sub

    Private Sub LinkLabel1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles LinkLabel1.Paint
        Dim sb As SkinBoxControl.SkinBox
        sb = oCPanel(IIf(bFocus, epgDraw.PanelBackColors.ProgramSelected, epgDraw.PanelBackColors.Program))
        sb.Draw(e.Graphics, New Rectangle(0, 0, LinkLabel1.Width, LinkLabel1.Height))
        oUFS.channel.Draw(e.Graphics, LinkLabel1.Text, 0, 0, LinkLabel1.Width, True, -1, bFocus)
        If bFocus Then
            ' A 2 px frame at offset 1 keeps the outline inside the label's bounds.
            Using oFrame As New Pen(oUFS.channel.SelectedColor, 2)
                e.Graphics.DrawRectangle(oFrame, 1, 1, LinkLabel1.Width - 1, LinkLabel1.Height - 1)
            End Using
        End If
    End Sub

    Private Sub LinkLabel1_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkLabel1.Enter
        bFocus = True
        ' Invalidate makes the paint handler run again with the new focus state.
        LinkLabel1.Invalidate()
    End Sub

    Private Sub LinkLabel1_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkLabel1.Leave
        bFocus = False
        LinkLabel1.Invalidate()
    End Sub

    Private Sub frmAdvSearch_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Gives the keyword box first focus when the form loads.
        txtSearch.Select()
    End Sub

#End Region
#End Region

End Class
