''' <summary>
''' Holds the guide's shared state: the parsed config, the channel and show lists, the current
''' display and search state, and the routines that fill and query them. InitializeEPG drives
''' startup and reload: it clears the lists, calls InitChannels to read EPGConfig.xml into
''' oChannels, oTZ and the data settings, starts ssControl, calls LoadData for each day offset from
''' iMinDays to iMaxDays to fill oShows, then picks the current channel, logging each stage to
''' ParsingDebug.txt. The SearchShows overloads scan oShows and hand matching keys and numbered
''' display lines to olSearchResults, recording the query in srKeyword, srMode and srResults.
''' InitChannels must run before LoadData, because LoadData builds its paths from the epgPath,
''' SrcFile and day range that InitChannels sets.
''' </summary>
Module EPGUtils

#Region "Global Variables"
    ''' <summary>
    ''' Replaced each time LoadData parses a day, so it holds only the most recently loaded guide
    ''' document.
    ''' </summary>
    Public myXML As Xml.XmlDocument
    Public frmMain As Form1
    Public oDlgErr_Back As SkinBoxControl.SkinBox
    Public oDlgErr_Hdr As SkinBoxControl.SkinBox
    Public oDlgOk_Back As SkinBoxControl.SkinBox
    Public oDlgOk_Hdr As SkinBoxControl.SkinBox
    Public oDlgQuestion_Back As SkinBoxControl.SkinBox
    Public oDlgQuestion_Hdr As SkinBoxControl.SkinBox
    ''' <summary>
    ''' Kept after InitChannels so the whole parsed config can be handed to the scheduling and font
    ''' setting loaders.
    ''' </summary>
    Public oChDoc As Xml.XmlDocument
    Private frmME As frmSplash
    Public versionMinor As Long = 85
    Public versionMajor As Long = 0
    ''' <summary>
    ''' Built once when the module initialises, e.g. "v0.85"; changing versionMinor later does not
    ''' update it.
    ''' </summary>
    Public VersionString As String = String.Format("v{0}.{1}", versionMajor, versionMinor)
    Public VersionDate As String = "14-JUL-2003"
    Public oUFS As New UserFontSettings

    ' collection of all show objects and channel objects
    Public oShows As New SortedList
    ''' <summary>
    ''' Both lists are SortedLists: oShows keyed by show Key, oChannels by epgkey. GetByIndex
    ''' therefore walks them in key order, not config or time order, which is why TVChannel carries
    ''' its own Index.
    ''' </summary>
    Public oChannels As New SortedList

    ''' <summary>
    ''' These are day offsets from today, used as inclusive loop bounds in InitializeEPG;
    ''' InitChannels overwrites both from the xmldata start and end attributes.
    ''' </summary>
    Public iMinDays As Integer = -1         ' default read days - start one day behind to cater for non-24 hr timezones
    Public iMaxDays As Integer = 5          ' default read days - end 4 days ahead to get complete week in one PST Day

    ' settings variables
    Public epgPath As String = "guidestore\"
    ''' <summary>
    ''' Maps a source timezone string to a destination one, filled from timezonemapping nodes; a
    ''' repeated src makes SortedList.Add throw, which InitChannels treats as a fatal config error.
    ''' </summary>
    Public oTZ As New SortedList
    ''' <summary>
    ''' True reads each day from a local file; False fetches it through oSS.RetrieveURL.
    ''' </summary>
    Public SrcFile As Boolean = True
    Public XMLFormat As String = "EPGXML"
    ''' <summary>
    ''' Semicolon-delimited list of paths already loaded; it starts as ";" so that a lookup of
    ''' ";path;" also works for the first entry.
    ''' </summary>
    Public FilesLoaded As String = ";"

    ' add more missing channels variables
    Public ChannelsNotFound As String = ""

    ' any other error logging
    Public DatesNotFound As String = ""

    Public oSS As New SiteScraper
    Public oXML As New XMLUtils
    Public bInit As Boolean = False
    ' next block are used for channel padding in the epg control
    Public sFirstChannel As String = ""
    ''' <summary>
    ''' Hold the first and last channel keys in config order, which can differ from the sorted order
    ''' of oChannels.
    ''' </summary>
    Public sFinalChannel As String = ""
    Public oCategories As New SortedList
#End Region

#Region "Date Variables"
    ''' <summary>
    ''' Evaluated once, to the date when the module is first used, and not refreshed after midnight.
    ''' </summary>
    Public BaseDate As Date = Now.Date
    Public BaseDay As Integer = 0
#End Region

#Region "Timing Variables"
    Public BaseMinute As Integer = 900
    Public BaseChannel As Integer = 0
#End Region

#Region "Display Modes"
    Public Enum OverlaySize
        Small = 0
        Medium = 1
        Large = 2
        Hidden = 3
    End Enum
    Public Enum DisplayMode
        Browse = 0
        ShowingNow = 1
        ShowingNext = 2
        Overlay = 3
        SearchResults = 4
        ChannelBrowser = 5
    End Enum
    Public CurrentShow As String = ""
    Public OriginalChannel As String = ""
    Public CurrentChannel As String = ""
    Public CurrentDisplayMode As DisplayMode = DisplayMode.Overlay
    Public CurrentOverlaySize As OverlaySize = OverlaySize.Small
#End Region

#Region "GUI Styles"
    ''' <summary>
    ''' VB array bounds are inclusive, so oCPanel has 11 slots (0 to 10) and oIPanel has 2.
    ''' </summary>
    Public oCPanel(10) As SkinBoxControl.SkinBox
    Public oIPanel(1) As SkinBoxControl.SkinBox
#End Region

#Region "Initialisation Routines"
    ' Get the key from a mapped channel index
    ' i.e. index 2 -> nine1322ch

    Public Function GetMappedChannelKey(ByVal iMapChannel As Integer) As String
        ' Linear scan for the first channel whose MapChannel (the sschannel attribute) equals the
        ' number, returning "" when none does. Because oChannels is sorted by key, if two channels
        ' share a number the one with the lower key wins. InitializeEPG uses this to turn the
        ' current tuner channel number into a guide key.
        Dim oChan As TVChannel
        Dim i As Integer
        For i = 0 To oChannels.Count - 1
            oChan = oChannels.GetByIndex(i)
            If oChan.MapChannel = iMapChannel Then Return oChan.Key
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Matches on Index, the channel's position among the config's channel nodes, since GetByIndex
    ''' on oChannels follows key order instead; returns Nothing for an index no channel has.
    ''' </summary>
    Public Function GetChannelByIndex(ByVal iIndex As Integer) As TVChannel
        Dim oChan As TVChannel
        Dim i As Integer
        For i = 0 To oChannels.Count - 1
            oChan = oChannels.GetByIndex(i)
            If oChan.Index = iIndex Then Return oChan
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Rebuilds the data settings, the channel list with its previous/next links and the timezone
    ''' map from EPGConfig.xml in the working directory, then passes the document on to ssControl
    ''' and oUFS. Any exception, such as a missing file, malformed XML, or a duplicate epgkey or
    ''' src, shows a message and ends the program with End, so this never returns after a partial
    ''' failure.
    ''' </summary>
    Public Sub InitChannels()
        Dim i As Integer
        Dim oChNode As Xml.XmlNode
        Dim cNodes As Xml.XmlNodeList
        Dim strPrevious As String
        Dim lMaxDay As Integer
        Dim oChan As TVChannel
        Dim strToT As String
        Dim strFromT As String

        Try
            ' Resetting FilesLoaded lets LoadData read every day again after a reload; the search
            ' list is emptied because its keys may no longer exist.
            FilesLoaded = ";"
            olSearchResults.InitList(New String() {}, New String() {})

            ' open the actual config file
            oChDoc = New Xml.XmlDocument
            ' With no resolver, Load does not fetch external DTDs or entities referenced by the
            ' config.
            oChDoc.XmlResolver = Nothing
            oChDoc.PreserveWhitespace = True
            oChDoc.Load("EPGConfig.xml")

            ' initialise channels
            cNodes = oChDoc.SelectNodes("//channel")

            ' initialise xml data
            strPrevious = ""
            ' Missing attributes fall back to the defaults given here, so an xmldata element
            ' without a path attribute sets epgPath to "" rather than keeping the default folder.
            If oChDoc.SelectNodes("//xmldata").Count > 0 Then
                oChNode = oChDoc.SelectSingleNode("//xmldata")
                If (Not (oChNode Is Nothing)) Then
                    epgPath = oXML.GetAttr(oChNode, "path", "")
                    XMLFormat = oXML.GetAttr(oChNode, "format", "")
                    SrcFile = (oXML.GetAttr(oChNode, "type", "") = "file")
                    iMinDays = oXML.GetAttrLong(oChNode, "start", -1)
                    lMaxDay = oXML.GetAttrLong(oChNode, "end", 5)
                    ' The end offset is clamped so it is never below the start: start=2, end=0
                    ' gives iMinDays=2 and iMaxDays=2, so exactly one day loads.
                    If lMaxDay >= iMinDays Then
                        iMaxDays = lMaxDay
                    Else
                        iMaxDays = iMinDays
                    End If
                End If
            End If

            ' initialise channels
            oChannels.Clear()
            ' Index records each channel's position in the config; keys must be unique, and a
            ' single empty epgkey is accepted.
            If cNodes.Count > 0 Then
                For i = 0 To cNodes.Count - 1
                    oChNode = cNodes.Item(i)
                    ' create a new channel
                    oChan = New TVChannel
                    oChan.Index = i
                    oChan.Key = oXML.GetAttr(oChNode, "epgkey", "")
                    oChan.MapChannel = oXML.GetAttrLong(oChNode, "sschannel", -1)
                    oChan.Title = oXML.GetAttr(oChNode, "shorttitle", "")
                    oChan.LongTitle = oXML.GetAttr(oChNode, "longtitle", "")

                    ' Add it to the channel list
                    oChannels.Add(oChan.Key, oChan)
                    ' Builds a doubly linked chain by key in config order: each channel stores the
                    ' previous key and is stored as that channel's NextChannel. The first channel
                    ' gets PreviousChannel "", and this loop never sets the last channel's
                    ' NextChannel.
                    oChan.PreviousChannel = strPrevious
                    If Not strPrevious = "" And oChannels.Contains(strPrevious) Then
                        Try
                            Dim pChan As TVChannel = oChannels.Item(strPrevious)
                            pChan.NextChannel = oChan.Key
                        Catch
                        End Try
                    End If
                    strPrevious = oChan.Key
                    ' Only the first iteration sets sFirstChannel, while every iteration
                    ' overwrites sFinalChannel, so it ends on the last node.
                    If i = 0 Then
                        sFirstChannel = strPrevious
                    End If
                    sFinalChannel = strPrevious
                Next
            End If

            ' load timezonemapping
            cNodes = Nothing
            cNodes = oChDoc.SelectNodes("//timezonemapping")
            oTZ.Clear()
            If cNodes.Count > 0 Then
                For i = 0 To cNodes.Count - 1
                    oChNode = cNodes.Item(i)
                    strFromT = oXML.GetAttr(oChNode, "src", "")
                    strToT = oXML.GetAttr(oChNode, "dest", "")
                    ' Mappings without a src are skipped; an empty dest is still stored.
                    If Not (strFromT = "") Then oTZ.Add(strFromT, strToT)
                Next
            End If

            ' attempt to load any ss scheduling settings
            ssControl.GetSchedulingSettings(oChDoc.DocumentElement)

            ' and element for User Font Settings
            oUFS.LoadFromEPGConfig(oChDoc)

        Catch ex As Exception
            ' handle the loading failed error
            MsgBox("No Channels XML File Found - Or Errors Exist " & vbCrLf & ex.Message, MsgBoxStyle.Critical + MsgBoxStyle.OKOnly)
            End
        End Try
    End Sub

    ''' <summary>
    ''' Loads one day's guide into oShows, where iDay is an offset from now. Each resolved path is
    ''' read at most once until InitChannels resets FilesLoaded. A missing file or empty data leaves
    ''' oShows unchanged. Nodes that fail to load are skipped, and a show whose key is already
    ''' present is dropped, so the first copy loaded wins.
    ''' </summary>
    Public Sub LoadData(ByVal iDay As Integer)
        Dim strFilePath As String = ""
        Dim strGuideData As String = ""
        Dim sr As System.IO.StreamReader
        Dim xNodes As Xml.XmlNodeList
        Dim i As Integer
        Dim oShow As TVShow
        Dim oXMLNode As Xml.XmlNode

        ' this routine reads in and parses a days worth of data, then loads it into the show list
        If SrcFile Then
            ' epgPath is a String.Format pattern with the day's date as {0}. A hypothetical
            ' pattern such as "guide{0:yyyyMMdd}.xml" with iDay=1 names tomorrow's file. A pattern
            ' without {0}, like the default, resolves to the same path for every day, so only the
            ' first day reads it.
            strFilePath = String.Format(epgPath, Now.AddDays(iDay))
        Else
            strFilePath = String.Format(epgPath, Now.AddDays(iDay))
        End If
        ' InStr returns 0 when the path is absent. The path is recorded before reading, so a
        ' missing file or failed fetch is also marked and not retried until the next InitChannels.
        If Not InStr(FilesLoaded, ";" & strFilePath & ";") = 0 Then Exit Sub
        FilesLoaded = FilesLoaded & ";" & strFilePath & ";"
        If SrcFile Then
            If System.IO.File.Exists(strFilePath) Then
                sr = New System.IO.StreamReader(System.IO.File.OpenRead(strFilePath))
                strGuideData = sr.ReadToEnd()
                sr.Close()
            Else
                strGuideData = ""
            End If
        Else
            oSS.RetrieveURL(strFilePath, strGuideData)
        End If

        If Not strGuideData = "" Then
            myXML = New Xml.XmlDocument
            myXML.XmlResolver = Nothing
            ' LoadXml throws on malformed data and nothing here catches it; under InitializeEPG
            ' the inner Catch logs it and the remaining days are not loaded.
            myXML.LoadXml(strGuideData)

            ' cycle through the xml document and store the infos
            SetLoadingText("PROCESSING SHOWS FOR " & Today.AddDays(iDay).ToString("d/MMM"))
            xNodes = myXML.SelectNodes("//programme")      ' select all of the programme nodes
            If xNodes.Count > 0 Then
                For i = 0 To xNodes.Count - 1
                    oShow = New TVShow
                    With oShow
                        oXMLNode = xNodes.Item(i)
                        If .LoadFromXMLTVNode(oXMLNode) Then
                            .NextShow = ""
                            .PreviousShow = ""
                            ' Scheduled entries in sSSEvents are keys with an "s" prefix, so a key
                            ' without one gets it added: key "123" and key "s123" both look for
                            ' ";s123;". Favourites match on title, reminders on key, all in
                            ' semicolon-delimited lists.
                            .Scheduled = InStr(ssControl.sSSEvents, ";" & IIf(.Key.StartsWith("s"), "", "s") & .Key & ";") > 0
                            .Favorite = InStr(ssControl.sFavorites, ";" & .Title & ";") > 0
                            .Reminder = InStr(ssControl.sReminders, ";" & .Key & ";") > 0
                            Try
                                ' A duplicate key makes Add throw; the exception is swallowed so
                                ' the earlier show stays.
                                oShows.Add(.Key, oShow)
                            Catch
                            End Try
                        End If
                    End With
                Next
            End If
        End If

        ' reset any existing current show
        CurrentShow = ""
    End Sub
#End Region

#Region "Search Shows"
    Public Enum SearchResultsMode
        Search = 0
        Scheduled = 1
        Reminders = 2
        Favorites = 3
        OtherEpisodes = 4
        BrowseByCategory = 5
    End Enum
    ''' <summary>
    ''' Fed two parallel arrays, result keys and display lines, by every search routine below and
    ''' emptied by InitChannels.
    ''' </summary>
    Public olSearchResults As New GDIList
    Public srSearched As Boolean = False
    ''' <summary>
    ''' -1 until the first search; afterwards the number of listed items, or 0 when nothing matched.
    ''' </summary>
    Public srResults As Integer = -1
    Public srKeyword As String = "<searchtext>"
    Public srCatList As String = "<none>"
    Public srMode As SearchResultsMode = SearchResultsMode.Search

    ''' <summary>
    ''' A show matches when any non-blank entry of CategoryList, trimmed and upper-cased, is a
    ''' substring of its upper-cased category: {"news"} matches "Local News". Shows with a blank
    ''' category never match. Results are numbered in oShows key order. srMode is not set here, so
    ''' it keeps the value from the previous call.
    ''' </summary>
    Public Function SearchShows(ByVal CategoryList() As String) As Integer
        Dim i As Integer
        Dim j As Integer
        Dim s As TVShow
        Dim sKeys As String = ""
        Dim sLines As String = ""
        Dim bInclude As Boolean
        Dim strShowCategory As String
        Dim strListCategory As String
        Dim strTitle As String

        ' this function perfoms a search for the supplied categories, then adds all of the results to the olSearchResults object for display
        If oShows.Count < 0 Then Return Nothing

        ' initialise some local variables
        Dim iResults As Integer = 0
        srKeyword = Join(CategoryList, ", ")
        For i = 0 To oShows.Count - 1
            bInclude = False
            s = oShows.GetByIndex(i)
            strShowCategory = s.Category.ToUpper.Trim
            If Not strShowCategory = "" Then
                For j = 0 To CategoryList.Length - 1
                    strListCategory = CategoryList(j).Trim.ToUpper
                    If (Not strListCategory = "") Then
                        ' Exit For stops at the first category that matches, so a show is counted
                        ' once however many entries it matches.
                        If InStr(strShowCategory, strListCategory) > 0 Then bInclude = True : Exit For
                    End If
                Next
            End If
            If bInclude Then
                iResults += 1
                ' vbNullChar separates entries; XML text cannot hold it, so no key or title does.
                sKeys = IIf(sKeys = "", "", sKeys & vbNullChar) & s.Key
                ' Builds a line like "3) Tue 08:30PM  - Title"; the format's trailing space plus "
                ' - " gives two spaces, and the day and AM/PM names follow the current culture.
                strTitle = iResults.ToString & ") " & s.StartTime.ToString("ddd hh:mmtt ") & " - " & s.Title
                sLines = IIf(sLines = "", "", sLines & vbNullChar) & strTitle
            End If
        Next

        ' load search results
        olSearchResults.InitList(Split(sKeys, vbNullChar), Split(sLines, vbNullChar))
        srCatList = Join(CategoryList, ", ")
        ' VB Split of "" returns a one-element array holding "", so with no matches the list would
        ' still report one item; checking sLines makes the count 0 in that case.
        srResults = IIf(Not sLines = "", olSearchResults.Items.Length, 0)
        Return iResults
    End Function

    ''' <summary>
    ''' Title-only search: case-insensitive substring match against the trimmed title, setting
    ''' srMode to Search. InStr returns 1 for an empty search string, so a blank keyword lists every
    ''' show whose title is not blank.
    ''' </summary>
    Public Function SearchShows(ByVal srchString As String) As Integer
        Dim i As Integer
        Dim s As TVShow
        Dim sKeys As String = ""
        Dim sLines As String = ""
        Dim strTitle As String
        Dim strTrimmedSearchString As String

        ' this function perfoms a search for the supplied keyword, then adds all of the results to the olSearchResults object for display
        If oShows.Count < 0 Then Return Nothing

        ' initialise some local variables
        Dim iResults As Integer = 0
        strTrimmedSearchString = srchString.ToUpper.Trim
        srKeyword = strTrimmedSearchString
        srMode = SearchResultsMode.Search
        For i = 0 To oShows.Count - 1
            s = oShows.GetByIndex(i)
            strTitle = s.Title.ToUpper.Trim
            If InStr(strTitle, strTrimmedSearchString) > 0 Then
                iResults += 1
                sKeys = IIf(sKeys = "", "", sKeys & vbNullChar) & s.Key
                strTitle = iResults.ToString & ") " & s.StartTime.ToString("ddd hh:mmtt ") & " - " & s.Title
                sLines = IIf(sLines = "", "", sLines & vbNullChar) & strTitle
            End If
        Next

        ' load search results
        olSearchResults.InitList(Split(sKeys, vbNullChar), Split(sLines, vbNullChar))
        srResults = IIf(Not sLines = "", olSearchResults.Items.Length, 0)
        Return iResults
    End Function

    ''' <summary>
    ''' In exact mode a show matches when any selected field, trimmed and upper-cased, equals the
    ''' keyword. Otherwise the selected fields are joined with spaces and searched as one string. A
    ''' match can therefore span fields: title "ABC" and description "DEF" give "ABC DEF", which
    ''' contains "C D". With no field selected, nothing matches in either mode.
    ''' </summary>
    Public Function SearchShows(ByVal srchString As String, ByVal SearchTitle As Boolean, ByVal SearchDesc As Boolean, ByVal SearchActors As Boolean, ByVal searchSubTitle As Boolean, ByVal SearchExact As Boolean) As Integer
        Dim i As Integer
        Dim s As TVShow
        Dim sKeys As String = ""
        Dim sLines As String = ""
        Dim strTitle As String
        Dim strTrimmedSearchString As String
        Dim bInclude As Boolean

        ' this function perfoms a search for the supplied keyword, then adds all of the results to the olSearchResults object for display
        If oShows.Count < 0 Then Return Nothing

        ' initialise some local variables
        Dim iResults As Integer = 0
        strTrimmedSearchString = srchString.ToUpper.Trim
        srKeyword = strTrimmedSearchString
        srMode = SearchResultsMode.Search
        For i = 0 To oShows.Count - 1
            s = oShows.GetByIndex(i)

            ' are we just matching the titles?
            strTitle = s.Title.ToUpper.Trim
            bInclude = False
            If SearchExact Then
                If SearchTitle And strTitle = strTrimmedSearchString Then bInclude = True
                If SearchDesc And s.Description.ToUpper.Trim = strTrimmedSearchString Then bInclude = True
                If searchSubTitle And s.Subtitle.ToUpper.Trim = strTrimmedSearchString Then bInclude = True
                If SearchActors And s.Credits.ToUpper.Trim = strTrimmedSearchString Then bInclude = True
            Else
                ' The title is blanked rather than skipped, so later fields are appended after a
                ' leading space.
                If Not SearchTitle Then strTitle = ""
                If SearchDesc Then strTitle = strTitle & " " & s.Description.ToUpper.Trim
                If searchSubTitle Then strTitle = strTitle & " " & s.Subtitle.ToUpper.Trim
                If SearchActors Then strTitle = strTitle & " " & s.Credits.ToUpper.Trim
                bInclude = InStr(strTitle, strTrimmedSearchString) > 0
            End If

            ' add to results
            If bInclude Then
                iResults += 1
                sKeys = IIf(sKeys = "", "", sKeys & vbNullChar) & s.Key
                strTitle = iResults.ToString & ") " & s.StartTime.ToString("ddd hh:mmtt ") & " - " & s.Title
                sLines = IIf(sLines = "", "", sLines & vbNullChar) & strTitle
            End If
        Next

        ' load search results
        olSearchResults.InitList(Split(sKeys, vbNullChar), Split(sLines, vbNullChar))
        srResults = IIf(Not sLines = "", olSearchResults.Items.Length, 0)
        Return iResults
    End Function

    ''' <summary>
    ''' Lists shows by flag. Scheduled uses the flag set when the day was loaded, while favourites
    ''' and reminders re-check the current ssControl lists, so newly added ones appear without a
    ''' reload. Any other mode includes no show and produces an empty list.
    ''' </summary>
    Public Function SearchShows(ByVal SearchMode As SearchResultsMode) As Integer
        Dim i As Integer
        Dim s As TVShow
        Dim sKeys As String = ""
        Dim sLines As String = ""
        Dim strTitle As String
        Dim bInclude As Boolean

        ' this function collects the scheduled, favorite or reminder shows, then adds all of the results to the olSearchResults object for display
        srMode = SearchMode
        If oShows.Count < 0 Then Return Nothing

        ' initialise some local variables
        Dim iResults As Integer = 0
        For i = 0 To oShows.Count - 1
            s = oShows.GetByIndex(i)
            bInclude = False

            If SearchMode = SearchResultsMode.Scheduled Then
                If s.Scheduled Then bInclude = True
            ElseIf SearchMode = SearchResultsMode.Favorites Then
                If InStr(ssControl.sFavorites, ";" & s.Title & ";") > 0 Then bInclude = True
            ElseIf SearchMode = SearchResultsMode.Reminders Then
                If InStr(ssControl.sReminders, ";" & s.Key & ";") > 0 Then bInclude = True
            End If
            strTitle = s.Title.ToUpper.Trim

            ' add to results
            If bInclude Then
                iResults += 1
                sKeys = IIf(sKeys = "", "", sKeys & vbNullChar) & s.Key
                strTitle = iResults.ToString & ") " & s.StartTime.ToString("ddd hh:mmtt ") & " - " & s.Title
                sLines = IIf(sLines = "", "", sLines & vbNullChar) & strTitle
            End If
        Next

        ' load search results
        olSearchResults.InitList(Split(sKeys, vbNullChar), Split(sLines, vbNullChar))
        srResults = IIf(Not sLines = "", olSearchResults.Items.Length, 0)
        Return iResults
    End Function
#End Region

#Region "Other Utility Routines"
    ''' <summary>
    ''' Finds a show key on one channel relative to dBaseTime. InRange takes the first show, in key
    ''' order, whose start is at or before the time and whose end is after it. dNext and dPrevious
    ''' search a 7-day window and narrow dBound at each match, keeping the earliest FullDateTime
    ''' that has not yet ended, or the latest FullDateTime before the time. With no match the
    ''' returned key is Nothing.
    ''' </summary>
    Public Function GetShowOn(ByVal NewChannelKey As String, ByVal dBaseTime As Date, ByVal sMode As epgDraw.SearchCompare)
        Dim s As TVShow
        Dim i As Integer
        Dim sShowKey As String
        Dim dBound As Date
        If oShows.Count < 0 Then Exit Function
        dBound = dBaseTime
        If sMode = epgDraw.SearchCompare.dNext Then
            dBound = dBound.AddDays(7)
        ElseIf sMode = epgDraw.SearchCompare.dPrevious Then
            dBound = dBound.AddDays(-7)
        End If
        For i = 0 To oShows.Count - 1
            s = oShows.GetByIndex(i)
            If s.ChannelKey = NewChannelKey Then
                If sMode = epgDraw.SearchCompare.InRange Then
                    If (s.EndTime > dBaseTime And s.StartTime <= dBaseTime) Then
                        sShowKey = s.Key
                        Exit For
                    End If
                ElseIf sMode = epgDraw.SearchCompare.dNext Then
                    ' Because a show only has to end at or after the base time, a show already
                    ' running counts. At 20:00, a show from 19:30 to 20:30 beats one starting at
                    ' 20:30, since its FullDateTime shrinks dBound to 19:30 first.
                    If (s.EndTime >= dBaseTime) And (s.FullDateTime < dBound) Then
                        sShowKey = s.Key
                        dBound = s.FullDateTime
                    End If
                ElseIf sMode = epgDraw.SearchCompare.dPrevious Then
                    If (s.FullDateTime > dBound) And (s.FullDateTime < dBaseTime) Then
                        sShowKey = s.Key
                        dBound = s.FullDateTime
                    End If
                End If
            End If
        Next
        Return sShowKey
    End Function

    ''' <summary>
    ''' Shows a modal info dialog, blocks until the user closes it, then disposes the form.
    ''' </summary>
    Public Sub LaunchResultDlg(ByVal strTitle As String, ByVal strMessage As String, ByVal strFooter As String)
        ' launches generic Dlg in info mode
        Dim pDlg As New frmDlg
        pDlg.CurrentDlgMode = frmDlg.DlgMode.dlg_Info
        pDlg.strTitle = strTitle
        pDlg.strMessage = strMessage
        pDlg.strFooter = strFooter
        pDlg.ShowDialog()
        pDlg.Dispose()
        pDlg = Nothing
    End Sub

    ''' <summary>
    ''' Returns False unless the dialog sets bOk; the result is read after the modal dialog closes
    ''' and before the form is disposed.
    ''' </summary>
    Public Function LaunchOKCancelDlg(ByVal strTitle As String, ByVal strMessage As String, ByVal strFooter As String) As Boolean
        ' launches generic Dlg in question mode
        Dim pDlg As New frmDlg
        LaunchOKCancelDlg = False
        pDlg.CurrentDlgMode = frmDlg.DlgMode.dlg_Question
        pDlg.strTitle = strTitle
        pDlg.strMessage = strMessage
        pDlg.strFooter = strFooter
        pDlg.ShowDialog()
        LaunchOKCancelDlg = pDlg.bOk
        pDlg.Dispose()
        pDlg = Nothing
    End Function

    ''' <summary>
    ''' Same modal show-then-dispose sequence as the info dialog, using error mode.
    ''' </summary>
    Public Sub LaunchErrorDlg(ByVal strTitle As String, ByVal strMessage As String, ByVal strFooter As String)
        ' launches generic Dlg in error mode
        Dim pDlg As New frmDlg
        pDlg.CurrentDlgMode = frmDlg.DlgMode.dlg_Error
        pDlg.strTitle = strTitle
        pDlg.strMessage = strMessage
        pDlg.strFooter = strFooter
        pDlg.ShowDialog()
        pDlg.Dispose()
        pDlg = Nothing
    End Sub

#End Region

#Region "Initialisation"
    Public strLoadingText As String = "INITIALIZING"
    ''' <summary>
    ''' Invalidate and Refresh repaint the splash at once, and DoEvents pumps pending messages, so
    ''' the text updates during long synchronous loading. Other queued UI events can also run at
    ''' this point.
    ''' </summary>
    Public Sub SetLoadingText(ByVal strText As String)
        strLoadingText = strText
        frmMySplash.picLoading.Invalidate()
        frmMySplash.Refresh()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Clears and reloads channels, settings and every configured day, appending a progress log;
    ''' bStartup only chooses the log header. Errors inside the inner Try are logged and stop the
    ''' load, but bInit is still set True. Errors before it, such as failing to open the log, show a
    ''' message box and leave bInit unchanged.
    ''' </summary>
    Public Sub InitializeEPG(Optional ByVal bStartup As Boolean = True)

        Dim myDate As Date
        Dim sw As System.IO.StreamWriter
        Dim parseStrings() As String
        Dim newEPGKey As String
        Dim i As Integer
        Dim ic As Integer
        Dim newError As System.Exception
        Dim MessageArray() As String

        ' main startup routine loads all channels and data into memory in parallel
        Try
            ' Parses a fixed sample timestamp with an offset against the format list under the
            ' invariant culture. If that throws, the outer Catch reports a startup error before
            ' any data is touched.
            Dim dummyText As String = "20030423230000 +10:00"
            parseStrings = New String() {"d", "D", "yyyyMMddHHmmss zzzz", "yyyyMMddHHmmss z", "yyyyMMddHHmmss zz", "yyyyMMddHHmmss zzz", "yyyyMMddHHmmss"}  ' array of possible datetimes

            myDate = Date.ParseExact(dummyText, parseStrings, _
                    New System.Globalization.CultureInfo(System.Globalization.CultureInfo.InvariantCulture.Name), _
                    System.Globalization.DateTimeStyles.AllowInnerWhite Or System.Globalization.DateTimeStyles.AllowInnerWhite)

            ' update the splash screen to indicate initialisation
            SetLoadingText("INITIALIZING")

            ' open the logger for logging
            sw = New System.IO.StreamWriter("ParsingDebug.txt", True)

            ' write a message to the logger file
            If bStartup Then
                ' The log is opened in append mode, so each run or reload adds a header and
                ' earlier entries are kept.
                sw.WriteLine(vbCrLf & vbCrLf & "--------<NEW LOG ENTRY>---------" & vbCrLf)
                sw.WriteLine("------------------------------------------------------")
                sw.WriteLine("Now Showing Loading Log " & Now.ToString("HH:mm dd-MMM-yyyy"))
                sw.WriteLine("------------------------------------------------------")
                sw.WriteLine(" ")
            Else
                sw.WriteLine(" ")
                sw.WriteLine(" -----------------------------------------------------")
                sw.WriteLine("* Reloading all EPG Data at " & Now.ToString("HH:mm dd-MMM-yyyy"))
                sw.WriteLine(" -----------------------------------------------------")
                sw.WriteLine(" ")
            End If

            Try

                ' write something to the info file
                sw.WriteLine(Now.ToLongTimeString & " Initializing Configuration")

                ' initialise some settings and channels
                oChannels.Clear()
                ' Shows are cleared here because LoadData only adds; InitChannels clears channels
                ' again itself.
                oShows.Clear()
                SetLoadingText("LOADING CONFIGURATION")

                ' initialise categories - special code
                oCategories.Clear()
                sw.WriteLine(Now.ToLongTimeString & " Loaded Configuration")

                ' initialise channels; InitChannels ends the program on a bad config, so the log is
                ' written out first
                sw.Flush()
                InitChannels()
                sw.WriteLine(Now.ToLongTimeString & " Initialized Channels")
                SetLoadingText("GENERATING GRAPHICS")

                ' pre-Initialise the graphics
                sw.WriteLine(Now.ToLongTimeString & " Created Graphics")

                ' initialise the showshifter control
                sw.WriteLine(Now.ToLongTimeString & " Initializing Showshifter")
                newEPGKey = ""
                Try
                    ' If initSS throws, ssAvail is set False so the full-screen step below is
                    ' skipped.
                    ssControl.initSS()
                Catch newError
                    ssControl.ssAvail = False
                End Try
                sw.WriteLine(Now.ToLongTimeString & " Showshifter Initialized - " & IIf(ssControl.ssAvail, " Found", " Not Found"))
                ' Command() returns the raw command line; any occurrence of the case-sensitive
                ' text "NFS" suppresses the full-screen keys.
                If InStr(Command(), "NFS") = 0 Then
                    sw.WriteLine(Now.ToLongTimeString & " Switching to Full Screen Mode ")
                    If ssControl.ssAvail Then ssControl.SendFullScreenKeys(frmMySplash)
                Else
                    sw.WriteLine("------------------------------------------------------")
                    sw.WriteLine(" NFS Parameter Accepted - Not sending fullscreen keys to Showshifter")
                    sw.WriteLine(" ")
                End If

                ' now load in the guide data
                sw.WriteLine(Now.ToLongTimeString & " Loading Data ")
                ' The bounds are inclusive: the defaults -1 to 5 make seven LoadData calls, and
                ' any that resolve to an already loaded path return at once.
                For i = iMinDays To iMaxDays
                    SetLoadingText("LOADING SHOWS FOR " & Today.AddDays(i).ToString("d/MMM"))
                    sw.WriteLine(strLoadingText)
                    LoadData(i)
                Next
                sw.WriteLine(Now.ToLongTimeString & " Data Loaded")
                SetLoadingText("LOADING COMPLETE")
                CurrentDisplayMode = DisplayMode.Overlay

                sw.WriteLine(Now.ToLongTimeString & " Determine Current Channel")
                Dim iChan As Integer = -1
                Try
                    ' If the current channel cannot be read, ssAvail is set False and channel 2 is
                    ' used. When no channel maps to that number, CurrentChannel becomes "".
                    iChan = ssControl.oSSVS.CurrentChannel.Number
                Catch
                    ssControl.ssAvail = False
                End Try
                If iChan = -1 Then iChan = 2
                newEPGKey = GetMappedChannelKey(iChan)
                CurrentChannel = newEPGKey
                EnsureChannelVisible(-1)
                ' Records the channel in use at startup separately from CurrentChannel, which
                ' changes as the user browses.
                OriginalChannel = CurrentChannel

                ' display channels read
                sw.WriteLine(" Loaded " & oChannels.Count.ToString & " Channels")

                ' display shows read
                sw.WriteLine(" Loaded " & oShows.Count.ToString & " Shows")
                sw.WriteLine(" ")
                ' Numbering starts after the configured channels: with 10 channels and unknown
                ' keys "A_B" and "C", the suggested lines get id and sschannel 11 and 12, with
                ' titles "A B" and "C".
                ic = oChannels.Count

                ' add any additional channels found
                Dim strAddStr As String
                strAddStr = ""
                If Not ChannelsNotFound = "" Then
                    ' Entries are separated by Chr(233); underscores in a key become spaces in the
                    ' suggested titles.
                    MessageArray = Split(ChannelsNotFound, Chr(233))
                    If MessageArray.Length > 0 Then
                        sw.WriteLine("------------------------------------------------------")
                        sw.WriteLine(" Additional Channels Were Found (Suggested XML is included below for epgconfig.xml): ")
                        sw.WriteLine("   - copy and paste after fixing up ss info/titles etc")
                        sw.WriteLine(" ")
                        For i = 0 To MessageArray.Length - 1
                            ic += 1
                            strAddStr = _
                                String.Format("<channel id=""{0}"" sschannel=""{0}"" epgkey=""{1}"" shorttitle=""{2}"" longtitle=""{2}"" />", ic.ToString, _
                                MessageArray(i), Replace(MessageArray(i), "_", " "))
                            sw.WriteLine(" " & strAddStr)
                        Next
                    End If
                End If

                ' add any error dates to the list
                If Not DatesNotFound = "" Then
                    sw.WriteLine("------------------------------------------------------")
                    sw.WriteLine(" The Following Dates Could Not be Parsed (Check the Timezones) : ")
                    sw.WriteLine(" ")
                    ' Each Chr(233)-separated entry is written on its own line.
                    sw.WriteLine(Replace(DatesNotFound, Chr(233), vbCrLf) & vbCrLf)
                End If

                ' all done so write to the logging file the finished message
                sw.WriteLine("")
                sw.WriteLine("")
                sw.WriteLine(" Loading Complete : " & Now.ToString("HH:mm dd-MMM-yyyy"))

            Catch newError
                sw.WriteLine("------------------------------------------------------")
                sw.WriteLine(" Fatal Error - Loading Failed :")
                sw.WriteLine("   message = " & newError.Message)
                sw.WriteLine("------------------------------------------------------" & vbCrLf)
                sw.WriteLine(" Loading Exited : " & Now.ToString("HH:mm dd-MMM-yyyy") & vbCrLf)
            End Try

            ' close the log file
            sw.Close()
            sw = Nothing
            ' Set even when the inner loading failed, because the inner Catch only logs the error.
            bInit = True
            ic = oUFS.epgChannelPadding * 3
        Catch newError
            MsgBox("Startup Error!" & vbCrLf & "error : " & newError.Message, MsgBoxStyle.OKOnly)
        End Try
    End Sub
#End Region

End Module
