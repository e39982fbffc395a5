Imports Microsoft.Win32
Imports System.Xml

''' <summary>
''' Recording and channel change through the ShowShifter and DGShow stand-ins; each test removes
''' the events it made.
''' </summary>
Public Class RecordTests
    Implements IDisposable

    ''' <summary>
    ''' Each test starts with no recorder events, so Events().Single() sees only what that test
    ''' made.
    ''' </summary>
    Public Sub New()
        Guide.Start()
        ClearEvents()
    End Sub

    ''' <summary>
    ''' xUnit disposes the instance after each test, so events left by a failing test are removed
    ''' too.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ClearEvents()
    End Sub

    Private Shared Sub ClearEvents()
        ' The False argument makes a missing key no error, so clearing twice does no harm.
        Registry.LocalMachine.DeleteSubKeyTree(HMNVSVBLib.VideoServerVBClass.EventsKey, False)
        ' The guide's cached event list is reset with the registry, or it would still name removed
        ' shows.
        ssControl.sSSEvents = ";"
    End Sub

    ''' <summary>The events the recorder holds, by key name, with their values.</summary>
    Private Function Events() As Dictionary(Of String, Dictionary(Of String, Object))
        Dim oResult As New Dictionary(Of String, Dictionary(Of String, Object))
        Using oEvents As RegistryKey = Registry.LocalMachine.OpenSubKey(HMNVSVBLib.VideoServerVBClass.EventsKey)
            ' Before any event is held the key is absent and the result is empty.
            If oEvents IsNot Nothing Then
                For Each sName As String In oEvents.GetSubKeyNames()
                    Using oEvent As RegistryKey = oEvents.OpenSubKey(sName)
                        oResult.Add(sName, oEvent.GetValueNames().ToDictionary(Function(v) v, Function(v) oEvent.GetValue(v)))
                    End Using
                Next
            End If
        End Using
        Return oResult
    End Function

    Private Function SelectLater(ByVal iChannel As Integer) As TVShow
        ' Two hours ahead, so the show has not started; the channel is taken from the show itself.
        Dim oShow As TVShow = Guide.ShowOn(iChannel, Now.AddHours(2))
        Ui(Sub()
               CurrentDisplayMode = DisplayMode.Browse
               CurrentShow = oShow.Key
               CurrentChannel = oShow.ChannelKey
               frmMain.RePaintMain()
           End Sub)
        Return oShow
    End Function

    Private Sub Scheduling(ByVal sXml As String)
        Dim oDoc As New XmlDocument
        ' Only these in-memory settings change while the config file keeps SS2, which is why tests
        ' calling this end with Reload.
        oDoc.LoadXml("<epgconfig>" & sXml & "</epgconfig>")
        ssControl.GetSchedulingSettings(oDoc.DocumentElement)
    End Sub

    ''' <summary>
    ''' Presses R on a scheduled show, answers the question with Y and returns the next dialog's title.
    ''' </summary>
    Private Function RemoveWithY() As String
        ' R opens a modal question, so it is begun without waiting; Y confirms, the second frmDlg
        ' reports the result and Space dismisses it before Finish waits for the key handler.
        Dim ar As IAsyncResult = Begin(Keys.R)
        Assert.Equal("Remove Scheduled Recording?", Dialog(Of frmDlg)().strTitle)
        DialogKey(Of frmDlg)(Keys.Y)
        Dim sTitle As String = Dialog(Of frmDlg)().strTitle
        DialogKey(Of frmDlg)(Keys.Space)
        Finish(ar)
        Return sTitle
    End Function

    <Fact>
    Public Sub EnterChangesTheRecordersChannelAndOReturnsToIt()
        Ui(Sub()
               CurrentDisplayMode = DisplayMode.Overlay
               CurrentChannel = "two.test"
           End Sub)
        Press(Keys.Enter)
        Assert.Equal("TWO", ssControl.oSSVS.CurrentChannel.Name)
        Assert.Equal("two.test", OriginalChannel)
        Press(Keys.N)
        Press(Keys.Down)
        Press(Keys.Space)
        Assert.Equal(DisplayMode.Overlay, CurrentDisplayMode)
        Assert.Equal("THREE", ssControl.oSSVS.CurrentChannel.Name)
        Assert.Equal("three.test", OriginalChannel)
        Press(Keys.B)
        Press(Keys.Up)
        Press(Keys.O)
        Assert.Equal("three.test", CurrentChannel)
    End Sub

    <Fact>
    Public Sub RecordThroughShowShifterWithBuffersThenListedAndRemoved()
        Dim oShow As TVShow = SelectLater(0)
        ' Space dismisses the result dialog.
        Assert.StartsWith("Scheduled Show Via Showshifter", Answer(Keys.R, Keys.Space))
        Assert.True(oShow.Scheduled)
        ' Two minutes before the start, for the show's 60 minutes and both buffers.
        Dim oEvent As KeyValuePair(Of String, Dictionary(Of String, Object)) = Events().Single()
        ' The key is the recorder's channel number for one.test, its sschannel 2, joined to the
        ' buffered start minute.
        Assert.Equal("2-" & oShow.StartTime.AddMinutes(-2).ToString("yyyyMMddHHmm"), oEvent.Key)
        Assert.Equal(67, CInt(oEvent.Value("Duration")))
        ' The guide reads the held event back as this show's key.
        Assert.Contains(";" & oShow.Key & ";", ssControl.GetSSEvents())
        Press(Keys.F4)
        Assert.Equal(SearchResultsMode.Scheduled, srMode)
        Assert.Equal({oShow.Key}, olSearchResults.Keys)
        SelectLater(0)
        ' R on a scheduled show asks to remove it; Escape declines, so the show and its event
        ' stay.
        Assert.StartsWith("Remove Scheduled Recording?", Answer(Keys.R, Keys.Escape))
        Assert.True(oShow.Scheduled)
        Assert.Equal("Removed Schedule Via Showshifter", RemoveWithY())
        Assert.False(oShow.Scheduled)
        Assert.Empty(Events())
    End Sub

    ''' <summary>
    ''' Ctrl+R opens frmRecord; arrow keys are sent with bCloses False so each handler finishes
    ''' before the selection is read, and R closes it and leads to the result frmDlg.
    ''' </summary>
    <Fact>
    Public Sub AdvancedRecordUsesTheChosenProfileOrAChannelChange()
        Dim oShow As TVShow = SelectLater(1)
        Dim ar As IAsyncResult = Begin(Keys.R Or Keys.Control)
        DialogKey(Of frmRecord)(Keys.Left, False)
        DialogKey(Of frmRecord)(Keys.Right, False)
        DialogKey(Of frmRecord)(Keys.Right, False)
        Assert.Equal("HIGH QUALITY", ssControl.recProfile.GetByIndex(ssControl.SelectedProfile))
        DialogKey(Of frmRecord)(Keys.R)
        Assert.Equal("Scheduled Show Via Showshifter", Dialog(Of frmDlg)().strTitle)
        DialogKey(Of frmDlg)(Keys.Space)
        Finish(ar)
        Dim oEvent As Dictionary(Of String, Object) = Events().Single().Value
        Assert.Equal("HIGH QUALITY", oEvent("Compression Profile"))
        ' The file name is the title followed by the show key, with "s" removed, in brackets.
        Assert.Equal(oShow.Title & "-[" & oShow.Key.Replace("s", "") & "]", oEvent("Filename"))
        ' Cleared here so the next Single() sees only the second request's event.
        ClearEvents()
        ' The priority CHANNEL CHANGE ONLY asks for a timed channel change instead.
        SelectLater(1)
        ar = Begin(Keys.R Or Keys.Control)
        DialogKey(Of frmRecord)(Keys.Down, False)
        Assert.Equal("CHANNEL CHANGE ONLY", ssControl.recPriority.GetByIndex(ssControl.SelectedPriority))
        DialogKey(Of frmRecord)(Keys.Up, False)
        DialogKey(Of frmRecord)(Keys.Up, False)
        DialogKey(Of frmRecord)(Keys.R)
        DialogKey(Of frmDlg)(Keys.Space)
        Finish(ar)
        oEvent = Events().Single().Value
        Assert.Equal(0, CInt(oEvent("Duration")))
        Assert.Equal("", oEvent("Compression Profile"))
        Assert.True(oShow.Scheduled)
    End Sub

    <Fact>
    Public Sub RecordAndRemoveThroughDGShow()
        Try
            Scheduling("<scheduling interface=""DS2"" path=""" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DGShow.exe") & """ />")
            Dim oShow As TVShow = SelectLater(2)
            Assert.StartsWith("Scheduled Show Via DGShow 2", Answer(Keys.R, Keys.Space))
            Assert.True(oShow.Scheduled)
            ' Through DGShow the key holds channel number 9 and the show's own start, with no
            ' start buffer as on the ShowShifter path.
            Assert.Equal("9-" & oShow.StartTime.ToString("yyyyMMddHHmm"), Events().Single().Key)
            Assert.Equal("Removed Schedule Via DGShow 2", RemoveWithY())
            Assert.False(oShow.Scheduled)
            Assert.Empty(Events())
        Finally
            ' Reload brings back the SS2 scheduling from the config file for later tests.
            Reload()
        End Try
    End Sub

    <Fact>
    Public Sub DGShowExitCodesChooseTheDialog()
        Try
            Scheduling("<scheduling interface=""DS2"" path=""" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DGShow.exe") & """ />")
            Dim oShow As TVShow = Guide.ShowOn(0, Now.AddHours(3))
            Dim oChannel As TVChannel = CType(oChannels("one.test"), TVChannel)
            Dim oUnknown As New TVChannel With {.Title = "NOWHERE", .MapChannel = 99}
            ' Each action opens a modal frmDlg, so Run begins it without waiting, reads that
            ' dialog's title and message, dismisses it with Space and then waits for the action to
            ' end.
            Dim Run As Func(Of Action, String) = Function(a)
                                                     Dim ar As IAsyncResult = frmMain.BeginInvoke(a)
                                                     Dim sText As String = Dialog(Of frmDlg)().strTitle & ": " & Dialog(Of frmDlg)().strMessage
                                                     DialogKey(Of frmDlg)(Keys.Space)
                                                     Finish(ar)
                                                     Return sText
                                                 End Function
            ' A DGShow slower than three seconds is waited for, and is sent the chosen priority.
            Dim sDGShow As String = ssControl.DGShowFullPath
            Dim sSlow As String = Path.Combine(Folder, "slowdgshow.sh")
            File.WriteAllText(sSlow, "#!/bin/sh" & vbLf & "echo ""$*"" > dgshow-args.txt" & vbLf & "sleep 4" & vbLf & "exec mono """ & sDGShow & """ ""$@""" & vbLf)
            Process.Start("chmod", "+x " & sSlow).WaitForExit()
            ssControl.DGShowFullPath = sSlow
            ' Index 1 is the second priority; the request's last two fields show it as 23,
            ' followed by profile CP01.
            ssControl.SelectedPriority = 1
            Assert.StartsWith("Scheduled Show Via DGShow 2", Run(Sub() ExecDGShowCommandLine(oShow, oChannel)))
            Assert.EndsWith("::23::CP01", File.ReadAllText("dgshow-args.txt").Trim())
            ssControl.DGShowFullPath = sDGShow
            ' These calls depend on their order: the first run scheduled the show, so the same
            ' channel and start now exit with 2; the unknown channel exits with 4; the first
            ' removal exits with 1 and the second, finding nothing, with 2.
            Assert.Contains("Scheduling Conflict", Run(Sub() ExecDGShowCommandLine(oShow, oChannel)))
            Assert.Contains("Showshifter Returned Error", Run(Sub() ExecDGShowCommandLine(oShow, oUnknown)))
            Assert.StartsWith("Removed Schedule Via DGShow 2", Run(Sub() ExecDGShowRemoveRecording(oShow, oChannel)))
            Assert.StartsWith("#2: Unable to Removed Schedule Via DGShow 2", Run(Sub() ExecDGShowRemoveRecording(oShow, oChannel)))
        Finally
            Reload()
        End Try
    End Sub

    <Fact>
    Public Sub DGShowRequestsCarryTheShowAndItsKey()
        ' Worked example: "::" is dropped from the title so it cannot split fields, full stops and
        ' commas in subtitle and description become spaces, and 20:30:00 on 1 February 2030 is
        ' written ss/mm/HH/dd/MM/yyyy as 00/30/20/01/02/2030; the result has the nine fields
        ' DGShow checks for.
        Dim oShow As New TVShow With {.Key = "s010220302030009", .Title = "Big::Movie", .Subtitle = "Part. One", .Description = "Chase, crash. End", .Duration = 95,
            .StartTime = New Date(2030, 2, 1, 20, 30, 0)}
        Dim oChannel As New TVChannel With {.Title = "THREE", .MapChannel = 9}
        Assert.Equal("V02::THREE::BigMovie::Part  One. Series 0, episode 0. Chase  crash  End [EPG:s010220302030009] ::00/30/20/01/02/2030::95::9::22::CP03",
                     GetDGParams_v2(oShow, oChannel, "CP03", "22"))
        ' Removal sends the channel title and the start as yyyy/MM/dd HHmm.
        Assert.Equal("/DR=THREE::2030/02/01 2030", GetDGParamsRemove_v2(oShow, oChannel))
    End Sub

    <Fact>
    Public Sub SchedulingSettingsFollowTheInterface()
        Try
            ' Lower-case "ds2" still selects DGShow, so the interface is matched without regard to
            ' case.
            Scheduling("<scheduling interface=""ds2"" path=""/opt/dg.exe"" bufferstart=""1"" bufferend=""3"" />")
            Assert.True(ssControl.UseDGShow)
            Assert.Equal("/opt/dg.exe", ssControl.DGShowFullPath)
            Assert.Equal({"C13", "C23", "C33", "C43", "C53", "C98"}, ssControl.recPriority.Keys.Cast(Of String)())
            Assert.Equal({"CP01", "CP02", "CP03", "CP04"}, ssControl.recProfile.Keys.Cast(Of String)())
            ' With DS2 the default priority is index 4 of the six, and bufferend is read from its
            ' attribute.
            Assert.Equal(4, ssControl.SelectedPriority)
            Assert.Equal(3, ssControl.BufferEnd)
            ' NONE empties the priorities and leaves no profile selected.
            Scheduling("<scheduling interface=""NONE"" />")
            Assert.False(ssControl.UseDGShow)
            Assert.Equal(-1, ssControl.SelectedProfile)
            Assert.Empty(ssControl.recPriority)
            ' With no interface the lists fall back to two plain priorities and one default
            ' profile, and a missing bufferstart gives 0.
            Scheduling("<scheduling />")
            Assert.Equal({"C", "C1"}, ssControl.recPriority.Keys.Cast(Of String)())
            Assert.Equal({"USE DEFAULT PROFILE"}, ssControl.recProfile.Values.Cast(Of String)())
            Assert.Equal(0, ssControl.BufferStart)
            ' SS2 read after DS2 turns DGShow off again, so each element replaces the earlier
            ' choice.
            Scheduling("<scheduling interface=""DS2"" />")
            Scheduling("<scheduling interface=""SS2"" />")
            Assert.False(ssControl.UseDGShow)
        Finally
            Reload()
        End Try
    End Sub
End Class
