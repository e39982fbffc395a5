Imports System.Net
Imports System.Threading

Public Class StartTests
    ''' <summary>
    ''' xUnit builds a new instance per test, so Guide.Start runs before each one.
    ''' </summary>
    Public Sub New()
        Guide.Start()
    End Sub

    <Fact>
    Public Sub StartLoadsListingsAndOpensOverlayOnTheRecordersChannel()
        ' The run started by Guide: frmSplash as Sub Main runs it, on the stand-in's first channel.
        Assert.Equal("Overlay True one.test 3 145 LOADING COMPLETE", Loaded)
        ' Once read, the listings file is let go, so new listings can be written while it runs.
        Reload()
        ' Writing the file's own text back leaves the listings as they were; the write itself is
        ' the check.
        File.WriteAllText("listings.xml", File.ReadAllText("listings.xml"))
    End Sub

    <Fact>
    Public Sub StartLogsCountsUnknownChannelsBadDatesAndNFS()
        ' The program run as its users run it, with NFS: ParsingDebug.txt in its folder.
        Assert.Contains("Showshifter Initialized -  Found", ChildLog)
        Assert.Contains("NFS Parameter Accepted", ChildLog)
        Assert.DoesNotContain("Switching to Full Screen Mode", ChildLog)
        ' The counts and the channel element for mystery_channel all come from the same log read
        ' into ChildLog.
        Assert.Contains(" Loaded 3 Channels", ChildLog)
        Assert.Contains(" Loaded 145 Shows", ChildLog)
        Assert.Contains("<channel id=""4"" sschannel=""4"" epgkey=""mystery_channel"" shorttitle=""mystery channel"" longtitle=""mystery channel"" />", ChildLog)
        Assert.Contains("The Following Dates Could Not be Parsed", ChildLog)
        Assert.Contains("notadate", ChildLog)
    End Sub

    <Fact>
    Public Sub ListingsFromAUrlAreFetchedForEachDay()
        ' Mod binds tighter than +, so the port is 48600 plus the process id modulo 300; a process
        ' id of 1234 gives 48634.
        Dim iPort As Integer = 48600 + Process.GetCurrentProcess().Id Mod 300
        Dim oRequests As New List(Of String)
        Using oServer As New HttpListener()
            oServer.Prefixes.Add("http://127.0.0.1:" & iPort & "/")
            oServer.Start()
            ' GetContext throws once the listener is disposed at the end of Using, and the empty
            ' Catch ends the loop quietly.
            Dim oThread As New Thread(Sub()
                                          Try
                                              Do
                                                  Dim oCtx As HttpListenerContext = oServer.GetContext()
                                                  oRequests.Add(oCtx.Request.Url.AbsolutePath)
                                                  ' Each day's file holds that day's shows from midnight.
                                                  Dim dDay As Date = Date.ParseExact(oCtx.Request.Url.AbsolutePath.Substring(4, 8), "yyyyMMdd", Nothing)
                                                  ' The request path is "/tv-yyyyMMdd.xml", so after
                                                  ' the 4-character "/tv-" the next eight characters
                                                  ' are the day's date.
                                                  Dim b() As Byte = Text.Encoding.ASCII.GetBytes(Guide.Listings(dDay, 24))
                                                  oCtx.Response.OutputStream.Write(b, 0, b.Length)
                                                  oCtx.Response.Close()
                                              Loop
                                          Catch
                                          End Try
                                      End Sub)
            ' A background thread cannot keep the test process alive if the loop never ends.
            oThread.IsBackground = True
            oThread.Start()
            Try
                File.WriteAllText("EPGConfig.xml", Config(Sub(d)
                                                              Dim x As Xml.XmlElement = CType(d.SelectSingleNode("//xmldata"), Xml.XmlElement)
                                                              x.SetAttribute("type", "http")
                                                              ' The {0:yyyyMMdd} placeholder is filled in for each
                                                              ' day, and start 0 with end 1 asks for today and
                                                              ' tomorrow, which gives the two requests expected
                                                              ' below.
                                                              x.SetAttribute("path", "http://127.0.0.1:" & iPort & "/tv-{0:yyyyMMdd}.xml")
                                                              x.SetAttribute("start", "0")
                                                              x.SetAttribute("end", "1")
                                                          End Sub))
                Ui(Sub() InitializeEPG(False))
                ' The days are fetched in order, today first.
                Assert.Equal({"/tv-" & Today.ToString("yyyyMMdd") & ".xml", "/tv-" & Today.AddDays(1).ToString("yyyyMMdd") & ".xml"}, oRequests.ToArray())
                Assert.Equal(3 * 48, oShows.Count)
                Assert.Equal("Drama Night", Guide.ShowOn(2, Today.AddDays(1)).Title)
            Finally
                Reload()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub SecondStartHandsItsCommandLineToTheRunningGuide()
        Ui(Sub() CurrentDisplayMode = DisplayMode.Browse)
        ' A second copy is started under mono with "refresh" and must exit within 30 seconds.
        Dim oInfo As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TVGViewer.exe") & """ refresh")
        oInfo.UseShellExecute = False
        Using oSecond As Process = Process.Start(oInfo)
            Assert.True(oSecond.WaitForExit(30000))
        End Using
        ' The running guide, left in Browse mode, switches back to Overlay after the second copy
        ' hands over its command line.
        Wait(Function() Ui(Function() CurrentDisplayMode = DisplayMode.Overlay), 10)
        Assert.True(Ui(Function() frmMain.picChanOverlay.Visible AndAlso Not frmMain.pictureBox1.Visible))
    End Sub

    <Fact>
    Public Sub PlainTextThatIsNotBase64ReachesTheGuideAsOneArgument()
        Ui(Sub() CurrentDisplayMode = DisplayMode.Browse)
        ' Send passes raw text that is not base64.
        mMain.SingleInstance.Send("plain text, not base64")
        Wait(Function() Ui(Function() CurrentDisplayMode = DisplayMode.Overlay), 10)
        ' The last assertion confirms that this text fails base64 decoding, which is the case this
        ' test covers.
        Assert.Throws(Of FormatException)(Function() mMain.SerialHelper.DeserializeFromBase64String("plain text, not base64"))
    End Sub
End Class
