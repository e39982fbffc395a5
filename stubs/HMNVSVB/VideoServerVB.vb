' STAND-IN: ShowShifter's video server (HMNVSVB.VideoServerVB), a host program these machines lack.
' It holds only the members the guide calls. Its channels and compression profiles come from
' ShowShifter.xml in the current directory (none without that file); each timed request is held
' as one event under the registry key that the guide's ssControl.GetSSEvents reads.
Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports System.Xml
Imports Microsoft.Win32

Public Interface IVideoChannel
    ReadOnly Property Name() As String
    ReadOnly Property Number() As Integer
End Interface

<ProgId("HMNVSVB.VideoServerVB")>
Public Class VideoServerVBClass
    Public Const EventsKey As String = "SOFTWARE\Home Media Networks\ShowShifter\Configuration\VideoModule\Events"

    Private Class VideoChannel
        Implements IVideoChannel
        Private ReadOnly sName As String
        Private ReadOnly iNumber As Integer

        Public Sub New(ByVal sChannelName As String, ByVal iChannelNumber As Integer)
            sName = sChannelName
            iNumber = iChannelNumber
        End Sub

        Public ReadOnly Property Name() As String Implements IVideoChannel.Name
            Get
                Return sName
            End Get
        End Property

        Public ReadOnly Property Number() As Integer Implements IVideoChannel.Number
            Get
                Return iNumber
            End Get
        End Property
    End Class

    Private ReadOnly oChannels As New List(Of IVideoChannel)
    Private ReadOnly oProfiles As New List(Of String)
    Private oCurrent As IVideoChannel

    Public Sub New()
        If Not IO.File.Exists("ShowShifter.xml") Then Return
        Dim oDoc As New XmlDocument
        oDoc.Load("ShowShifter.xml")
        For Each oNd As XmlNode In oDoc.SelectNodes("//channel")
            oChannels.Add(New VideoChannel(oNd.Attributes("name").Value, CInt(oNd.Attributes("number").Value)))
        Next
        For Each oNd As XmlNode In oDoc.SelectNodes("//profile")
            oProfiles.Add(oNd.Attributes("name").Value)
        Next
        ' The tuner starts on the first channel.
        If oChannels.Count > 0 Then oCurrent = oChannels(0)
    End Sub

    Public ReadOnly Property ChannelCount() As Integer
        Get
            Return oChannels.Count
        End Get
    End Property

    Public Function GetChannel(ByVal iIndex As Integer) As IVideoChannel
        Return oChannels(iIndex)
    End Function

    ''' <summary>
    ''' Nothing when there are no channels.
    ''' </summary>
    Public ReadOnly Property CurrentChannel() As IVideoChannel
        Get
            Return oCurrent
        End Get
    End Property

    Public ReadOnly Property CompressionProfileCount() As Integer
        Get
            Return oProfiles.Count
        End Get
    End Property

    Public Function GetCompressionProfile(ByVal iIndex As Integer) As String
        Return oProfiles(iIndex)
    End Function

    Public Sub RequestChannelChange(ByVal sChannel As String, ByVal iNumber As Integer)
        oCurrent = FindChannel(sChannel)
    End Sub

    Public Sub RequestTimedChannelChangeDATEEx(ByVal sChannel As String, ByVal sDevice As String, ByVal dStart As Date, ByVal sName As String, ByVal sCategory As String, ByVal sDescription As String)
        AddEvent(sChannel, dStart, 0, sName, sCategory, sDescription, "", "")
    End Sub

    Public Sub RequestTimedRecordingDATE(ByVal sChannel As String, ByVal sDevice As String, ByVal dStart As Date, ByVal iDuration As Integer, ByVal sName As String, ByVal sCategory As String, ByVal sDescription As String)
        AddEvent(sChannel, dStart, iDuration, sName, sCategory, sDescription, "", "")
    End Sub

    Public Sub RequestTimedRecordingDATEWithCompression(ByVal sChannel As String, ByVal sDevice As String, ByVal dStart As Date, ByVal iDuration As Integer, ByVal sName As String, ByVal sCategory As String, ByVal sDescription As String, ByVal sProfile As String, ByVal sFilename As String)
        If Not oProfiles.Contains(sProfile) Then Throw New ArgumentException("No such compression profile: " & sProfile)
        AddEvent(sChannel, dStart, iDuration, sName, sCategory, sDescription, sProfile, sFilename)
    End Sub

    ''' <summary>
    ''' Removes the event of that channel and start time; False when there was none.
    ''' </summary>
    Public Function RemoveDATE(ByVal sChannel As String, ByVal sDevice As String, ByVal dStart As Date) As Boolean
        Dim sKey As String = EventKey(sChannel, dStart)
        Using oEvents As RegistryKey = Registry.LocalMachine.CreateSubKey(EventsKey)
            If oEvents.OpenSubKey(sKey) Is Nothing Then Return False
            oEvents.DeleteSubKeyTree(sKey)
        End Using
        Return True
    End Function

    Private Function FindChannel(ByVal sChannel As String) As IVideoChannel
        For Each oChan As IVideoChannel In oChannels
            If oChan.Name = sChannel Then Return oChan
        Next
        Throw New ArgumentException("No such channel: " & sChannel)
    End Function

    ''' <summary>
    ''' One event per channel and start minute, e.g. "7-202612152030".
    ''' </summary>
    Private Function EventKey(ByVal sChannel As String, ByVal dStart As Date) As String
        Return FindChannel(sChannel).Number.ToString() & "-" & dStart.ToString("yyyyMMddHHmm")
    End Function

    Private Sub AddEvent(ByVal sChannel As String, ByVal dStart As Date, ByVal iDuration As Integer, ByVal sName As String, ByVal sCategory As String, ByVal sDescription As String, ByVal sProfile As String, ByVal sFilename As String)
        Dim sKey As String = EventKey(sChannel, dStart)
        Using oEvents As RegistryKey = Registry.LocalMachine.CreateSubKey(EventsKey)
            If oEvents.OpenSubKey(sKey) IsNot Nothing Then Throw New InvalidOperationException("An event is already held on " & sChannel & " at " & dStart.ToString())
            Using oEvent As RegistryKey = oEvents.CreateSubKey(sKey)
                oEvent.SetValue("Program Name", sName)
                oEvent.SetValue("Program Category", sCategory)
                oEvent.SetValue("Program Description", sDescription)
                oEvent.SetValue("Filename", sFilename)
                oEvent.SetValue("Compression Profile", sProfile)
                oEvent.SetValue("Duration", iDuration)
            End Using
        End Using
    End Sub
End Class
