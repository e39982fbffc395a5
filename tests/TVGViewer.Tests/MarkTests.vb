''' <summary>
''' Checks the favourite, reminder and hide keys through Guide. Each test selects a show with
''' SelectNow, presses a key on frmMain's UI thread, then reads the list the guide saved to the
''' application's common registry key. Favourites are matched by title and reminders by show key, in
''' lists bracketed and split by semicolons, so ";" &amp; value &amp; ";" finds a whole entry. Each
''' test keeps the list it changes and writes it back in Finally with SaveEPGSettings.
''' </summary>
Public Class MarkTests
    ''' <summary>
    ''' xUnit builds a new instance for every test, so this runs before each one; after the first
    ''' start it only closes dialogs left open.
    ''' </summary>
    Public Sub New()
        Guide.Start()
    End Sub

    Private Function Saved(ByVal sName As String) As String
        ' A list never saved reads as ";", the same as an empty one.
        Return CStr(Application.CommonAppDataRegistry.GetValue(sName, ";"))
    End Function

    <Fact>
    Public Sub FavouriteTogglesTheTitleIsListedAndKeptAcrossRuns()
        Dim sBefore As String = ssControl.sFavorites
        Try
            Dim oShow As TVShow = SelectNow(1)
            Press(Keys.F)
            Assert.Contains(";" & oShow.Title & ";", Saved("Favorites"))
            ' The next run reads them back.
            ssControl.sFavorites = ";"
            Ui(Sub() ssControl.initSS())
            Assert.Contains(";" & oShow.Title & ";", ssControl.sFavorites)
            Press(Keys.F2)
            Assert.Equal(SearchResultsMode.Favorites, srMode)
            ' Titles repeat across hours and channels, so the favourites search lists every loaded
            ' show with that title.
            Assert.Equal(oShows.Values.Cast(Of TVShow)().Count(Function(s) s.Title = oShow.Title), srResults)
            SelectNow(1)
            Press(Keys.F)
            Assert.DoesNotContain(";" & oShow.Title & ";", Saved("Favorites"))
        Finally
            ssControl.sFavorites = sBefore
            ssControl.SaveEPGSettings()
        End Try
    End Sub

    <Fact>
    Public Sub ReminderTogglesTheShowIsListedAndKeptAcrossRuns()
        Dim sBefore As String = ssControl.sReminders
        Try
            Dim oShow As TVShow = SelectNow(2)
            Press(Keys.M)
            Assert.Contains(";" & oShow.Key & ";", Saved("Reminders"))
            ssControl.sReminders = ";"
            Ui(Sub() ssControl.initSS())
            Assert.Contains(";" & oShow.Key & ";", ssControl.sReminders)
            Press(Keys.F3)
            Assert.Equal(SearchResultsMode.Reminders, srMode)
            ' Reminders are per show key, so only the marked showing is listed.
            Assert.Equal({oShow.Key}, olSearchResults.Keys)
            SelectNow(2)
            Press(Keys.M)
            Assert.DoesNotContain(";" & oShow.Key & ";", Saved("Reminders"))
        Finally
            ssControl.sReminders = sBefore
            ssControl.SaveEPGSettings()
        End Try
    End Sub

    <Fact>
    Public Sub HideKeepsRunningSavesTheMarksAndTheTrayBringsItBack()
        Dim sBefore As String = ssControl.sReminders
        Try
            ' Set directly, so the saved value can come only from Q saving the settings.
            ssControl.sReminders = ";hidden;"
            Press(Keys.Q)
            Assert.False(Ui(Function() frmMain.Visible))
            Assert.Equal(";hidden;", Saved("Reminders"))
            Ui(Sub() frmMain.MenuItem1.PerformClick())
            Assert.True(Ui(Function() frmMain.Visible))
        Finally
            ssControl.sReminders = sBefore
            ssControl.SaveEPGSettings()
            ' Shown again in case the tray click failed, so later tests find the form visible.
            Ui(Sub() frmMain.Show())
        End Try
    End Sub
End Class
