Option Explicit On
Imports Microsoft.Win32
Imports System
Imports System.IO
Imports System.Collections
Imports System.Windows.Forms
Imports System.Xml
Imports System.Diagnostics

''' <summary>
''' Connects the program guide to two recording back ends: an external scheduler executable driven
''' by command-line arguments and exit codes, and a video server COM object called directly.
''' GetSchedulingSettings reads the scheduling XML node and fills the shared priority and profile
''' lists, the selected indexes and the buffers. initSS then creates the COM object, loads favorites
''' and reminders, and may append the server's compression profiles. RequestRecording and
''' RequestRemoveRecording act on the show named by CurrentShow and choose the back end from
''' UseDGShow. Afterwards they re-read the scheduled-event registry keys, matching shows through an
''' "[EPG:key]" tag, so each show's Scheduled flag follows what the recorder holds.
''' </summary>
Module ssControl
    ''' <summary>
    ''' Field order of the first argument format. Each value is both the array index in
    ''' GetDGParams_v1 and the field's position in the "::"-joined string.
    ''' </summary>
    Public Enum DGShowOne
        ChannelName = 0
        ProgrammeName = 1
        SingleLineDescription = 2
        TimeStartssmmhhddMMYYYY = 3
        Duration = 4
        ChannelAssignment = 5
        ProgramPriority = 6
    End Enum
    ''' <summary>
    ''' Highest DGShowOne index, not a count: Dim oD(6) makes seven slots, one per enum member.
    ''' </summary>
    Const DG1Size As Integer = 6
    ''' <summary>
    ''' Second argument format: the same fields shifted by one to make room for a leading version
    ''' marker, with a compression profile appended last.
    ''' </summary>
    Public Enum DGShowTwo
        Version = 0
        ChannelName = 1
        ProgrammeName = 2
        SingleLineDescription = 3
        TimeStartssmmhhddMMYYYY = 4
        Duration = 5
        ChannelAssignment = 6
        ProgramPriority = 7
        CompressionID = 8
    End Enum
    ''' <summary>
    ''' Highest DGShowTwo index; Dim oD(8) gives the nine slots that GetDGParams_v2 fills.
    ''' </summary>
    Const DG2Size As Integer = 8
    ''' <summary>
    ''' Executable launched for the external scheduler. It is replaced from the "path" attribute for
    ''' the DS1, DS2 and NONE interfaces and cleared for any other interface.
    ''' </summary>
    Public DGShowFullPath As String = "c:\dgset\dgshow.exe"
    ''' <summary>
    ''' Only 2 runs the executable. With 1, a not-supported dialog is shown, and with any other
    ''' value both Exec methods do nothing.
    ''' </summary>
    Public DGShowVersionID As Integer = 2
    ''' <summary>
    ''' Chooses the back end in initSS, RequestRecording and RequestRemoveRecording: True sends
    ''' requests to the executable, False to the COM object.
    ''' </summary>
    Public UseDGShow As Boolean = False
    Public UseShowShifter As Boolean = True
    ''' <summary>
    ''' Minutes moved back from the show start, and also added with BufferEnd to the requested
    ''' duration. For example, a 30-minute show at 20:00 with BufferStart 2 and BufferEnd 5 is
    ''' requested at 19:58 for 37.
    ''' </summary>
    Public BufferStart As Integer = 0
    Public BufferEnd As Integer = 0

    ''' <summary>
    ''' Keys are sent to the recorder and values are display names. Because SortedList orders by
    ''' key, SelectedProfile and SelectedPriority are positions in key order, not insertion order.
    ''' </summary>
    Public recProfile As SortedList = New SortedList()
    Public recPriority As SortedList = New SortedList()
    ''' <summary>
    ''' -1 means no selection; the COM request code then skips the channel-change and compression
    ''' branches and makes a plain recording.
    ''' </summary>
    Public SelectedProfile As Integer = -1
    Public SelectedPriority As Integer = -1
    Public oSScraper As SiteScraper = New SiteScraper()
    Public oSSVS As HMNVSVBLib.VideoServerVBClass = Nothing
    ''' <summary>
    ''' Set at the start of initSS, before any step that can fail, so it records only that setup was
    ''' attempted.
    ''' </summary>
    Public ssInit As Boolean = False
    ''' <summary>
    ''' True only once the COM object exists and reports at least one channel; both request
    ''' functions do nothing while it is False.
    ''' </summary>
    Public ssAvail As Boolean = False
    ''' <summary>
    ''' Semicolon-delimited lists that also begin with ";", so a lookup for ";key;" matches whole
    ''' entries, the first one included.
    ''' </summary>
    Public sSSEvents As String = ";"
    Public sReminders As String = ";"
    Public sFavorites As String = ";"

    ''' <summary>
    ''' Rebuilds the scheduling state from the "scheduling" element found anywhere in oNd's
    ''' document. If the element is missing, the lists stay empty and both selections stay -1. An
    ''' exception leaves whatever had been set up to that point.
    ''' </summary>
    Public Sub GetSchedulingSettings(ByVal oNd As XmlNode)
        Try
            Dim oChild As XmlNode

            recPriority.Clear()
            recProfile.Clear()
            SelectedProfile = -1
            SelectedPriority = -1

            If oNd.SelectNodes("//scheduling").Count > 0 Then
                oChild = oNd.SelectSingleNode("//scheduling")
                ' The interface code is compared upper-cased, so "ds2" matches "DS2". A missing
                ' attribute defaults to "SS2", which falls into Case Else.
                Select Case EPGUtils.oXML.GetAttr(oChild, "interface", "SS2").ToUpper
                    Case "DS1"
                        DGShowVersionID = 1
                        UseDGShow = True
                        DGShowFullPath = EPGUtils.oXML.GetAttr(oChild, "path", "c:\showset\dgshow.exe")
                    Case "DS2"
                        DGShowVersionID = 2
                        UseDGShow = True
                        DGShowFullPath = EPGUtils.oXML.GetAttr(oChild, "path", "c:\showset\dgshow.exe")
                        ' These keys carry a "C" that ExecDGShowCommandLine strips before passing
                        ' the number on. Sorted, they are C13, C23, C33, C43, C53, C98.
                        recPriority.Add("C13", "LOWEST PRIORITY")
                        recPriority.Add("C23", "LOW PRIORITY")
                        recPriority.Add("C33", "MEDIUM PRIORITY")
                        recPriority.Add("C43", "HIGH PRIORITY")
                        recPriority.Add("C53", "HIGHEST PRIORITY")
                        recPriority.Add("C98", "CHANNEL CHANGE ONLY")

                        recProfile.Add("CP01", "DGSHOW DEFAULT")
                        recProfile.Add("CP04", "LOW QUALITY")
                        recProfile.Add("CP03", "MEDIUM QUALITY")
                        recProfile.Add("CP02", "HIGH QUALITY")
                        ' Sorted profile keys are CP01, CP02, CP03, CP04, so index 0 is CP01.
                        ' Priority index 4 is C53, "HIGHEST PRIORITY".
                        SelectedProfile = 0
                        SelectedPriority = 4
                    ' Leaves both lists empty and the version id unchanged, though the "path"
                    ' attribute is still stored.
                    Case "NONE"
                        UseDGShow = False
                        DGShowFullPath = EPGUtils.oXML.GetAttr(oChild, "path", "")
                        SelectedProfile = -1
                        SelectedPriority = -1
                    ' Setup for the direct COM back end. Keys sort as "C" then "C1", so index 0 is
                    ' a standard recording, and "C1" is the key RequestRecording treats as channel
                    ' change only.
                    Case Else
                        UseDGShow = False
                        DGShowFullPath = ""
                        recPriority.Clear()
                        recPriority.Add("C", "STANDARD RECORDING")
                        recPriority.Add("C1", "CHANNEL CHANGE ONLY")
                        recProfile.Clear()
                        recProfile.Add("C", "USE DEFAULT PROFILE")
                        SelectedProfile = 0
                        SelectedPriority = 0
                End Select
                ' Buffers are read for every interface and default to 0.
                BufferStart = CInt(EPGUtils.oXML.GetAttrLong(oChild, "bufferstart", 0))
                BufferEnd = CInt(EPGUtils.oXML.GetAttrLong(oChild, "bufferend", 0))
                End If
        Catch ex As Exception
            'do nuttin
        End Try
    End Sub
    ''' <summary>
    ''' Runs the executable synchronously with the scheduling arguments and turns its exit code into
    ''' a dialog. Code 1 reports success; 0, 2, 3 and 4 report the failure reasons shown; other
    ''' codes show nothing.
    ''' </summary>
    Public Sub ExecDGShowCommandLine(ByRef oShw As TVShow, ByVal oCh As TVChannel) 'execute DG Show Software
        If DGShowVersionID = 2 Then
            Dim oProc As New Process
            Dim oPI As New ProcessStartInfo
            Dim sCompression As String
            Dim sPrior As String
            Dim sFile As String

            ' Dropping TopMost lets the launched program's window come in front of the main form
            ' while this thread waits.
            frmMain.TopMost = False

            sFile = DGShowFullPath
            ' Quotes a path containing spaces so the shell treats it as a single file name.
            If InStr(sFile, " ") > 0 Then sFile = Chr(34) & sFile & Chr(34)
            oProc.StartInfo = oPI
            oPI.FileName = sFile
            ' With the DS2 defaults, GetKey(4) is "C53" and GetKey(0) is "CP01". After the "C" is
            ' removed from the priority, the arguments end in "53::CP01".
            sPrior = CStr(recPriority.GetKey(SelectedPriority))
            sCompression = CStr(recProfile.GetKey(SelectedProfile))
            oPI.Arguments = GetDGParams_v2(oShw, oCh, sCompression, Replace(sPrior, "C", ""))
            oPI.UseShellExecute = True
            oPI.ErrorDialog = True

            ' WaitForExit blocks the calling thread until the executable ends, so the exit code is
            ' read only after it has finished.
            If oProc.Start Then
                oProc.WaitForExit()

                Select Case oProc.ExitCode
                    Case 1
                        LaunchResultDlg("Scheduled Show Via DGShow 2", "Added Request for " & vbCrLf & vbCrLf & oShw.StartTime.ToString & vbCrLf & vbCrLf & oShw.Title, "Press <Space> to Continue")
                    Case 2
                      LaunchErrorDlg("Unable to Schedule Show Via DGShow 2", "Recording Request Denied - DGShow Reported a Scheduling Conflict with an existing Recording." & vbCrLf & vbCrLf & "Please Launch DGShow To Resolve this Issue", "Press <Space> to Continue")
                    Case 3
                      LaunchErrorDlg("Unable to Schedule Show Via DGShow 2", "Recording Request Denied - Show was Previously Recorded." & vbCrLf & vbCrLf & "Launch DGShow To Resolve this Issue", "Press <Space> to Continue")
                    Case 4
                      LaunchErrorDlg("Unable to Schedule Show Via DGShow 2", "Recording Request Denied - Showshifter Returned Error." & vbCrLf & vbCrLf & "Please Check your Setup", "Press <Space> to Continue")
                    Case 0
                      LaunchErrorDlg("Unable to Schedule Show Via DGShow 2", "Recording Request Denied - Unknown Error." & vbCrLf & vbCrLf & "Please Check your Setup", "Press <Space> to Continue")
                End Select
            Else
                LaunchErrorDlg("Unable to Schedule Show Via DGShow 2", "Recording Request Denied - Unknown Error." & vbCrLf & vbCrLf & "Please Check your Setup", "Press <Space> to Continue")
            End If
            ' Dispose runs whether or not the process started.
            oProc.Dispose()
        ElseIf DGShowVersionID = 1 Then
            LaunchErrorDlg("DGShow v1 Not Supported", "Sorry But DGShow is currently not supported in this version. Please get the latest DGShow v2.02.01 from http://no-ip.dgshow.com.", "Press any Key to Exit")
        End If
    End Sub
    ''' <summary>
    ''' Follows the same launch pattern as ExecDGShowCommandLine but with removal arguments. Exit
    ''' code 1 is success; 0, 2, 3 and 4 each show an error; other codes show nothing.
    ''' </summary>
    Public Sub ExecDGShowRemoveRecording(ByRef oShw As TVShow, ByVal oCh As TVChannel)
        If DGShowVersionID = 2 Then
            Dim oProc As New Process
            Dim oPI As New ProcessStartInfo
            Dim sFile As String

            frmMain.TopMost = False

            sFile = DGShowFullPath
            If InStr(sFile, " ") > 0 Then sFile = Chr(34) & sFile & Chr(34)
            oProc.StartInfo = oPI
            oPI.FileName = sFile
            oPI.Arguments = GetDGParamsRemove_v2(oShw, oCh)
            oPI.UseShellExecute = True
            ' ErrorDialog is off here, unlike in the scheduling call, so a launch failure shows no
            ' system error box before the fallback dialog.
            oPI.ErrorDialog = False

            If oProc.Start Then
                oProc.WaitForExit()

                Select Case oProc.ExitCode
                    Case 1
                        LaunchResultDlg("Removed Schedule Via DGShow 2", "Your Schedule Request was Successfully Removed for " & oShw.StartTime.ToString & vbCrLf & oShw.Title, "Press <Space> to Continue")
                    Case 2
                        LaunchErrorDlg("#2: Unable to Removed Schedule Via DGShow 2", "Recording Removal Denied - DGShow Reported a problem removing this Scheduled show." & vbCrLf & vbCrLf & "Please Launch DGShow To Resolve this Issue", "Press <Space> to Continue")
                    Case 3
                        LaunchErrorDlg("#3: Unable to Removed Schedule Via DGShow 2", "Recording Removal Denied - DGShow Reported a problem removing this Scheduled show." & vbCrLf & vbCrLf & "Please Launch DGShow To Resolve this Issue", "Press <Space> to Continue")
                    Case 4
                        LaunchErrorDlg("#4: Unable to Removed Schedule Via DGShow 2", "Recording Removal Denied - DGShow Reported a problem removing this Scheduled show." & vbCrLf & vbCrLf & "Please Launch DGShow To Resolve this Issue", "Press <Space> to Continue")
                    Case 0
                        LaunchErrorDlg("Unable to Remove Schedule Via DGShow 2", "Recording Cancel Request Denied - Unknown Error." & vbCrLf & vbCrLf & "Please Check your Setup", "Press <Space> to Continue")
                End Select
            Else
                LaunchErrorDlg("Unable to Remove Schedule Via DGShow 2", "Recording Cancel Request Denied - Unknown Error." & vbCrLf & vbCrLf & "Please Check your Setup", "Press <Space> to Continue")
            End If
            oProc.Dispose()
        ElseIf DGShowVersionID = 1 Then
            LaunchErrorDlg("DGShow v1 Not Supported", "Sorry But DGShow is currently not supported in this version. Please get the latest DGShow v2.02.01 from http://no-ip.dgshow.com.", "Press any Key to Exit")
        End If
    End Sub
    ''' <summary>
    ''' Builds the first-format argument string by filling one slot per DGShowOne value and joining
    ''' them with "::". "::" is stripped from text fields so they cannot add extra separators.
    ''' Priority is fixed at "22" in this format.
    ''' </summary>
    Public Function GetDGParams_v1(ByRef oShw As TVShow, ByVal oCh As TVChannel) As String
        Dim oD(DG1Size) As String
        Dim c As Integer
        For c = 0 To DG1Size
            oD(c) = ""
            Select Case c
                Case DGShowOne.ChannelName
                    oD(c) = oCh.Title.Replace("::", "")
                Case DGShowOne.ChannelAssignment
                    oD(c) = oCh.MapChannel.ToString.Replace("::", "")
                Case DGShowOne.Duration
                    oD(c) = oShw.Duration.ToString
                Case DGShowOne.ProgramPriority
                    oD(c) = "22"
                Case DGShowOne.ProgrammeName
                    oD(c) = oShw.Title.Replace("::", "")
                Case DGShowOne.TimeStartssmmhhddMMYYYY
                    ' Fields run from seconds, then minutes, 24-hour hours, day and month, to the
                    ' four-digit year.
                    oD(c) = oShw.StartTime.ToString("ss/mm/HH/dd/MM/yyyy")
                Case DGShowOne.SingleLineDescription
                    ' Empty series or episode numbers are written back onto the show as "0", so
                    ' the change stays on oShw after this call.
                    If oShw.SeriesNumber = "" Then oShw.SeriesNumber = "0"
                    If oShw.EpisodeNumber = "" Then oShw.EpisodeNumber = "0"
                    ' Full stops, commas and "::" inside each part are removed or turned into
                    ' spaces, leaving only the inserted punctuation. For example, subtitle "Part
                    ' 1", series "2" and episode "5" give "Part 1. Series 2, episode 5. ",
                    ' followed by the cleaned description.
                    Dim buf As String = Replace(oShw.Subtitle.Replace("::", ""), ".", " ") & "."
                    buf &= " Series " & oShw.SeriesNumber.Replace(".", "").Replace("::", "").Replace(",", "") & ", "
                    buf &= "episode " & oShw.EpisodeNumber.Replace(".", "").Replace("::", "").Replace(",", "") & ". "
                    ' Literal "</tr>" text is also removed. The trailing "[EPG:key]" tag has the
                    ' form GetSSEvents searches for.
                    Dim buf2 As String = oShw.Description.Replace("::", "").Replace(".", " ").Replace(",", " ").Replace("</tr>", "")
                    buf &= buf2 & " [EPG:" & oShw.Key & "]"
                    oD(c) = buf
            End Select
        Next

        ' Seven fields joined, so six "::" separators are always present, even around empty
        ' fields.
        Return Join(oD, "::")
    End Function
    ''' <summary>
    ''' Removal arguments are "/DR=", the channel name, "::", then the start as year/month/day, a
    ''' space and the hour and minute with no separator; for example, 20:05 becomes "2005".
    ''' </summary>
    Public Function GetDGParamsRemove_v2(ByRef oShw As TVShow, ByVal oCh As TVChannel) As String
        Dim sParams As String = "/DR="
        sParams &= oCh.Title.Replace("::", "")
        sParams &= "::" & oShw.StartTime.ToString("yyyy/MM/dd HHmm")

        Return sParams
    End Function
    ''' <summary>
    ''' Works like GetDGParams_v1, with a "V02" marker first and the caller's compression key last.
    ''' ExecDGShowCommandLine passes the priority without its "C", so "C53" arrives as "53". The
    ''' "CP01" and "22" defaults apply only when a caller omits these arguments.
    ''' </summary>
    Public Function GetDGParams_v2(ByRef oShw As TVShow, ByVal oCh As TVChannel, Optional ByVal sCompression As String = "CP01", Optional ByVal sPriority As String = "22") As String
        Dim oD(DG2Size) As String
        Dim c As Integer

        For c = 0 To DG2Size
            oD(c) = ""
            Select Case c
                Case DGShowTwo.ChannelName
                    oD(c) = oCh.Title.Replace("::", "")
                Case DGShowTwo.ChannelAssignment
                    oD(c) = oCh.MapChannel.ToString.Replace("::", "")
                Case DGShowTwo.CompressionID
                    oD(c) = sCompression
                Case DGShowTwo.Duration
                    oD(c) = oShw.Duration.ToString
                Case DGShowTwo.ProgramPriority
                    oD(c) = sPriority
                Case DGShowTwo.ProgrammeName
                    oD(c) = oShw.Title.Replace("::", "")
                Case DGShowTwo.TimeStartssmmhhddMMYYYY
                    oD(c) = oShw.StartTime.ToString("ss/mm/HH/dd/MM/yyyy")
                Case DGShowTwo.SingleLineDescription
                    If oShw.SeriesNumber = "" Then oShw.SeriesNumber = "0"
                    If oShw.EpisodeNumber = "" Then oShw.EpisodeNumber = "0"
                    Dim buf As String = Replace(oShw.Subtitle.Replace("::", ""), ".", " ") & "."
                    buf &= " Series " & oShw.SeriesNumber.Replace(".", "").Replace("::", "").Replace(",", "") & ", "
                    buf &= "episode " & oShw.EpisodeNumber.Replace(".", "").Replace("::", "").Replace(",", "") & ". "
                    Dim buf2 As String = oShw.Description.Replace("::", "").Replace(".", " ").Replace(",", " ").Replace("</tr>", "")
                    ' Unlike GetDGParams_v1, a space follows the closing bracket of the tag.
                    buf &= buf2 & " [EPG:" & oShw.Key & "] "
                    oD(c) = buf
                Case DGShowTwo.Version
                    oD(c) = "V02"
            End Select
        Next

        ' Nine fields joined, so the result always has eight "::" separators.
        Return Join(oD, "::")
    End Function
    ''' <summary>
    ''' Returns ";" followed by each scheduled event's EPG key and a ";", read from one registry
    ''' subkey per event. An event without a tag adds nothing. On any registry error, the Catch
    ''' returns what was collected so far.
    ''' </summary>
    Public Function GetSSEvents() As String
        Dim sEvents As String = ";"

        Try
            ' Key under HKEY_LOCAL_MACHINE that holds one subkey per scheduled event of the video
            ' module.
            Dim oReg As Microsoft.Win32.RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Home Media Networks\ShowShifter\Configuration\VideoModule\Events")

            If Not (oReg Is Nothing) And oReg.SubKeyCount > 0 Then

                For c As Integer = 0 To oReg.SubKeyCount - 1
                    Dim oSub As Microsoft.Win32.RegistryKey = oReg.OpenSubKey(oReg.GetSubKeyNames(c))

                    If Not (oSub Is Nothing) Then
                        ' Description, file name, program name and category are concatenated so
                        ' the tag is found in whichever value holds it. GetStringBetweenSimple is
                        ' given "[EPG:" and "]" as delimiters, and an empty result is skipped.
                        Dim sVal As String = CStr(oSub.GetValue("Program Description", "") & " " & oSub.GetValue("Filename", "") & oSub.GetValue("Program Name", "") & " " & oSub.GetValue("Program Category", ""))
                        If sVal <> "" Then
                            sVal = oSScraper.GetStringBetweenSimple(sVal, "[EPG:", "]")
                            If sVal <> "" Then sEvents &= sVal & ";"
                        End If
                    End If
                    oSub.Close()
                Next

                oReg.Close()
            End If
        Catch
        End Try
        Return sEvents
    End Function
    ''' <summary>
    ''' Creates the COM video server by ProgID and loads favorites and reminders, defaulting to ";",
    ''' from the shared application-data registry. It then reads the current scheduled events.
    ''' ssAvail becomes True only when the object reports channels, and an outer failure sets it
    ''' False.
    ''' </summary>
    Public Sub initSS() 'setup SS Settings
        Try
            ssInit = True
            oSSVS = CType(CreateObject("HMNVSVB.VideoServerVB"), HMNVSVBLib.VideoServerVBClass)
            sFavorites = CStr(Application.CommonAppDataRegistry.GetValue("Favorites", ";"))
            sReminders = CStr(Application.CommonAppDataRegistry.GetValue("Reminders", ";"))
            sSSEvents = GetSSEvents()

            If Not (oSSVS Is Nothing) Then
                ssAvail = oSSVS.ChannelCount > 0

                Try
                    ' Only the direct COM back end uses server profiles, each added under "C" plus
                    ' its index. After the Case Else setup the list already holds "C", which sorts
                    ' before "C0", so index 0 stays the default entry. With ten or more profiles,
                    ' "C10" sorts before "C2", so list positions differ from server indexes.
                    ' Calling this again without a clear makes Add throw on the first duplicate
                    ' key, and the inner Catch ends the loop there.
                    If Not UseDGShow Then
                        If oSSVS.CompressionProfileCount > 0 Then
                            Dim sProfile As String
                            For c As Integer = 0 To oSSVS.CompressionProfileCount - 1
                                sProfile = oSSVS.GetCompressionProfile(c)
                                recProfile.Add("C" & c.ToString, sProfile)
                            Next
                        End If
                    End If
                Catch ex2 As Exception
                    'do nott!!
                End Try
            End If

        Catch ex As Exception
            ssAvail = False
            'do nott!!
        End Try
    End Sub
    ''' <summary>
    ''' Stores the two ";"-delimited lists back under the same registry values that initSS reads
    ''' them from.
    ''' </summary>
    Public Sub SaveEPGSettings()
        Application.CommonAppDataRegistry.SetValue("Favorites", sFavorites)
        Application.CommonAppDataRegistry.SetValue("Reminders", sReminders)
    End Sub
    ''' <summary>
    ''' Brings forward the window with the first title and sends Ctrl+G to it, then activates the
    ''' window titled "now-showing" and shows and focuses f. Each step has its own Try, so a missing
    ''' first window does not stop the second.
    ''' </summary>
    Public Sub SendFullScreenKeys(ByRef f As Form)
        Try
            AppActivate("ShowShifter - The Home Entertainment Manager")
            SendKeys.SendWait("^g")
        Catch ex As Exception
            'do nuttin!!
        End Try


        Try
            AppActivate("now-showing")
            f.Show()
            f.Focus()
        Catch ex As Exception
            'do nuttin!!
        End Try
    End Sub
    ''' <summary>
    ''' Toggles recording for the show keyed by CurrentShow. If the refreshed event list already
    ''' holds its key, the call becomes RequestRemoveRecording; otherwise the request goes to the
    ''' executable or the COM server. bDone starts True, and only the COM path or an unexpected
    ''' exception makes the result False.
    ''' </summary>
    Public Function RequestRecording() As Boolean
        Try
            Dim bDone As Boolean = True

            If ssAvail And CurrentShow <> "" AndAlso oShows.Contains(CurrentShow) Then
                Dim oSShow As TVShow = CType(oShows(CurrentShow), TVShow)
                Dim oChannel As TVChannel = CType(oChannels(oSShow.ChannelKey), TVChannel)

                sSSEvents = GetSSEvents()
                ' The search always uses an "s"-prefixed key between semicolons: key "123" is
                ' searched as ";s123;", and key "s123" is searched unchanged.
                oSShow.Scheduled = InStr(sSSEvents, ";" & IIf(oSShow.Key.StartsWith("s"), "", "s") & oSShow.Key & ";") > 0

                If oSShow.Scheduled Then
                    Return RequestRemoveRecording()
                Else
                    If UseDGShow Then
                        ExecDGShowCommandLine(oSShow, oChannel)
                    Else
                        ' GetSSChannel maps the guide channel's MapChannel to a server device.
                        ' Nothing makes the result False, and no request is sent.
                        Dim oSSDev As HMNVSVBLib.IVideoChannel = epgDraw.GetSSChannel(oChannel.MapChannel)
                        If Not (oSSDev Is Nothing) Then
                            Dim dStartTime As Date
                            ' The start is pulled back by BufferStart minutes, then rebuilt from
                            ' its parts, which drops fractions of a second.
                            Dim dFixedTime As Date = oSShow.FullDateTime.AddMinutes(-BufferStart)
                            dStartTime = New Date(dFixedTime.Year, dFixedTime.Month, dFixedTime.Day, dFixedTime.Hour, dFixedTime.Minute, dFixedTime.Second)
                            Try
                                ' Priority key "C1" requests only a timed channel change, with no
                                ' duration. A profile key other than "C" passes the selected
                                ' profile's display name as the compression setting. Anything else
                                ' is a plain timed recording.
                                If SelectedPriority <> -1 AndAlso CStr(recPriority.GetKey(SelectedPriority)) = "C1" Then 'Channel Change ONly
                                    oSSVS.RequestTimedChannelChangeDATEEx(oSSDev.Name, "", dStartTime,
                                                               "[" & Replace(oSShow.Key, "s", "") & "] " & oSShow.Title, oSShow.Category,
                                                               "[EPG:" & oSShow.Key & "] " & oSShow.Description)
                                ElseIf SelectedProfile <> -1 AndAlso CStr(recProfile.GetKey(SelectedProfile)) <> "C" Then
                                    Dim sProfile As String = CStr(recProfile.GetByIndex(SelectedProfile))
                                    ' Duration includes both buffers. The title is prefixed with
                                    ' the key in brackets after every "s" is removed, so key
                                    ' "s123" gives "[123] ". The description starts with
                                    ' "[EPG:s123] ", the tag GetSSEvents reads back.
                                    oSSVS.RequestTimedRecordingDATEWithCompression(oSSDev.Name, "", dStartTime, oSShow.Duration + BufferStart + BufferEnd,
                                                            "[" & Replace(oSShow.Key, "s", "") & "] " & oSShow.Title, oSShow.Category,
                                                            "[EPG:" & oSShow.Key & "] " & oSShow.Description, sProfile, _
                                                            oSShow.Title & "-[" & Replace(oSShow.Key, "s", "") & "]")
                                Else
                                    oSSVS.RequestTimedRecordingDATE(oSSDev.Name, "", dStartTime, oSShow.Duration + BufferStart + BufferEnd,
                                                                    "[" & Replace(oSShow.Key, "s", "") & "] " & oSShow.Title, oSShow.Category,
                                                                    "[EPG:" & oSShow.Key & "] " & oSShow.Description)
                                End If
                                oSShow.Scheduled = True
                                bDone = True
                                LaunchResultDlg("Scheduled Show Via Showshifter", "Added Request for " & dStartTime.ToString & vbCrLf & oSShow.Title, "Press <Space> to Continue")
                            Catch ex As Exception
                                bDone = False
                                LaunchErrorDlg("Unable To Schedule Show", "Your Recording Request Failed - " & vbCrLf & vbCrLf & ex.Message, "Press <Space> to Continue")
                            End Try
                        Else
                            bDone = False
                        End If
                        oSSDev = Nothing
                    End If

                    ' Re-reading the events after the request makes Scheduled follow what the
                    ' recorder actually holds, not the request's own outcome.
                    sSSEvents = GetSSEvents()
                    oSShow.Scheduled = True
                    oSShow.Scheduled = InStr(sSSEvents, ";" & IIf(oSShow.Key.StartsWith("s"), "", "s") & oSShow.Key & ";") > 0
                End If
            End If
            Return bDone
        Catch
            ' An unexpected error still refreshes the event list before the function reports
            ' failure.
            sSSEvents = GetSSEvents()
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Asks the user to confirm and returns False on cancel. It then removes the show's request
    ''' through the executable, or from the COM server by device name and adjusted start time.
    ''' Scheduled is re-derived from the registry afterwards.
    ''' </summary>
    Public Function RequestRemoveRecording() As Boolean
        Try
            Dim bDone As Boolean = True

            If ssAvail And CurrentShow <> "" AndAlso oShows.Contains(CurrentShow) Then
                Dim oSShow As TVShow = CType(oShows(CurrentShow), TVShow)
                Dim oChannel As TVChannel = CType(oChannels(oSShow.ChannelKey), TVChannel)
                If Not LaunchOKCancelDlg("Remove Scheduled Recording?", "'" & oSShow.Title & "' at " & oSShow.StartTime.ToString("ddd dd-MMM") & " has previously been scheduled to Record. Do you wish to remove this recording?", "Press Y/<Space>/<Enter> to Accept - <ESC TO CANCEL>") Then Return False
                If UseDGShow Then
                    ExecDGShowRemoveRecording(oSShow, oChannel)
                Else
                    Dim oSSDev As HMNVSVBLib.IVideoChannel = epgDraw.GetSSChannel(oChannel.MapChannel)
                    If Not (oSSDev Is Nothing) Then
                        Dim dStartTime As Date
                        Dim dFixedTime As Date = oSShow.FullDateTime.AddMinutes(-BufferStart)
                        dStartTime = New Date(dFixedTime.Year, dFixedTime.Month, dFixedTime.Day, dFixedTime.Hour, dFixedTime.Minute, dFixedTime.Second)
                        Try
                            ' The recording is identified by device name and by the same buffered,
                            ' whole-second start used when it was requested. A BufferStart changed
                            ' since scheduling therefore gives a different time.
                            If oSSVS.RemoveDATE(oSSDev.Name, "", dStartTime) Then
                                LaunchResultDlg("Removed Schedule Via Showshifter", "Your Schedule Request was Successfully Removed for " & dStartTime.ToString & vbCrLf & oSShow.Title, "Press <Space> to Continue")
                                oSShow.Scheduled = False
                                bDone = True
                            Else
                                bDone = False
                                LaunchErrorDlg("Unable to Remove Recording", "There was an error removing this Scheduled Recording from Showshifter for : " & dStartTime.ToString & vbCrLf & oSShow.Title & vbCrLf & vbCrLf & "Please Goto Showshifter Scheduled Recordings Page to Resolve", "Press <Space> to Continue")
                            End If
                        Catch ex As Exception
                            bDone = False
                            LaunchErrorDlg("Unable to Remove Recording", "There was an error removing this Scheduled Recording from Showshifter for : " & dStartTime.ToString & vbCrLf & oSShow.Title & vbCrLf & vbCrLf & "Please Goto Showshifter Scheduled Recordings Page to Resolve" & vbCrLf & vbCrLf & "Err:" & ex.Message, "Press <Space> to Continue")
                        End Try
                    Else
                        bDone = False
                    End If
                    oSSDev = Nothing
                End If

                ' The refresh runs on both back-end paths, so Scheduled stays True if the recorder
                ' still lists the key.
                sSSEvents = GetSSEvents()
                oSShow.Scheduled = InStr(sSSEvents, ";" & IIf(oSShow.Key.StartsWith("s"), "", "s") & oSShow.Key & ";") > 0
            End If
            Return bDone
        Catch
            sSSEvents = GetSSEvents()
            Return False
        End Try
    End Function
End Module
