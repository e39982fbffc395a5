' Shows a three-page reference of keyboard commands as one prerendered bitmap in picBack.
' CreateBackImage draws the background, a title band, the table chosen by CurrentPage and a page
' indicator, then hands the bitmap to picBack. Load renders the first page, the Left and Right
' arrows change page and rerender, and any other key closes the form.
Option Strict Off
Option Explicit On 
Public Class frmHelp

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Dim _img As Image

    'fixed Key Operations
    Dim sHelpInfo1(,) As String = { _
        {"Enter", "Change to Channel (Overlay/Now Showing)", ""}, _
        {"M", "Mark/UnMark Reminder", ""}, _
        {"F", "Mark/UnMark Favorite", ""}, _
        {"R", "Record/Deschedule Show", ""}, _
        {"T", "Find Alternate Screenings (For Current Show)", ""}, _
        {"X", "Hide Now-Showing (Dont Unload)", ""}, _
        {"CTL-X", "Exit Now-Showing (Unload from Memory)", ""}}
    Dim sHelpInfo2(,) As String = { _
        {"F1", "HELP", "H"}, _
        {"F2", "OVERLAY", "O"}, _
        {"F3", "BROWSE", "B"}, _
        {"F4", "SEARCH", "S"}, _
        {"F5", "NOW-SHOWING", "N"}, _
        {"F6", "UP-NEXT", "U"}, _
        {"F7", "CHANNEL BROWSER", "C"}, _
        {"F8", "ALTERNATE TIMES", ""}}
    ''' <summary>
    ''' The all-empty row leaves a blank line between the function keys and the CTL combinations.
    ''' </summary>
    Dim sHelpInfo3(,) As String = { _
        {"F9", "BROWSE FAVORITES", ""}, _
        {"F10", "SCHEDULED SHOWS", ""}, _
        {"F11", "BROWSE REMINDERS", ""}, _
        {"F12", "ABOUT NOW-SHOWING", "A"}, _
        {"", "", ""}, _
        {"CTL-B", "BROWSE BY CATEGORY", ""}, _
        {"CTL-S", "POWER SEARCH", ""}, _
        {"CTL-R", "ADVANCED RECORD", ""}}

    ''' <summary>
    ''' CurrentPage is 1-based; MaxPage must equal the number of tables CreateBackImage can select,
    ''' or the indicator and wraparound will disagree with what is drawn.
    ''' </summary>
    Dim CurrentPage As Integer = 1
    Dim MaxPage As Integer = 3
    ''' <summary>
    ''' Row i is drawn at y = 100 + 35 * i, so the eighth row (i = 7) starts at y = 345. The action
    ''' and shortcut texts share one rectangle from x = 150 whose width is the form width minus 160,
    ''' for example 640 on an 800-pixel form. Any exception silently ends the loop, leaving later
    ''' rows undrawn.
    ''' </summary>
    Public Sub drawHelpPage(ByRef g As Graphics, ByVal Pages(,) As String)
        Dim iKeyLeft As Integer = 50
        Dim iActionLeft As Integer = 150
        Dim iKeyWidth As Integer = 95
        Dim iActionWidth As Integer = Me.Width - (iActionLeft) - 10
        Dim iTop As Integer = 100

        Dim i, iRowHeight As Integer
        iRowHeight = 35

        Try
            For i = 0 To Pages.GetUpperBound(0)
                EPGUtils.oUFS.bigtime.DrawOutline(g, Pages(i, 0), New Rectangle(iKeyLeft, i * iRowHeight + iTop, iKeyWidth, iRowHeight), False, -1, True)
                EPGUtils.oUFS.bigtime.DrawOutline(g, Pages(i, 1), New Rectangle(iActionLeft, i * iRowHeight + iTop, iActionWidth, iRowHeight), False, -1, False)
                EPGUtils.oUFS.bigtime.DrawOutline(g, Pages(i, 2), New Rectangle(iActionLeft, i * iRowHeight + iTop, iActionWidth, iRowHeight), False, -1, True)
            Next
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' The bitmap is sized from the form's Width and Height, while w and h only bound the skin
    ''' background and header. It also switches frmMain's SkinBoxControl1 to the Bevel skin and
    ''' leaves it set.
    ''' </summary>
    Public Sub CreateBackImage(ByVal w As Integer, ByVal h As Integer)
        If Not _img Is Nothing Then
            _img.Dispose()
        End If
        _img = Nothing

        _img = New Bitmap(Width, Height)
        Dim g As Graphics = Graphics.FromImage(_img)
        Dim r As New Rectangle(0, 0, w, h)

        EPGUtils.frmMain.SkinBoxControl1.CurrentSkin = SkinBoxControl.SkinType.Bevel
        Dim msgboxBack As SkinBoxControl.SkinBox = EPGUtils.frmMain.SkinBoxControl1.CreateSkinBox(Color.Gray, 1.0F)
        msgboxBack.Draw(g, New Rectangle(0, 0, w, h))

        ' With a padding of 4, the header starts at x = 8, is w - 16 wide and one row high, and is
        ' moved down to y = 16.
        Dim rHdr As Rectangle = Rectangle.Inflate(r, EPGUtils.oUFS.epgChannelPadding * -2, EPGUtils.oUFS.epgChannelPadding * -2)
        rHdr.Height = EPGUtils.oUFS.epgChannelHeight
        rHdr.Y = rHdr.Top + (EPGUtils.oUFS.epgChannelPadding * 2)

        ' Alpha 100 makes the band translucent; the same brush is reused for the page band below
        ' and disposed only after that.
        Dim oBand As New SolidBrush(Color.FromArgb(100, Color.Black))
        g.FillRectangle(oBand, Rectangle.Inflate(New Rectangle(0, rHdr.Top, Me.Width, EPGUtils.oUFS.bigtime.CoreFont.Height), 0, EPGUtils.oUFS.epgChannelPadding))
        EPGUtils.oUFS.bigtime.DrawOutline(g, "NOW SHOWING HELP", rHdr, True, -1, True)
        Select Case CurrentPage
            Case 1
                drawHelpPage(g, sHelpInfo1)
            Case 2
                drawHelpPage(g, sHelpInfo2)
            Case 3
                drawHelpPage(g, sHelpInfo3)
        End Select

        Dim rPageHdr As Rectangle = New Rectangle(0, Me.Height - EPGUtils.oUFS.bigtime.CoreFont.Height - 50, Me.Width, EPGUtils.oUFS.bigtime.CoreFont.Height)

        Dim rPageHdrBack As Rectangle = Rectangle.Inflate(rPageHdr, 0, EPGUtils.oUFS.epgChannelPadding)
        g.FillRectangle(oBand, rPageHdrBack)
        oBand.Dispose()

        rPageHdrBack.Y += 7
        EPGUtils.oUFS.channel.DrawOutline(g, String.Format("<<  DISPLAYING PAGE {0}/{1}  >>", CurrentPage, MaxPage), rPageHdrBack, True, -1, False)

        rPageHdrBack.Y += 40
        EPGUtils.oUFS.results_programme_title.Draw(g, String.Format("USE ARROW KEYS <LEFT/RIGHT> TO CHANGE PAGE - ANY OTHER KEY TO EXIT", CurrentPage + 1, MaxPage), rPageHdrBack, True, -1, False)
        g.Dispose()

        picBack.Image = _img
    End Sub

    ''' <summary>
    ''' Left from page 1 wraps to MaxPage and Right from MaxPage wraps to 1; each change rebuilds
    ''' the bitmap before invalidating picBack so the new page is shown.
    ''' </summary>
    Private Sub frmHelp_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.Left
                CurrentPage -= 1
                If CurrentPage = 0 Then CurrentPage = MaxPage
                CreateBackImage(Me.Width, Me.Height)
                picBack.Invalidate()
            Case Keys.Right
                CurrentPage += 1
                If CurrentPage > MaxPage Then CurrentPage = 1
                CreateBackImage(Me.Width, Me.Height)
                picBack.Invalidate()
            Case Else
                Me.Close()
        End Select
    End Sub

    Private Sub frmHelp_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        CreateBackImage(Me.Width, Me.Height)
        picBack.Invalidate()
    End Sub
End Class
