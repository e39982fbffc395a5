' Represents one programme read from an XMLTV guide. LoadFromXMLTVNode fills it from a programme
' element. It looks up the channel in the shared EPGUtils.oChannels table and parses times through
' ParseXMLTVTime. It then derives the key, ID, minute offsets and duration. It also writes shared
' EPGUtils state: unknown channel ids go to ChannelsNotFound, unparsable times go to
' DatesNotFound, and category parts go to oCategories.
Imports System.Xml
Imports System.Data
Public Class TVShow
    Public Key As String = ""
    Public ID As Long = -1
    Public ChannelID As Integer = -1
    Public ChannelKey As String = ""
    Public StartMinute As Integer
    Public EndMinute As Integer
    Public StartTime As Date
    Public EndTime As Date
    Public FullDateTime As Date
    Public Title As String
    Public Ratings As String
    Public Description As String
    Public Duration As Integer
    Public Scheduled As Boolean = False
    Public Reminder As Boolean = False
    Public Favorite As Boolean = False
    Public SearchResult As Boolean = False
    Public PreviousShow As String = ""
    Public NextShow As String = ""
    Public Subtitle As String = ""
    Public Credits As String = ""
    Public Category As String = ""
    Public Language As String = ""
    Public OrigLanguage As String = ""
    Public Length As Integer = -1
    Public URL As String = ""
    Public Country As String = ""
    Public EpisodeNumber As String = ""
    Public SeriesNumber As String = ""
    Public Video As String = ""
    Public Audio As String = ""
    Public PreviouslyShownTime As Date
    Public PreviouslyShown As Boolean = False
    Public Premiere As Boolean = False
    Public LastChance As Boolean = False
    Public Subtitles As String = ""
    Public Rating As String = ""
    Public StarRating As String = ""

    ''' <summary>
    ''' Substitutes day tokens and time zone texts first so the string can fit one of the exact
    ''' formats, and returns dDefault when none matches.
    ''' </summary>
    Public Function ParseXMLTVTime(ByVal strIn As String, ByVal dDefault As Date) As Date
        Dim iPos As Integer
        Dim sToken As String
        Dim aTimeFormats() As String
        Dim strTime As String = strIn
        ParseXMLTVTime = dDefault
        iPos = -1
        ' Tries tokens @DAY-1@ through @DAY5@ and replaces each with that day's date as yyyyMMdd,
        ' so "@DAY1@2030" becomes tomorrow's date followed by 2030, ready for the yyyyMMddHHmm
        ' formats.
        Do Until iPos > 5
            sToken = "@DAY" & iPos.ToString & "@"
            If InStr(strIn, sToken) > 0 Then
                strTime = Replace(strTime, sToken, Now.AddDays(iPos).ToString("yyyyMMdd"))
            End If
            iPos += 1
        Loop

        'replace the time zone texts with their lookup values
        If EPGUtils.oTZ.Count > 0 Then
            ' Keys are replaced in index order, so a later key can also match text produced by an
            ' earlier replacement.
            For iPos = 0 To EPGUtils.oTZ.Count - 1
                strTime = Replace(strTime, CStr(EPGUtils.oTZ.GetKey(iPos)), CStr(EPGUtils.oTZ.GetByIndex(iPos)))
            Next
        End If

        Try
            ' ParseExact tries each format in the invariant culture, and AllowInnerWhite tolerates
            ' extra spaces inside the text; any failure, including an empty string, lands in the
            ' Catch.
            aTimeFormats = New String() {"d", "D", "yyyyMMddHHmm zzzz", "yyyyMMddHHmm zzz", "yyyyMMddHHmmss zzzz" _
                            , "yyyyMMddHHmmss z", "yyyyMMddHHmmss zz", "yyyyMMddHHmm z", "yyyyMMddHHmm zz", "yyyyMMddHHmmss zzz", "yyyyMMddHHmmss"}
            ParseXMLTVTime = Date.ParseExact(strTime, aTimeFormats, New System.Globalization.CultureInfo(System.Globalization.CultureInfo.InvariantCulture.Name), Globalization.DateTimeStyles.AllowInnerWhite)
        Catch
            ' Entries in DatesNotFound are separated by Chr(233), and unlike ChannelsNotFound a
            ' repeated failure is appended again.
            EPGUtils.DatesNotFound = EPGUtils.DatesNotFound & IIf(EPGUtils.DatesNotFound <> "", Chr(233), "") & strTime
        End Try
    End Function

    ''' <summary>
    ''' For Category "News", Duration 30, Ratings "PG" and no subtitles this returns "News - 30 Mins
    ''' - Rating : PG"; with no category it returns just "30 Mins".
    ''' </summary>
    Public Function GetExtraInfo() As String
        Dim strInfo As String = ""

        If Category <> "" Then
            strInfo = strInfo & Category
        End If
        strInfo = strInfo & IIf(strInfo = "", "", " - ") & "" & Duration.ToString & " Mins"

        If Ratings <> "" Then
            strInfo = strInfo & " - Rating : " & Ratings
        End If
        If Subtitles <> "" Then
            strInfo = strInfo & " - Sub : " & Subtitles
        End If
        Return strInfo
    End Function
    ''' <summary>
    ''' Returns False for an unknown channel and leaves the fields untouched; for any node not named
    ''' programme it falls through to the Boolean default, also False.
    ''' </summary>
    Public Function LoadFromXMLTVNode(ByRef oNd As XmlNode) As Boolean
        Dim utils As New XMLUtils
        Dim strStart As String
        Dim strStop As String
        Dim StartTime As Date
        Dim StopTime As Date
        Dim strChannel As String
        Dim channel As TVChannel

        If oNd.Name = "programme" Then
            strStart = utils.GetAttr(oNd, "start")
            strStop = utils.GetAttr(oNd, "stop")
            channel = Nothing

            strChannel = utils.GetAttr(oNd, "channel")
            'XMLTV channel ids may contain spaces
            strChannel = Replace(strChannel, " ", "_")
            ' The lookup uses the underscored id, so keys in EPGUtils.oChannels must follow the
            ' same replacement.
            If EPGUtils.oChannels.Contains(strChannel) Then

                channel = EPGUtils.oChannels(strChannel)
            Else
                ' Wrapping both the list and the id in Chr(233) matches whole entries only, so
                ' each missing id is recorded once.
                If InStr(Chr(233) & EPGUtils.ChannelsNotFound & Chr(233), Chr(233) & strChannel & Chr(233)) = 0 Then
                    EPGUtils.ChannelsNotFound = EPGUtils.ChannelsNotFound & IIf(EPGUtils.ChannelsNotFound <> "", Chr(233), "") & strChannel
                End If
                Return False
            End If

            ' Passing Nothing yields Date's default value for an unparsable time, and that value
            ' then feeds the key, ID and minutes below.
            StartTime = ParseXMLTVTime(strStart, Nothing)
            StopTime = ParseXMLTVTime(strStop, Nothing)

            'The cache key is prefixed with an [s] character.
            Key = "s" & StartTime.ToString("ddMMyyyyHHmmss") & channel.MapChannel.ToString

            'in order to avoid duplicate keys from shows starting at the same minute
            'on the same channel on different days, the ID is a long built from
            'ddMMyyyyHHmmss and the map channel
            ID = CLng(StartTime.ToString("ddMMyyyyHHmmss") & channel.MapChannel.ToString)

            ChannelID = channel.Index
            ChannelKey = channel.Key
            ' A start at 21:30 gives 21 * 60 + 30 = 1290; a show ending at 00:15 gets EndMinute
            ' 15, smaller than StartMinute.
            StartMinute = StartTime.Hour * 60 + StartTime.Minute
            EndMinute = StopTime.Hour * 60 + StopTime.Minute
            ' The local StartTime shadows the field, so Me is needed to write the field.
            Me.StartTime = StartTime
            Me.EndTime = StopTime
            FullDateTime = StartTime
            Title = utils.GetInnerText(oNd, "title")
            Ratings = utils.GetInnerText(oNd, "rating/value")
            Description = utils.GetInnerText(oNd, "desc")
            ' DateDiff uses full dates, so the 21:30 to 00:15 show still gets 165 minutes.
            Duration = DateDiff(DateInterval.Minute, StartTime, StopTime)
            Scheduled = False
            Reminder = False
            SearchResult = False
            PreviousShow = ""
            NextShow = ""
            Subtitle = utils.GetInnerText(oNd, "sub-title")
            Credits = ""

            'Categories may be delimited by '/', for example:
            ' TV Show/Cookery
            ' TV Sport/International Sport/Motor Racing/
            'Each part is added to the category list so it can be searched by the user.
            Category = utils.GetInnerText(oNd, "category")
            If Category <> "" Then
                Dim strArray() As String = Category.Split("/"c)
                Dim iPart As Integer
                If strArray.Length > 0 Then
                    For iPart = 0 To strArray.Length - 1
                        ' The key is trimmed, then upper case with spaces as underscores, so "Motor
                        ' Racing" and " motor racing" share MOTOR_RACING. The first spelling seen
                        ' is kept as the value.
                        Dim strKey As String = strArray(iPart).Trim.Replace(" ", "_").ToUpper
                        ' Empty parts, such as the one after a trailing slash, are skipped.
                        If strArray(iPart).Trim <> "" AndAlso Not EPGUtils.oCategories.ContainsKey(strKey) Then
                            EPGUtils.oCategories.Add(strKey, strArray(iPart))
                        End If
                    Next
                End If
            End If

            ' Optional fields are reset so a reused instance keeps no values from an earlier
            ' programme.
            Language = ""
            OrigLanguage = ""
            Length = -1
            URL = ""
            Country = ""
            EpisodeNumber = ""
            Video = ""
            Audio = ""
            PreviouslyShownTime = Now()
            PreviouslyShown = False
            Premiere = False
            LastChance = False
            '<subtitles type="teletext">
            Subtitles = utils.GetValue(oNd, "subtitles/@type")
            Rating = ""
            StarRating = ""


            SeriesNumber = ""
            Return True
        End If

    End Function


End Class
