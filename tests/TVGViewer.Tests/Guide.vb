Imports System.Reflection
Imports System.Threading
Imports System.Xml

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the guide once for the run, as its users start it: config, listings and the ShowShifter
''' stand-in's settings written to a folder, then mMain.Main on a UI thread of its own. Keys reach
''' Form1 through Form1_KeyPress, as frmSplash forwards them; dialogs get theirs through OnKeyDown.
''' </summary>
Public Module Guide
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "tvgtests-" & Process.GetCurrentProcess().Id.ToString())
    ''' <summary>The listings run hourly from BaseHour for 48 hours; the show on now is hour 12.</summary>
    Public ReadOnly BaseHour As Date = Now.Date.AddHours(Now.Hour - 12)
    Public ReadOnly Titles() As String = {"Morning News", "Cooking Time", "Drama Night", "Motor Sport"}
    Public ReadOnly Categories() As String = {"News/Current Affairs", "Lifestyle/Cookery", "Drama", "Sport/Motor Racing/"}
    Public ReadOnly Channels() As String = {"one.test", "two.test", "three.test"}
    Public ChildLog As String = ""
    ''' <summary>Mode, overlay shown, tuned channel, channel and show counts, splash text after the start.</summary>
    Public Loaded As String = ""
    Private bStarted As Boolean = False

    Public Sub Start()
        SyncLock Folder
            ' A dialog left open by a failed test is closed before the next one.
            If bStarted Then
                Ui(Sub()
                       For Each oForm As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToArray()
                           oForm.Close()
                       Next
                   End Sub)
                Return
            End If
            bStarted = True
            Directory.CreateDirectory(Folder)
            WriteFiles(Folder, Config(Nothing))
            ' The program itself with NFS, before this process takes the single-instance port.
            ChildLog = RunChild()
            Directory.SetCurrentDirectory(Folder)
            Dim oThread As New Thread(Sub() mMain.Main(New String() {}))
            oThread.SetApartmentState(ApartmentState.STA)
            oThread.IsBackground = True
            oThread.Start()
            Wait(Function() frmMain IsNot Nothing AndAlso Not frmMain.bLoading AndAlso frmMain.IsHandleCreated)
            ' The splash's Load shows the overlay after a last DoEvents; a start that never does leaves it False.
            Try
                Wait(Function() Ui(Function() frmMain.picChanOverlay.Visible), 20)
            Catch ex As TimeoutException
            End Try
            Ui(Sub() Loaded = String.Format("{0} {1} {2} {3} {4} {5}", CurrentDisplayMode, frmMain.Visible AndAlso frmMain.picChanOverlay.Visible, OriginalChannel, oChannels.Count, oShows.Count, strLoadingText))
        End SyncLock
    End Sub

    Private Function RunChild() As String
        Dim sDir As String = Path.Combine(Folder, "child")
        Directory.CreateDirectory(sDir)
        WriteFiles(sDir, Config(Nothing))
        Dim oInfo As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TVGViewer.exe") & """ NFS")
        oInfo.WorkingDirectory = sDir
        oInfo.UseShellExecute = False
        Dim sLog As String = Path.Combine(sDir, "ParsingDebug.txt")
        Using oChild As Process = Process.Start(oInfo)
            Try
                Wait(Function() File.Exists(sLog) AndAlso ReadShared(sLog).Contains("Loading Complete"))
            Finally
                oChild.Kill()
                oChild.WaitForExit()
            End Try
        End Using
        Return ReadShared(sLog)
    End Function

    Public Function ReadShared(ByVal sFile As String) As String
        Using sr As New StreamReader(New FileStream(sFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            Return sr.ReadToEnd()
        End Using
    End Function

    ''' <summary>
    ''' The shipped config with this test's channels, listings and scheduling; change edits it.
    ''' </summary>
    Public Function Config(ByVal change As Action(Of XmlDocument)) As String
        Dim oDoc As New XmlDocument
        oDoc.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "EPGConfig.xml"))
        Dim oRoot As XmlElement = oDoc.DocumentElement
        For Each oNd As XmlNode In oDoc.SelectNodes("//channel|//xmldata|//scheduling")
            oRoot.RemoveChild(oNd)
        Next
        Dim oFrag As XmlDocumentFragment = oDoc.CreateDocumentFragment()
        oFrag.InnerXml = "<xmldata type=""file"" format=""XMLTV"" path=""listings.xml"" start=""-1"" end=""2"" />" &
            "<channel epgkey=""one.test"" sschannel=""2"" shorttitle=""ONE"" longtitle=""Channel One"" />" &
            "<channel epgkey=""two.test"" sschannel=""7"" shorttitle=""TWO"" longtitle=""Channel Two"" />" &
            "<channel epgkey=""three.test"" sschannel=""9"" shorttitle=""THREE"" longtitle=""Channel Three"" />" &
            "<scheduling interface=""SS2"" bufferstart=""2"" bufferend=""5"" />"
        oRoot.AppendChild(oFrag)
        If change IsNot Nothing Then change(oDoc)
        Return oDoc.OuterXml
    End Function

    Public Function Listings(ByVal dFrom As Date, ByVal iHours As Integer) As String
        Dim sb As New Text.StringBuilder("<tv>")
        For c As Integer = 0 To Channels.Length - 1
            For h As Integer = 0 To iHours - 1
                Dim i As Integer = (h + c) Mod 4
                sb.AppendFormat("<programme start=""{0:yyyyMMddHHmmss}"" stop=""{1:yyyyMMddHHmmss}"" channel=""{2}""><title>{3}</title>{4}<desc>{3} number {5}</desc><category>{6}</category></programme>",
                    dFrom.AddHours(h), dFrom.AddHours(h + 1), Channels(c), Titles(i), If(i = 1, "<sub-title>Soups</sub-title>", ""), h, Categories(i))
            Next
        Next
        Return sb.ToString() & "</tv>"
    End Function

    Public Sub WriteFiles(ByVal sDir As String, ByVal sConfig As String)
        File.WriteAllText(Path.Combine(sDir, "EPGConfig.xml"), sConfig)
        ' The first listing wins a duplicate key; the unknown channel and bad date go to the log.
        File.WriteAllText(Path.Combine(sDir, "listings.xml"), Listings(BaseHour, 48).Replace("</tv>",
            String.Format("<programme start=""{0:yyyyMMddHHmmss}"" stop=""{1:yyyyMMddHHmmss}"" channel=""one.test""><title>Duplicate</title></programme>", BaseHour, BaseHour.AddHours(1)) &
            "<programme start=""20200101000000"" stop=""20200101010000"" channel=""mystery channel""><title>Unknown</title></programme>" &
            "<programme start=""notadate"" stop=""notadate"" channel=""three.test""><title>Undated</title></programme></tv>"))
        File.WriteAllText(Path.Combine(sDir, "ShowShifter.xml"), "<showshifter><channel number=""2"" name=""ONE"" /><channel number=""7"" name=""TWO"" />" &
            "<channel number=""9"" name=""THREE"" /><profile name=""HIGH QUALITY"" /><profile name=""LOW QUALITY"" /></showshifter>")
    End Sub

    ''' <summary>
    ''' Writes the test config again and reloads the guide from it, as after a start.
    ''' </summary>
    Public Sub Reload()
        File.WriteAllText("EPGConfig.xml", Config(Nothing))
        Ui(Sub() InitializeEPG(False))
    End Sub

    Public Sub Wait(ByVal condition As Func(Of Boolean), Optional ByVal iSeconds As Integer = 60)
        Dim dEnd As Date = Now.AddSeconds(iSeconds)
        Do Until condition()
            If Now > dEnd Then Throw New TimeoutException()
            Thread.Sleep(50)
        Loop
    End Sub

    Public Sub Ui(ByVal a As Action)
        frmMain.Invoke(a)
    End Sub

    Public Function Ui(Of T)(ByVal f As Func(Of T)) As T
        Return CType(frmMain.Invoke(f), T)
    End Function

    ''' <summary>
    ''' Paints the surface of the current mode now.
    ''' </summary>
    Public Sub Repaint()
        Ui(Sub()
               frmMain.RePaintMain()
               frmMain.pictureBox1.Refresh()
               frmMain.picChanOverlay.Refresh()
           End Sub)
    End Sub

    Public Sub Press(ByVal key As Keys)
        Ui(Sub() frmMain.Form1_KeyPress(frmMain, New KeyEventArgs(key)))
    End Sub

    ''' <summary>
    ''' A key whose handler opens a modal dialog: pressed without waiting; Finish waits for it.
    ''' </summary>
    Public Function Begin(ByVal key As Keys) As IAsyncResult
        Return frmMain.BeginInvoke(New Action(Sub() frmMain.Form1_KeyPress(frmMain, New KeyEventArgs(key))))
    End Function

    Public Sub Finish(ByVal ar As IAsyncResult)
        Wait(Function() ar.IsCompleted)
        frmMain.EndInvoke(ar)
    End Sub

    Public Function Dialog(Of T As Form)() As T
        Dim dlg As T = Nothing
        Wait(Function()
                 dlg = Ui(Function() Application.OpenForms.OfType(Of T)().LastOrDefault(Function(f) f.Visible))
                 Return dlg IsNot Nothing
             End Function, 20)
        Return dlg
    End Function

    ''' <summary>
    ''' Sends key to the open dialog of type T; with bCloses, waits until that dialog has gone, with
    ''' bOpens for nothing (its handler opens another dialog), else for its handler.
    ''' </summary>
    Public Function DialogKey(Of T As Form)(ByVal key As Keys, Optional ByVal bCloses As Boolean = True, Optional ByVal bOpens As Boolean = False) As T
        Dim dlg As T = Dialog(Of T)()
        Dim onKeyDown As MethodInfo = GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim ar As IAsyncResult = frmMain.BeginInvoke(New Action(Sub() onKeyDown.Invoke(dlg, New Object() {New KeyEventArgs(key)})))
        ' A closing key may open the next dialog before its handler returns.
        If bCloses Then
            Wait(Function() Ui(Function() dlg.IsDisposed OrElse Not dlg.Visible), 20)
        ElseIf Not bOpens Then
            Finish(ar)
        End If
        Return dlg
    End Function

    ''' <summary>
    ''' Presses a key that opens a frmDlg message and answers it; returns its title and message.
    ''' </summary>
    Public Function Answer(ByVal key As Keys, ByVal answerKey As Keys) As String
        Dim ar As IAsyncResult = Begin(key)
        Dim dlg As frmDlg = Dialog(Of frmDlg)()
        Dim sText As String = dlg.strTitle & ": " & dlg.strMessage
        DialogKey(Of frmDlg)(answerKey)
        Finish(ar)
        Return sText
    End Function

    ''' <summary>
    ''' The image as PNG bytes, to compare two drawings.
    ''' </summary>
    Public Function Png(ByVal oImage As Image) As Byte()
        Using ms As New MemoryStream
            oImage.Save(ms, Imaging.ImageFormat.Png)
            Return ms.ToArray()
        End Using
    End Function

    Public Function ShowOn(ByVal iChannel As Integer, ByVal dAt As Date) As TVShow
        Return CType(oShows(GetShowOn(Channels(iChannel), dAt, epgDraw.SearchCompare.InRange)), TVShow)
    End Function

    ''' <summary>
    ''' Puts the guide in Browse mode with the show on now on that channel selected.
    ''' </summary>
    Public Function SelectNow(ByVal iChannel As Integer) As TVShow
        Dim oShow As TVShow = ShowOn(iChannel, Now)
        Ui(Sub()
               CurrentDisplayMode = DisplayMode.Browse
               CurrentChannel = Channels(iChannel)
               CurrentShow = oShow.Key
               frmMain.RePaintMain()
           End Sub)
        Return oShow
    End Function
End Module
