''' <summary>
''' Drives the guide's search features through key presses the way a user would, then checks the
''' search state they leave behind. Each test opens a dialog with a key press and works it through
''' DialogKey or through changes made on the UI thread with Ui. Only after Finish does it read
''' CurrentDisplayMode, srMode, srResults and srKeyword. Expected counts come from TitleCount over
''' the loaded oShows, so they follow the listings rather than fixed numbers. Tests that change
''' oCategories restore it in Finally.
''' </summary>
Public Class SearchTests
    Public Sub New()
        Guide.Start()
    End Sub

    ''' <summary>
    ''' Counts the loaded shows whose title equals the given text, which gives the number of results
    ''' a whole-title search should list.
    ''' </summary>
    Private Function TitleCount(ByVal sTitle As String) As Integer
        Return oShows.Values.Cast(Of TVShow)().Count(Function(s) s.Title = sTitle)
    End Function

    ''' <summary>
    ''' The text is set on the UI thread before Enter is sent, so the dialog reads the new value.
    ''' </summary>
    Private Sub Search(ByVal oForm As frmSrch, ByVal sText As String)
        Ui(Sub() oForm.txtSearch.Text = sText)
        DialogKey(Of frmSrch)(Keys.Enter, False)
    End Sub

    <Fact>
    Public Sub BasicSearchNeedsFourLettersReportsNoResultsAndShowsTheResults()
        Ui(Sub() CurrentDisplayMode = DisplayMode.Overlay)
        Dim ar As IAsyncResult = Begin(Keys.S)
        Dim oForm As frmSrch = Dialog(Of frmSrch)()
        ' "abc " has four characters but only three letters, and it is refused, so the length
        ' check ignores the trailing space.
        Search(oForm, "abc ")
        Assert.Equal("Keyword Must be >3 Letters!", Ui(Function() oForm.lbSearching.Text))
        Search(oForm, "zzzz")
        Assert.Equal("No Results Found!", Ui(Function() oForm.lbSearching.Text))
        ' After a search with no results the dialog stays open, so the same form can take the next
        ' search.
        Assert.True(Ui(Function() oForm.Visible))
        Search(oForm, "cooking")
        Finish(ar)
        Assert.Equal(DisplayMode.SearchResults, CurrentDisplayMode)
        Assert.Equal(SearchResultsMode.Search, srMode)
        Assert.Equal(TitleCount("Cooking Time"), srResults)
        ' The stored keyword is upper-cased.
        Assert.Equal("COOKING", srKeyword)
    End Sub

    <Fact>
    Public Sub PowerSearchMovesBetweenControlsAndSearchesTheTickedFields()
        Ui(Sub() CurrentDisplayMode = DisplayMode.Overlay)
        Dim ar As IAsyncResult = Begin(Keys.S Or Keys.Control)
        Dim oForm As frmAdvSearch = Dialog(Of frmAdvSearch)()
        ' The background is drawn at the size the guide gives the form.
        Assert.Equal(New Size(600, 420), Ui(Function() oForm.picBack.Image.Size))
        Ui(Sub() oForm.txtSearch.Focus())
        ' Down moves focus off the search box and Up brings it back.
        DialogKey(Of frmAdvSearch)(Keys.Down, False)
        Assert.False(Ui(Function() oForm.txtSearch.Focused))
        DialogKey(Of frmAdvSearch)(Keys.Up, False)
        Assert.True(Ui(Function() oForm.txtSearch.Focused))
        ' Title, description and sub-title are ticked: the sub-title "Soups" finds Cooking Time.
        Ui(Sub() oForm.txtSearch.Text = "soups")
        DialogKey(Of frmAdvSearch)(Keys.Enter)
        Finish(ar)
        Assert.Equal(DisplayMode.SearchResults, CurrentDisplayMode)
        Assert.Equal(TitleCount("Cooking Time"), srResults)
        ' The link searches too; an exact match wants the whole field.
        ar = Begin(Keys.S Or Keys.Control)
        oForm = Dialog(Of frmAdvSearch)()
        Ui(Sub()
               ' With chkFullMatch ticked, "drama nigh" must equal a whole field, so it finds
               ' nothing even though a title contains it.
               oForm.chkFullMatch.Checked = True
               oForm.txtSearch.Text = "drama nigh"
               oForm.LinkLabel1.Focus()
           End Sub)
        DialogKey(Of frmAdvSearch)(Keys.Enter, False)
        Assert.Equal("No Results Found!", Ui(Function() oForm.lbSearching.Text))
        Ui(Sub() oForm.txtSearch.Text = "drama night")
        ' OnLinkClicked is protected on LinkLabel, so it is reached by reflection.
        Dim onLinkClicked As Reflection.MethodInfo = GetType(LinkLabel).GetMethod("OnLinkClicked", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        ' BeginInvoke queues the click on frmMain's thread and returns at once, and Finish then
        ' waits for the search that the click starts.
        frmMain.BeginInvoke(New Action(Sub() onLinkClicked.Invoke(oForm.LinkLabel1, New Object() {New LinkLabelLinkClickedEventArgs(oForm.LinkLabel1.Links(0))})))
        Finish(ar)
        Assert.Equal(TitleCount("Drama Night"), srResults)
    End Sub

    <Fact>
    Public Sub OtherScreeningsListTheSelectedTitle()
        Dim oShow As TVShow = SelectNow(2)
        ' T lists every screening of the selected show's title, so the count equals that title's
        ' count in oShows.
        Press(Keys.T)
        Assert.Equal(DisplayMode.SearchResults, CurrentDisplayMode)
        Assert.Equal(SearchResultsMode.OtherEpisodes, srMode)
        Assert.Equal(TitleCount(oShow.Title), srResults)
    End Sub

    <Fact>
    Public Sub ResultsViewMovesTheSelection()
        Dim oShow As TVShow = SelectNow(1)
        Press(Keys.F1)
        Repaint()
        Dim iCount As Integer = olSearchResults.Items.Length
        Dim iPage As Integer = olSearchResults.MaxItems
        ' More results than one page must exist, or the page moves below could not travel a full
        ' page.
        Assert.True(iCount > iPage)
        Assert.Equal(olSearchResults.Keys(0), CurrentShow)
        Press(Keys.Down)
        Assert.Equal(olSearchResults.Keys(1), CurrentShow)
        ' Ctrl+Down moves a page from item 1, which gives 1 + iPage, and Ctrl+Up returns to 0.
        Press(Keys.Down Or Keys.Control)
        Assert.Equal(1 + iPage, olSearchResults.CurrentItem)
        Press(Keys.Up)
        Assert.Equal(iPage, olSearchResults.CurrentItem)
        Press(Keys.Up Or Keys.Control)
        Assert.Equal(0, olSearchResults.CurrentItem)
        ' PageDown from 0 lands on iPage, and PageUp from the last item lands iPage earlier.
        ' CurrentShow follows the selected key each time.
        Press(Keys.PageDown)
        Assert.Equal(iPage, olSearchResults.CurrentItem)
        Press(Keys.End)
        Assert.Equal(iCount - 1, olSearchResults.CurrentItem)
        Assert.Equal(olSearchResults.Keys(iCount - 1), CurrentShow)
        Press(Keys.PageUp)
        Assert.Equal(iCount - 1 - iPage, olSearchResults.CurrentItem)
        Press(Keys.Home)
        Assert.Equal(0, olSearchResults.CurrentItem)
        Assert.Equal(olSearchResults.Keys(0), CurrentShow)
    End Sub

    <Fact>
    Public Sub BrowseByCategorySearchesTheTickedCategories()
        Ui(Sub() CurrentDisplayMode = DisplayMode.Overlay)
        Dim ar As IAsyncResult = Begin(Keys.B Or Keys.Control)
        ' COOKERY sorts first; Down and Up come back to it.
        DialogKey(Of frmBrowseCategory)(Keys.Down, False)
        DialogKey(Of frmBrowseCategory)(Keys.Up, False)
        ' Space ticks the current category and Enter searches every ticked category.
        DialogKey(Of frmBrowseCategory)(Keys.Space, False)
        DialogKey(Of frmBrowseCategory)(Keys.Enter)
        Finish(ar)
        Assert.Equal(DisplayMode.SearchResults, CurrentDisplayMode)
        Assert.Equal(SearchResultsMode.BrowseByCategory, srMode)
        Assert.Equal(TitleCount("Cooking Time"), srResults)
    End Sub

    <Fact>
    Public Sub BrowseByCategoryReportsNoTickNoResultsAndNoCategories()
        Ui(Sub() CurrentDisplayMode = DisplayMode.Overlay)
        Dim ar As IAsyncResult = Begin(Keys.B Or Keys.Control)
        ' Enter with nothing ticked opens a message dialog instead of searching. Space closes that
        ' dialog and Escape closes the browse form.
        DialogKey(Of frmBrowseCategory)(Keys.Enter, False, True)
        Assert.Equal("No Categories Selected!", Dialog(Of frmDlg)().strTitle)
        DialogKey(Of frmDlg)(Keys.Space)
        DialogKey(Of frmBrowseCategory)(Keys.Escape)
        Finish(ar)
        Dim oSaved As SortedList = CType(oCategories.Clone(), SortedList)
        Try
            ' "AAA" sorts before every other key, so it is the first row that Space ticks, and no
            ' show carries it.
            oCategories.Add("AAA", "Nowhere")
            ar = Begin(Keys.B Or Keys.Control)
            DialogKey(Of frmBrowseCategory)(Keys.Space, False)
            DialogKey(Of frmBrowseCategory)(Keys.Enter, False, True)
            Assert.Equal("No Results Found!", Dialog(Of frmDlg)().strTitle)
            DialogKey(Of frmDlg)(Keys.Space)
            DialogKey(Of frmBrowseCategory)(Keys.X)
            Finish(ar)
            oCategories.Clear()
            ' With no categories at all, Ctrl+B only shows this message.
            Assert.Equal("NO CATEGORIES FOUND!: Sorry - but no categories have been provided in your source data - unable to browse by category!", Answer(Keys.B Or Keys.Control, Keys.Space))
        Finally
            oCategories.Clear()
            For Each k As String In oSaved.Keys
                oCategories.Add(k, oSaved(k))
            Next
        End Try
        ' None of these dialogs leaves the overlay, so the display mode is unchanged.
        Assert.Equal(DisplayMode.Overlay, CurrentDisplayMode)
    End Sub
End Class
