Imports System.Xml

''' <summary>
''' The rules the jobs rest on: time parsing, listing nodes, config, show and channel lookup,
''' searches, the results list, region scaling, colours, text extraction and font settings.
''' </summary>
Public Class RuleTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so Guide.Start runs before every test in this
    ''' class.
    ''' </summary>
    Public Sub New()
        Guide.Start()
    End Sub

    ''' <summary>
    ''' Parses the snippet into its own XmlDocument and returns the root element, which is the node
    ''' form that LoadFromXMLTVNode and the config-driven ScalableRectangle constructor take.
    ''' </summary>
    Private Function Node(ByVal sXml As String) As XmlNode
        Dim oDoc As New XmlDocument
        oDoc.LoadXml(sXml)
        Return oDoc.DocumentElement
    End Function

    <Fact>
    Public Sub ParseXMLTVTimeReadsDayTokensMappedZonesAndLogsWhatItCannotRead()
        Dim oShow As New TVShow
        ' A "@DAYn@" prefix counts days from today and the six digits give the time, so
        ' @DAY1@183000 is tomorrow at 18:30 and @DAY-1@060000 is yesterday at 06:00.
        Assert.Equal(Now.AddDays(1).Date.AddHours(18).AddMinutes(30), oShow.ParseXMLTVTime("@DAY1@183000", Nothing))
        Assert.Equal(Now.AddDays(-1).Date.AddHours(6), oShow.ParseXMLTVTime("@DAY-1@060000", Nothing))
        ' +1000 is mapped to +10:00 by the config's timezonemapping.
        Assert.Equal(New DateTimeOffset(2030, 1, 2, 20, 0, 0, TimeSpan.FromHours(10)).LocalDateTime, oShow.ParseXMLTVTime("20300102200000 +1000", Nothing))
        ' DatesNotFound is shared by every test, so it is saved here and put back in Finally even
        ' when an assertion fails.
        Dim sBefore As String = DatesNotFound
        Try
            Dim dDefault As New Date(2001, 1, 1)
            ' A date written with dashes is not read, so the supplied default comes back
            ' unchanged. The text is appended to DatesNotFound after a Chr(233) separator, with
            ' its zone already rewritten to +10:00.
            Assert.Equal(dDefault, oShow.ParseXMLTVTime("2030-01-02 +1000", dDefault))
            Assert.EndsWith(Chr(233) & "2030-01-02 +10:00", DatesNotFound)
        Finally
            DatesNotFound = sBefore
        End Try
    End Sub

    <Fact>
    Public Sub ListingNodesSkipUnknownChannelsOnceAndSplitCategories()
        ' ChannelsNotFound and oCategories are shared state, and both are restored in Finally; the
        ' clone is a shallow copy that is only used to re-add the saved entries.
        Dim sBefore As String = ChannelsNotFound
        Dim oSaved As SortedList = CType(oCategories.Clone(), SortedList)
        Try
            ChannelsNotFound = "bbc1"
            ' Starting from "bbc1", the unknown channel "bbc" is added once although two
            ' programmes name it. Because "bbc" is a prefix of "bbc1" yet is still added, the
            ' duplicate check compares whole entries.
            Assert.False(New TVShow().LoadFromXMLTVNode(Node("<programme start=""20300101000000"" channel=""bbc""/>")))
            Assert.False(New TVShow().LoadFromXMLTVNode(Node("<programme start=""20300101000000"" channel=""bbc""/>")))
            Assert.Equal("bbc1" & Chr(233) & "bbc", ChannelsNotFound)
            ' A channel element is not a programme, so nothing is loaded from it.
            Assert.False(New TVShow().LoadFromXMLTVNode(Node("<channel id=""one.test""/>")))
            Dim oShow As New TVShow
            Assert.True(oShow.LoadFromXMLTVNode(Node("<programme start=""20300101233000"" stop=""20300102003000"" channel=""two.test""><title>Late</title><category>TV Sport/Motor racing//Cricket/</category></programme>")))
            ' The expected key reads as "s", then the start as ddMMyyyyHHmmss (01012030233000),
            ' then 7, which is the MapChannel value the channel-chain test expects for two.test.
            Assert.Equal("s010120302330007", oShow.Key)
            ' The show runs past midnight: 23:30 to 00:30 the next day is 60 minutes, and
            ' StartMinute is 23 * 60 + 30 = 1410.
            Assert.Equal(60, oShow.Duration)
            Assert.Equal(1410, oShow.StartMinute)
            ' The category text is split on "/" and the empty pieces from "//" and the trailing
            ' "/" are dropped. Each key is upper case with underscores for spaces, and each shown
            ' name gets capital initials ("Motor racing" becomes "Motor Racing") while "TV Sport"
            ' keeps its capitals.
            Assert.Equal("Motor Racing", oCategories("MOTOR_RACING"))
            Assert.Equal("TV Sport", oCategories("TV_SPORT"))
            Assert.Equal("Cricket", oCategories("CRICKET"))
            Assert.False(oCategories.ContainsKey(""))
            ' A key loaded twice keeps the first listing.
            Assert.Equal(Titles(0), Guide.ShowOn(0, BaseHour.AddMinutes(1)).Title)
        Finally
            ChannelsNotFound = sBefore
            oCategories.Clear()
            For Each k As String In oSaved.Keys
                oCategories.Add(k, oSaved(k))
            Next
        End Try
    End Sub

    <Fact>
    Public Sub InitChannelsClampsTheDaysAndChainsTheChannelsInFileOrder()
        Try
            File.WriteAllText("EPGConfig.xml", Config(Sub(d)
                                                          CType(d.SelectSingleNode("//xmldata"), XmlElement).SetAttribute("start", "2")
                                                          CType(d.SelectSingleNode("//xmldata"), XmlElement).SetAttribute("end", "0")
                                                      End Sub))
            Ui(Sub() InitChannels())
            ' Both iMinDays and iMaxDays come out as 2, so the end day is raised to the start day
            ' rather than the range being swapped or emptied.
            Assert.Equal(2, iMinDays)
            Assert.Equal(2, iMaxDays)
            ' Channels are chained in file order: one.test comes first, three.test last, and
            ' two.test sits between them with Index 1.
            Assert.Equal("one.test", sFirstChannel)
            Assert.Equal("three.test", sFinalChannel)
            Dim oTwo As TVChannel = CType(oChannels("two.test"), TVChannel)
            Assert.Equal({"one.test", "three.test", "1", "7"}, {oTwo.PreviousChannel, oTwo.NextChannel, oTwo.Index.ToString(), oTwo.MapChannel.ToString()})
        Finally
            ' Reload is placed in Finally so it runs even when an assertion here fails.
            Reload()
        End Try
    End Sub

    <Fact>
    Public Sub GetShowOnFindsTheShowInRangeTheNextAndThePrevious()
        Dim dNoon As Date = BaseHour.AddHours(12)
        ' InRange picks the show whose span contains the time, and noon plus 59 minutes still
        ' falls in the show that starts at noon. GetShowOn returns a key into oShows, not the show
        ' itself.
        Assert.Equal(dNoon, CType(oShows(GetShowOn("one.test", dNoon.AddMinutes(59), epgDraw.SearchCompare.InRange)), TVShow).StartTime)
        ' Next may be the show still running; previous starts strictly before.
        Assert.Equal(dNoon, CType(oShows(GetShowOn("one.test", dNoon.AddMinutes(59), epgDraw.SearchCompare.dNext)), TVShow).StartTime)
        ' From exactly noon, dPrevious skips the noon show and gives the one that starts an hour
        ' earlier.
        Assert.Equal(dNoon.AddHours(-1), CType(oShows(GetShowOn("one.test", dNoon, epgDraw.SearchCompare.dPrevious)), TVShow).StartTime)
        ' No show covers a time three days before BaseHour, and an unknown channel id also gives
        ' Nothing.
        Assert.Null(GetShowOn("one.test", BaseHour.AddDays(-3), epgDraw.SearchCompare.InRange))
        Assert.Null(GetShowOn("nowhere", dNoon, epgDraw.SearchCompare.dNext))
    End Sub

    <Fact>
    Public Sub ChannelNeighboursWrapAtTheEnds()
        Assert.Equal("two.test", epgDraw.GetNextChannel("one.test"))
        Assert.Equal("one.test", epgDraw.GetNextChannel("three.test"))
        Assert.Equal("three.test", epgDraw.GetPreviousChannel("one.test"))
        ' An unknown id wraps to the first channel for next, and an empty id wraps to the last
        ' channel for previous.
        Assert.Equal("one.test", epgDraw.GetNextChannel("unknown"))
        Assert.Equal("three.test", epgDraw.GetPreviousChannel(""))
    End Sub

    <Fact>
    Public Sub SearchesMatchKeywordsFieldsExactTextCategoriesAndMarks()
        ' 3 * 48 / 4 is worked out as the Double 36.0 and then narrowed to the Integer 36.
        Dim iPerTitle As Integer = 3 * 48 / 4
        ' Surrounding spaces are ignored, so " cooking " counts the same as "cooking".
        Assert.Equal(iPerTitle, SearchShows(" cooking "))
        Assert.Equal(0, SearchShows("soups"))
        ' Fields are joined with spaces, so a match can run from title into description.
        Assert.Equal(iPerTitle, SearchShows("soups", False, False, False, True, False))
        Assert.Equal(1, SearchShows("night drama night number 6", True, True, False, False, False))
        ' With every field flag off nothing is searched, so even a title word finds no show.
        Assert.Equal(0, SearchShows("cooking", False, False, False, False, False))
        Assert.Equal(iPerTitle, SearchShows("motor sport", True, False, False, False, True))
        ' With the first and last flags set, "motor sport" finds a title's worth of shows while
        ' "motor" alone finds none, so part of the text is not enough in this mode.
        Assert.Equal(0, SearchShows("motor", True, False, False, False, True))
        ' Each keyword is searched and the counts add up: "cookery" and "racing" give 36 each and
        ' the blank keyword adds none. srKeyword still keeps all three keywords joined by ", ".
        Assert.Equal(iPerTitle * 2, SearchShows(New String() {"cookery", " ", "racing"}))
        Assert.Equal("cookery,  , racing", srKeyword)
        Dim sFavorites As String = ssControl.sFavorites
        Dim sReminders As String = ssControl.sReminders
        Try
            ' Favourites and reminders are semicolon-delimited lists. A favourite names a title,
            ' so every screening of Drama Night counts, while a reminder names one show key and
            ' yields one result.
            ssControl.sFavorites = ";Drama Night;"
            ' olSearchResults still holds the keyword search's results at this point, so Keys(0)
            ' is a real show key.
            ssControl.sReminders = ";" & olSearchResults.Keys(0) & ";"
            Assert.Equal(iPerTitle, SearchShows(SearchResultsMode.Favorites))
            Assert.Equal(1, SearchShows(SearchResultsMode.Reminders))
            Assert.Equal(0, SearchShows(SearchResultsMode.OtherEpisodes))
            Assert.Equal(0, srResults)
        Finally
            ssControl.sFavorites = sFavorites
            ssControl.sReminders = sReminders
        End Try
        ' A title may hold any letter, é too: one show gives one result line.
        Dim oCafe As New TVShow With {.Key = "s999", .Title = "Caf" & ChrW(233) & " Night", .StartTime = BaseHour}
        ' The extra show is removed in Finally so that the shared oShows keeps its usual count.
        oShows.Add(oCafe.Key, oCafe)
        Try
            Assert.Equal(1, SearchShows("caf" & ChrW(233)))
            Assert.Equal({"s999"}, olSearchResults.Keys)
            Assert.Equal(1, srResults)
        Finally
            oShows.Remove(oCafe.Key)
        End Try
    End Sub

    <Fact>
    Public Sub ResultListMovesStayInsideTheListAndItsWindow()
        Dim oList As New GDIList With {.MaxItems = 3}
        ' An empty list has no current item (-1), and MoveEnd on it lands on 0.
        oList.InitList({}, {})
        Assert.Equal(-1, oList.CurrentItem)
        oList.MoveEnd()
        Assert.Equal(0, oList.CurrentItem)
        oList.InitList({"a", "b", "c", "d", "e"}, {"A", "B", "C", "D", "E"})
        oList.MoveUp()
        Assert.Equal(0, oList.CurrentItem)
        ' With three rows visible, PageDown from item 0 goes to item 3 and moves the window to
        ' start at 1, so item 3 is its last row.
        oList.MovePageDown()
        Assert.Equal({3, 1}, {oList.CurrentItem, oList.BaseItem})
        ' A second PageDown stops at the last item, "e" at index 4.
        oList.MovePageDown()
        Assert.Equal("e", oList.GetCurrentKey())
        ' MoveDown at the end stays on 4, and the window starts at 2 so that items 2 to 4 fill its
        ' three rows.
        oList.MoveDown()
        Assert.Equal({4, 2}, {oList.CurrentItem, oList.BaseItem})
        oList.MovePageUp()
        oList.MovePageUp()
        Assert.Equal({0, 0}, {oList.CurrentItem, oList.BaseItem})
        oList.CheckedList = True
        oList.InitList({"a"}, {"A"})
        ' In a checked list, CheckUncheckItem toggles the current item's Selected flag.
        oList.CheckUncheckItem()
        Assert.True(oList.Selected(0))
    End Sub

    <Fact>
    Public Sub RegionsFollowTheirAnchors()
        ' The expected rectangles imply a base area 200 narrower and 100 shorter than rNew, which
        ' is 800 by 538.
        Dim rNew As New Rectangle(0, 0, 1000, 638)
        ' With no anchor arguments the region grows with the area, gaining 200 in width and 100 in
        ' height.
        Assert.Equal(New Rectangle(10, 400, 980 - 200, 200), New ScalableRectangle(New Rectangle(10, 400, 580, 100)).GetNewRect(rNew))
        ' Arguments run top, bottom, left, right. Anchored bottom and left, the region keeps its
        ' size and moves down the full 100.
        Assert.Equal(New Rectangle(10, 500, 580, 100), New ScalableRectangle(New Rectangle(10, 400, 580, 100), False, True, True, False).GetNewRect(rNew))
        ' Anchored top and right, it moves right the full 200.
        Assert.Equal(New Rectangle(410, 400, 380, 100), New ScalableRectangle(New Rectangle(210, 400, 380, 100), True, False, False, True).GetNewRect(rNew))
        ' With no anchor set it keeps its size and moves by half the growth, 100 across and 50
        ' down, which keeps it centred.
        Assert.Equal(New Rectangle(310, 450, 380, 100), New ScalableRectangle(New Rectangle(210, 400, 380, 100), False, False, False, False).GetNewRect(rNew))
        ' From config: no anchors attribute stretches sideways and centres vertically.
        Assert.Equal(New Rectangle(5, 60, 990, 30), New ScalableRectangle(Node("<region x=""5"" y=""10"" width=""790"" height=""30""/>")).GetNewRect(rNew))
    End Sub

    <Fact>
    Public Sub SkinBoxRepaintsItsBackgroundAfterAResizeOrNewSlices()
        ' OnPaint is protected on Control, so reflection is used to paint the box into a bitmap
        ' without showing it.
        Dim onPaint As Reflection.MethodInfo = GetType(Control).GetMethod("OnPaint", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Using oMaster As New Bitmap(40, 200), oBox As New SkinBoxControl With {.Size = New Size(40, 40), .PartHeight = 40, .ShiftColors = True}
            Using g As Graphics = Graphics.FromImage(oMaster)
                g.Clear(Color.White)
            End Using
            oBox.MasterImage = oMaster
            Dim Paint As Func(Of Bitmap) = Function()
                                               Dim b As New Bitmap(oBox.Width, oBox.Height)
                                               Using g As Graphics = Graphics.FromImage(b)
                                                   onPaint.Invoke(oBox, New Object() {New PaintEventArgs(g, oBox.ClientRectangle)})
                                               End Using
                                               Return b
                                           End Function
            Paint()
            oBox.Size = New Size(100, 100)
            ' The first paint was at 40 by 40, so pixel (90, 90) being opaque shows that the
            ' background was drawn again at 100 by 100.
            Assert.Equal(255, CInt(Paint().GetPixel(90, 90).A))
            ' DrawExternal cuts the slices again for the new shift; the next paint shows them.
            oBox.RedShift = 0
            ' The throwaway bitmap only supplies a Graphics for DrawExternal; what matters is the
            ' effect on the box.
            Using b As New Bitmap(10, 10)
                Dim g As Graphics = Graphics.FromImage(b)
                oBox.DrawExternal(g, 10, 10)
                g.Dispose()
            End Using
            ' The master is all white, and the expected pixel is white with its red channel at 0,
            ' which matches RedShift = 0.
            Assert.Equal(Color.FromArgb(255, 0, 255, 255), Paint().GetPixel(50, 50))
        End Using
    End Sub

    <Fact>
    Public Sub HexColoursLoseEveryMarkerAndRejectOtherText()
        ' The "#" is removed and the rest is read as hex: FF8000 is 16744448.
        Assert.Equal(16744448, GDIUtils.HexToInt("#FF8000"))
        ' A "0x" marker is removed as well, leaving 10, which is 16.
        Assert.Equal(16, GDIUtils.HexToInt("0x10"))
        ' Eight F digits fill all 32 bits, which as a signed Integer is -1.
        Assert.Equal(-1, GDIUtils.HexToInt("FFFFFFFF"))
        ' Only the marker is given, so no digits are left and the result is 0.
        Assert.Equal(0, GDIUtils.HexToInt("#"))
        Assert.Throws(Of FormatException)(Function() GDIUtils.HexToInt("#GG0000"))
    End Sub

    <Fact>
    Public Sub SiteScraperCutsTextBetweenMarkers()
        Dim oSS As New SiteScraper
        ' The end marker is the first "]" after the start marker, so the later "]" in " more]" is
        ' never reached.
        Assert.Equal("s123", oSS.GetStringBetweenSimple("desc [EPG:s123] more]", "[EPG:", "]"))
        Assert.Equal("", oSS.GetStringBetweenSimple("no tag", "[EPG:", "]"))
        Assert.Equal("", oSS.GetStringBetweenSimple("empty [EPG:] tag]", "[EPG:", "]"))
        ' With no end marker, the rest of the text after the start marker is returned.
        Assert.Equal("rest", oSS.GetStringBetweenSimple("a<b>rest", "<b>", "</b>"))
        ' The search for "<i>" starts after the "<ul>" anchor, so the earlier "<i>1</i>" is
        ' skipped.
        Assert.Equal("2", oSS.GetStringBetween("<i>1</i><ul><i>2</i>", "<ul>", "<i>", "</i>"))
        ' The array leads with a Nothing entry, and items are taken only between "<ul>" and
        ' "</ul>". An item without its end tag stops at the next "<li>" or at "</ul>", and "d"
        ' after "</ul>" is left out.
        Assert.Equal({Nothing, "a", "b", "c"}, oSS.GetStringsBetween("x<ul><li>a</li><li>b<li>c</ul><li>d", "<ul>", "</ul>", "<li>", "</li>"))
        ' With no match, the array holds only the leading Nothing.
        Assert.Equal({CType(Nothing, String)}, oSS.GetStringsBetween("none", "<ul>", "</ul>", "<li>", "</li>"))
    End Sub

    <Fact>
    Public Sub FontSettingsLoadPresetsRegionsColoursAndFontsFromConfig()
        Dim oDoc As New XmlDocument
        oDoc.LoadXml("<c><font id=""default"" family=""Tahoma"" size=""12"" bold=""false"" color=""#112233"" shadowsize=""0""/><font id=""title"" size=""30""/><font id=""x""/>" &
                     "<preset id=""channelheight"" value=""50""/><preset id=""timeslot_minutes"" value=""x""/><skin id=""solidform"" value=""TRUE""/>" &
                     "<region id=""main_title"" x=""1"" y=""2"" width=""3"" height=""4"" anchors=""top""/><color id=""main_back"" value=""#00FF0000""/></c>")
        Dim oUser As New UserFontSettings
        oUser.LoadFromEPGConfig(oDoc)
        ' channelheight 50 is taken, but the unreadable timeslot_minutes value "x" leaves 30 in
        ' place.
        Assert.Equal(50, oUser.epgChannelHeight)
        Assert.Equal(30, oUser.epgTimeslotMinutes)
        ' "TRUE" in capitals is read as True.
        Assert.True(oUser.epgSkinSolid)
        Assert.Equal(New Rectangle(1, 2, 3, 4), oUser.rgMain_Title.OrigBounds)
        ' anchors="top" sets only AnchorTop.
        Assert.Equal({True, False, False, False}, {oUser.rgMain_Title.AnchorTop, oUser.rgMain_Title.AnchorBottom, oUser.rgMain_Title.AnchorLeft, oUser.rgMain_Title.AnchorRight})
        ' The 00 alpha in "#00FF0000" does not make the colour clear; it comes out as opaque red.
        Assert.Equal(Color.FromArgb(255, 255, 0, 0), oUser.main_Back)
        ' main_back_selected is not in the config, so it keeps opaque white.
        Assert.Equal(Color.FromArgb(255, 255, 255, 255), oUser.main_Back_Selected)
        ' The title entry sets only its size. Bold, colour and shadow come from the default entry,
        ' whose shadowsize of 0 turns the shadow off.
        Assert.Equal(30, oUser.title.CoreFont.Size)
        Assert.False(oUser.title.CoreFont.Bold)
        Assert.Equal(Color.FromArgb(255, &H11, &H22, &H33), oUser.title.ForeColor)
        Assert.False(oUser.title.DoShadow)
        ' No entry names line1, so it keeps size 24.
        Assert.Equal(24, oUser.line1.CoreFont.Size)
    End Sub
End Class
