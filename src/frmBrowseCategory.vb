''' <summary>
''' A dialog lets the user tick categories from EPGUtils.oCategories in a checked list and then
''' search shows by those categories. FormInit builds the list, sizes it to the form and renders a
''' background bitmap into picBackground. The picBackground Paint handler draws the list over that
''' bitmap. Arrow keys and Space change the list and invalidate picBackground. Enter gathers the
''' ticked items, runs SearchShows and, if it returns a positive count, switches the main form to
''' search results. FormInit must run before any key or picBackground paint event, because oCatList
''' is only created there.
''' </summary>
Public Class frmBrowseCategory

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Dim bLoading As Boolean
    Dim oCatList As GDIList
    ''' <summary>
    ''' Keeps the current background bitmap so that the previous one can be disposed when
    ''' CreateBackImage runs again, since both Load and FormInit call it.
    ''' </summary>
    Dim _img As Image
    Public Sub FormInit()
        Try
            oCatList = New GDIList
            oCatList.CheckedList = True
            oCatList.MaxItems = 7
            oCatList.DisplayTVShows = False
            ' Both arrays are sized to the category count, and entry i of each comes from the same
            ' index. With no categories the upper bound is -1, so the arrays are empty and the
            ' loop never runs.
            Dim sDescs(EPGUtils.oCategories.Count - 1) As String
            Dim sKeys(EPGUtils.oCategories.Count - 1) As String
            Dim i As Integer
            For i = 0 To EPGUtils.oCategories.Count - 1
                sDescs(i) = EPGUtils.oCategories.GetByIndex(i)
                sKeys(i) = EPGUtils.oCategories.GetKey(i)
            Next
            oCatList.InitList(sKeys, sDescs)
            ' The size is read before CenterToScreen. The list width is the form width minus 180,
            ' so an 800-wide form gives a 620 px list starting at x=120.
            Dim W As Integer = Me.Width
            Dim H As Integer = Me.Height
            CenterToScreen()
            oCatList.loc.X = 120
            oCatList.loc.Y = 60
            oCatList.w = W - 180
            oCatList.h = 28
            oCatList.CenterText = False
            CreateBackImage(W, H)
            bLoading = False
            Refresh()
        Catch
        End Try
    End Sub
    Public Sub CreateBackImage(ByVal w As Integer, ByVal h As Integer)
        Dim gBitmap As Graphics
        Dim oShow As New TVShow
        Dim oChan As New TVChannel
        If CurrentShow <> "" Then
            If oShows.ContainsKey(CurrentShow) Then
                oShow = oShows(CurrentShow)
                If oShow.ChannelKey <> "" Then
                    If oChannels.ContainsKey(oShow.ChannelKey) Then
                        oChan = oChannels(oShow.ChannelKey)
                    End If
                End If
            End If
        End If
        ' The old bitmap is disposed before it is replaced, so repeated calls don't keep one image
        ' alive per call.
        If Not _img Is Nothing Then
            _img.Dispose()
        End If
        _img = Nothing
        _img = New Bitmap(w, h)
        gBitmap = Graphics.FromImage(_img)
        PaintDlgBackground(gBitmap, w, h, "BROWSE BY CATEGORY", "HIT <ENTER> TO SEARCH - <ESC> TO EXIT", "", Color.DarkRed)
        Dim offL As Integer = 30, offW As Integer = 120
        oUFS.programme_title.DrawOutline(gBitmap, "Categories:", New Rectangle(offL, 90, offW, 40), False, -1, False)
        ' Only the drawing surface is released; the bitmap itself lives on as picBackground.Image.
        gBitmap.Dispose()
        picBackground.Image = _img
    End Sub
    ''' <summary>
    ''' Joins the ticked items with a Chr(200) separator and then splits on it. Ticking "News" and
    ''' "Sport" gives {"News","Sport"}, while ticking nothing gives a single empty string.
    ''' </summary>
    Public Function GetNominatedCategoryList() As String()
        Dim i As Integer = 0
        Dim sList As String = ""
        For i = 0 To oCatList.Selected.Length - 1
            If oCatList.Selected(i) = True Then
                sList = sList + IIf(sList <> "", Chr(200), "") + oCatList.Items(i)
            End If
        Next
        Dim aList() As String = sList.Split(Chr(200))
        Return aList
    End Function

    Private Sub frmBrowseCategory_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                oCatList.MoveUp()
                picBackground.Invalidate()
            Case Keys.Down
                oCatList.MoveDown()
                picBackground.Invalidate()
            Case Keys.Space
                oCatList.CheckUncheckItem()
                picBackground.Invalidate()
            Case Keys.Enter
                Dim aList As String() = GetNominatedCategoryList()
                ' The check on aList(0) catches the nothing-ticked case, because splitting an
                ' empty string still yields one element.
                If aList.Length > 0 AndAlso aList(0) <> "" Then
                    ' Search mode and display mode are set before the dialog closes. DoEvents then
                    ' lets the main form finish repainting before it takes focus.
                    If SearchShows(aList) > 0 Then
                        srMode = EPGUtils.SearchResultsMode.BrowseByCategory
                        srSearched = True
                        CurrentDisplayMode = DisplayMode.SearchResults
                        Me.Close()
                        frmMain.picChanOverlay.Visible = False
                        frmMain.pictureBox1.Visible = True
                        frmMain.pictureBox1.Invalidate()
                        frmMain.Refresh()
                        Application.DoEvents()
                        frmMain.Focus()
                    Else
                        LaunchErrorDlg("No Results Found!", "Sorry - No Search Results were found for the nominated Category!", "Hit any Key to another Search")
                    End If
                Else
                    LaunchErrorDlg("No Categories Selected!", "You must select at least one Category in order to perform this Search.", "Hit any Key to Return")
                End If
            ' X or Escape closes the dialog without searching.
            Case Keys.X, Keys.Escape
                Me.Close()
        End Select
    End Sub

    Private Sub frmBrowseCategory_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        CreateBackImage(Me.Width, Me.Height)
    End Sub

    Private Sub frmBrowseCategory_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint

    End Sub

    Private Sub picBackground_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picBackground.Paint
        ' The list is redrawn over the background on every paint, so the key handlers only need to
        ' call Invalidate.
        oCatList.PrintItemList(e.Graphics)
    End Sub
End Class
