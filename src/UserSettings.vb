' Holds the display settings of a programme guide (fonts, background colours, layout sizes and
' screen regions) and fills them from an XML configuration document. UserFontSettings owns every
' value as a public field with a built-in default, and LoadFromEPGConfig overwrites those fields
' from font, skin, preset, region and color elements, matching on each element's id attribute.
' UserSettingsColor and UserSettingsFonts hold no values of their own. Their categorised
' properties read and write straight through to one shared UserFontSettings instance, so an edit
' made through either wrapper changes the same object the loader filled.
Option Strict On
Option Explicit On

Imports System.Xml
Imports System.Drawing.Drawing2D
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.ComponentModel

''' <summary>
''' Exposes the channel font of a UserFontSettings as a categorised property; the parameterless
''' constructor leaves the target unset.
''' </summary>
Public Class UserSettingsFonts
    ''' <summary>
    ''' Must be assigned before Channel is read or written, because both accessors dereference it
    ''' and would throw a NullReferenceException while it is Nothing.
    ''' </summary>
    Public _UserFontSettings As UserFontSettings

    Sub New()
    End Sub

    <Category("Font")> _
    Property Channel() As Font
        Get
            ' Returns the CoreFont held by the shared channel UserFont, so the value comes from
            ' whatever LoadFromXMLSetting last put there.
            Return _UserFontSettings.channel.CoreFont
        End Get
        Set(ByVal Value As Font)
            _UserFontSettings.channel.CoreFont = Value
        End Set
    End Property


End Class

''' <summary>
''' Groups the background colours under one Colors category as plain pass-through properties; every
''' getter and setter touches only the matching field of the wrapped UserFontSettings.
''' </summary>
Public Class UserSettingsColor
    Public _UserFontSettings As UserFontSettings

    ''' <summary>
    ''' Keeps the reference it is given, since UserFontSettings is a class, so every property setter
    ''' below changes the caller's instance and not a copy.
    ''' </summary>
    Sub New(ByVal i_UserFontSettings As UserFontSettings)
        _UserFontSettings = i_UserFontSettings
    End Sub
    ''' <summary>
    ''' The Category attribute is read by property-browsing components such as a PropertyGrid to
    ''' group this entry with the other colours; it has no effect on the stored value.
    ''' </summary>
    <Category("Colors")> _
    Property Main_Selected() As Color
        Get
            Return _UserFontSettings.main_Back_Selected
        End Get
        Set(ByVal Value As Color)
            _UserFontSettings.main_Back_Selected = Value
        End Set
    End Property

    <Category("Colors")> _
    Property Main() As Color
        Get
            Return _UserFontSettings.main_Back
        End Get
        Set(ByVal Value As Color)
            _UserFontSettings.main_Back = Value
        End Set
    End Property

    <Category("Colors")> _
    Property Channel() As Color
        Get
            Return _UserFontSettings.channel_Back
        End Get
        Set(ByVal Value As Color)
            _UserFontSettings.channel_Back = Value
        End Set
    End Property

    <Category("Colors")> _
    Property Programme() As System.Drawing.Color
        Get
            Return _UserFontSettings.programme_Back

        End Get
        Set(ByVal Value As System.Drawing.Color)
            _UserFontSettings.programme_Back = Value
        End Set
    End Property

    <Category("Colors")> _
    Property Favorite() As System.Drawing.Color
        Get
            Return _UserFontSettings.favorite_Back
        End Get
        Set(ByVal Value As System.Drawing.Color)
            _UserFontSettings.favorite_Back = Value
        End Set
    End Property

    <Category("Colors")> _
    Property Scheduled() As System.Drawing.Color
        Get
            Return _UserFontSettings.scheduled_Back
        End Get
        Set(ByVal Value As System.Drawing.Color)
            _UserFontSettings.scheduled_Back = Value
        End Set
    End Property

    <Category("Colors")> _
    Property Reminder() As System.Drawing.Color
        Get
            Return _UserFontSettings.reminder_Back
        End Get
        Set(ByVal Value As System.Drawing.Color)
            _UserFontSettings.reminder_Back = Value
        End Set
    End Property

    ''' <summary>
    ''' Each _Selected property pairs with its unselected property above, and the loader always sets
    ''' both from one color element.
    ''' </summary>
    <Category("Colors")> _
    Property Channel_Selected() As System.Drawing.Color
        Get
            Return _UserFontSettings.channel_Back_Selected
        End Get
        Set(ByVal Value As System.Drawing.Color)
            _UserFontSettings.channel_Back_Selected = Value
        End Set
    End Property


    <Category("Colors")> _
    Property Programme_Selected() As System.Drawing.Color
        Get
            Return _UserFontSettings.programme_Back_Selected
        End Get
        Set(ByVal Value As System.Drawing.Color)
            _UserFontSettings.programme_Back_Selected = Value
        End Set
    End Property

    <Category("Colors")> _
    Property Favorite_Selected() As System.Drawing.Color
        Get
            Return _UserFontSettings.favorite_Back_Selected
        End Get
        Set(ByVal Value As System.Drawing.Color)
            _UserFontSettings.favorite_Back_Selected = Value
        End Set
    End Property

    <Category("Colors")> _
    Property Scheduled_Selected() As System.Drawing.Color
        Get
            Return _UserFontSettings.scheduled_Back_Selected
        End Get
        Set(ByVal Value As System.Drawing.Color)
            _UserFontSettings.scheduled_Back_Selected = Value
        End Set
    End Property

     <Category("Colors")> _
    Property Reminder_Selected() As System.Drawing.Color
        Get
            Return _UserFontSettings.reminder_Back_Selected
        End Get
        Set(ByVal Value As System.Drawing.Color)
            _UserFontSettings.reminder_Back_Selected = Value
        End Set
    End Property


End Class 'UserSettingsColor

''' <summary>
''' Central settings object: public fields carry the defaults, the UI_ properties expose the
''' colours, and LoadFromEPGConfig replaces any field whose element and id appear in the
''' configuration.
''' </summary>
Public Class UserFontSettings

    ''' <summary>
    ''' Becomes True only when a skin element with id solidform has a value of true in any letter
    ''' case.
    ''' </summary>
    Public epgSkinSolid As Boolean = False
    Public pdFullScreen As New ProgramDisplay
    Public pdOverlay As New ProgramDisplay
    ''' <summary>
    ''' These initial values apply only when no matching preset element exists; a preset element
    ''' without a value attribute takes the loader's fallback instead, which is often different, for
    ''' example channelheight falls back to 66 rather than 32.
    ''' </summary>
    Public epgChannelHeight As Integer = 32
    Public epgTimeslotWidth As Integer = 200
    Public epgTimeslotMinutes As Integer = 200
    Public epgChannelPadding As Integer = 2
    Public epgShowPadding As Integer = 3
    Public epgResultsHeight As Integer = 36
    Public epgOverlaySmall As Integer = 3
    Public epgOverlayMedium As Integer = 16
    Public epgOverlayLarge As Integer = 36

    Public cMaxTimeslots As Integer = 3
    Public cMaxChannels As Integer = 5

    Public cMaxMinutesDisplayed As Integer = 5

    Public cMinuteWidth As Double = 5
    Public cTimeSlotSize As Double = 5

    ''' <summary>
    ''' Each font below is filled from a font element whose id matches its name, using
    ''' DefaultUserFont as the base passed to LoadFromXMLSetting.
    ''' </summary>
    Public overlay_tvchannel As New UserFont
    Public title As New UserFont
    Public time As New UserFont
    Public line1 As New UserFont
    Public line2 As New UserFont
    Public channel_header As New UserFont
    Public timeline As New UserFont
    Public channel As New UserFont
    Public programme_title As New UserFont
    Public results_programme_title As New UserFont
    Public results_header As New UserFont
    Public bigtime As New UserFont
    Public DefaultUserFont As New UserFont
    ''' <summary>
    ''' FromArgb(0) has alpha, red, green and blue all zero, so these colours are fully transparent
    ''' until a color element replaces them with an opaque value.
    ''' </summary>
    Public channel_Back As System.Drawing.Color = Color.FromArgb(0)
    Public programme_Back As System.Drawing.Color = Color.FromArgb(0)
    Public favorite_Back As System.Drawing.Color = Color.FromArgb(0)
    Public scheduled_Back As System.Drawing.Color = Color.FromArgb(0)
    Public reminder_Back As System.Drawing.Color = Color.FromArgb(0)

    Public channel_Back_Selected As System.Drawing.Color = Color.FromArgb(0)
    Public programme_Back_Selected As System.Drawing.Color = Color.FromArgb(0)
    Public favorite_Back_Selected As System.Drawing.Color = Color.FromArgb(0)
    Public scheduled_Back_Selected As System.Drawing.Color = Color.FromArgb(0)
    Public reminder_Back_Selected As System.Drawing.Color = Color.FromArgb(0)

    Public main_Back As System.Drawing.Color = Color.FromArgb(0)
    Public main_Back_Selected As System.Drawing.Color = Color.FromArgb(0)

    ''' <summary>
    ''' The first argument is alpha, so these start fully transparent as well; a dlg_result element,
    ''' for instance, turns this into an opaque colour because the loader forces alpha to 255.
    ''' </summary>
    Public dlg_Result As System.Drawing.Color = Color.FromArgb(0, 0, 200, 0)
    Public dlg_Result_Selected As System.Drawing.Color = Color.FromArgb(0, 100, 240, 100)
    Public dlg_Error_Back As System.Drawing.Color = Color.FromArgb(0, 200, 0, 0)
    Public dlg_Error_Selected As System.Drawing.Color = Color.FromArgb(0, 240, 100, 100)
    Public dlg_Question_Back As System.Drawing.Color = Color.FromArgb(0, 0, 0, 200)
    Public dlg_Question_Selected As System.Drawing.Color = Color.FromArgb(0, 0, 0, 200)

    ''' <summary>
    ''' Every region starts as a 1 by 1 rectangle at the origin and is replaced by a new instance
    ''' when a region element with the matching id is loaded.
    ''' </summary>
    Public rgBrowse_channels As New ScalableRectangle(New Rectangle(0, 0, 1, 1), True, True, True, True)
    Public rgBrowse_results As New ScalableRectangle(New Rectangle(0, 0, 1, 1), True, True, True, True)
    Public rgBrowse_programback As New ScalableRectangle(New Rectangle(0, 0, 1, 1), True, True, True, True)
    Public rgNow_channels As New ScalableRectangle(New Rectangle(0, 0, 1, 1), True, True, True, True)
    Public rgNow_results As New ScalableRectangle(New Rectangle(0, 0, 1, 1), True, True, True, True)
    Public rgCB_channels As New ScalableRectangle(New Rectangle(0, 0, 1, 1), True, True, True, True)
    Public rgCB_results As New ScalableRectangle(New Rectangle(0, 0, 1, 1), True, True, True, True)
    Public rgCB_programback As New ScalableRectangle(New Rectangle(0, 0, 1, 1), True, True, True, True)
    Public rgSearch_Results As New ScalableRectangle(New Rectangle(0, 0, 1, 1), True, True, True, True)

    Public rgMiddle_Band As New ScalableRectangle(New Rectangle(0, 0, 1, 1), True, True, True, True)
    Public rgMain_BigTime As New ScalableRectangle(New Rectangle(0, 0, 1, 1), True, True, True, True)
    Public rgMain_Title As New ScalableRectangle(New Rectangle(0, 0, 1, 1), True, True, True, True)
    Public rgMain_ProgramTime As New ScalableRectangle(New Rectangle(0, 0, 1, 1), True, True, True, True)

    Public rgOverlay_programback As New ScalableRectangle(New Rectangle(0, 0, 1, 1), True, True, True, True)
    Public rgOverlay_TVChannel As New ScalableRectangle(New Rectangle(0, 0, 1, 1), True, True, True, True)
    ''' <summary>
    ''' No region id in the loader maps to rgChannel_Header or rgProgramme_Header, so these two keep
    ''' their initial 1 by 1 rectangle after loading.
    ''' </summary>
    Public rgChannel_Header As New ScalableRectangle(New Rectangle(0, 0, 1, 1), True, True, True, True)
    Public rgProgramme_Header As New ScalableRectangle(New Rectangle(0, 0, 1, 1), True, True, True, True)

#Region "User Settings"

    ''' <summary>
    ''' The UI_ properties expose the same fields that UserSettingsColor wraps, so a change through
    ''' either path is seen by both.
    ''' </summary>
    <Category("Colors")> _
     Property UI_Main_Back_Selected() As System.Drawing.Color
        Get
            Return main_Back_Selected
        End Get
        Set(ByVal Value As System.Drawing.Color)
            main_Back_Selected = Value
        End Set
    End Property
    <Category("Colors")> _
   Property UI_Main_Back() As System.Drawing.Color
        Get
            Return main_Back
        End Get
        Set(ByVal Value As System.Drawing.Color)
            main_Back = Value
        End Set
    End Property
    <Category("Colors")> _
  Property UI_channel_Back() As System.Drawing.Color
        Get
            Return channel_Back
        End Get
        Set(ByVal Value As System.Drawing.Color)
            channel_Back = Value
        End Set
    End Property

    <Category("Colors")> _
    Property UI_programme_Back() As System.Drawing.Color
        Get
            Return programme_Back
        End Get
        Set(ByVal Value As System.Drawing.Color)
            programme_Back = Value
        End Set
    End Property

    <Category("Colors")> _
    Property UI_favorite_Back() As System.Drawing.Color
        Get
            Return favorite_Back
        End Get
        Set(ByVal Value As System.Drawing.Color)
            favorite_Back = Value
        End Set
    End Property

    <Category("Colors")> _
    Property UI_scheduled_Back() As System.Drawing.Color
        Get
            Return scheduled_Back
        End Get
        Set(ByVal Value As System.Drawing.Color)
            scheduled_Back = Value
        End Set
    End Property

    <Category("Colors")> _
    Property UI_reminder_Back() As System.Drawing.Color
        Get
            Return reminder_Back
        End Get
        Set(ByVal Value As System.Drawing.Color)
            reminder_Back = Value
        End Set
    End Property

    <Category("Colors")> _
    Property UI_channel_Back_selected() As System.Drawing.Color
        Get
            Return channel_Back_Selected
        End Get
        Set(ByVal Value As System.Drawing.Color)
            channel_Back_Selected = Value
        End Set
    End Property

    <Category("Colors")> _
    Property UI_programme_Back_selected() As System.Drawing.Color
        Get
            Return programme_Back_Selected
        End Get
        Set(ByVal Value As System.Drawing.Color)
            programme_Back_Selected = Value
        End Set
    End Property

    <Category("Colors")> _
    Property UI_favorite_Back_Selected() As System.Drawing.Color
        Get
            Return favorite_Back_Selected
        End Get
        Set(ByVal Value As System.Drawing.Color)
            favorite_Back_Selected = Value
        End Set
    End Property

    <Category("Colors")> _
    Property UI_scheduled_Back_selected() As System.Drawing.Color
        Get
            Return scheduled_Back_Selected
        End Get
        Set(ByVal Value As System.Drawing.Color)
            scheduled_Back_Selected = Value
        End Set
    End Property

    <Category("Colors")> _
    Property UI_reminder_Back_selected() As System.Drawing.Color
        Get
            Return reminder_Back_Selected
        End Get
        Set(ByVal Value As System.Drawing.Color)
            reminder_Back_Selected = Value
        End Set
    End Property


#End Region


    ''' <summary>
    ''' Makes five passes over the document, one per element name, and dispatches on each element's
    ''' id attribute. Elements with an unrecognised id, or with no id (which reads as unknown), are
    ''' ignored. Fields with no matching element keep their current values, so a second call layers
    ''' its settings over the first rather than resetting to defaults.
    ''' </summary>
    Public Sub LoadFromEPGConfig(ByVal oChDoc As XmlDocument)
        Dim idx As Integer
        Dim nNode As XmlNode

        ' The //font path matches font elements at any depth in the document, not only under the
        ' root.
        Dim oChNodes As XmlNodeList = oChDoc.SelectNodes("//font")
        Dim sName As String = ""
        Dim sPresetId As String
        Dim sFontId As String
        Dim sColorId As String
        Dim sRegionId As String
        ' The Count guard matters only for readability, because with a count of zero the loop
        ' would run from 0 to -1 and do nothing anyway.
        If oChNodes.Count > 0 Then
            For idx = 0 To oChNodes.Count - 1
                nNode = oChNodes.Item(idx)
                sFontId = EPGUtils.oXML.GetAttr(nNode, "id", "unknown")

                ' The default font is loaded without a base, and every other font is loaded
                ' against DefaultUserFont as it stands at that moment. A font element that comes
                ' before the default element in document order is therefore built on the default's
                ' earlier state.
                If sFontId = "default" Then
                    DefaultUserFont.LoadFromXMLSetting(nNode)
                ElseIf sFontId = "overlay_tvchannel" Then
                    overlay_tvchannel.LoadFromXMLSetting(nNode, DefaultUserFont)
                ElseIf sFontId = "programme_title" Then
                    programme_title.LoadFromXMLSetting(nNode, DefaultUserFont)
                ElseIf sFontId = "channel" Then
                    channel.LoadFromXMLSetting(nNode, DefaultUserFont)
                ElseIf sFontId = "title" Then
                    title.LoadFromXMLSetting(nNode, DefaultUserFont)
                ElseIf sFontId = "line1" Then
                    line1.LoadFromXMLSetting(nNode, DefaultUserFont)
                ElseIf sFontId = "line2" Then
                    line2.LoadFromXMLSetting(nNode, DefaultUserFont)
                ElseIf sFontId = "time" Then
                    time.LoadFromXMLSetting(nNode, DefaultUserFont)
                ElseIf sFontId = "bigtime" Then
                    bigtime.LoadFromXMLSetting(nNode, DefaultUserFont)
                ElseIf sFontId = "results_programme_title" Then
                    results_programme_title.LoadFromXMLSetting(nNode, DefaultUserFont)
                ElseIf sFontId = "results_header" Then
                    results_header.LoadFromXMLSetting(nNode, DefaultUserFont)
                ElseIf sFontId = "channel_header" Then
                    channel_header.LoadFromXMLSetting(nNode, DefaultUserFont)
                ElseIf sFontId = "timeline" Then
                    timeline.LoadFromXMLSetting(nNode, DefaultUserFont)
                End If
            Next
        End If

        oChNodes = Nothing

        ' Skin elements are scanned the same way, and only the solidform id has any effect.
        oChNodes = oChDoc.SelectNodes("//skin")

        If oChNodes.Count > 0 Then
            For idx = 0 To oChNodes.Count - 1
                nNode = oChNodes.Item(idx)
                sName = EPGUtils.oXML.GetAttr(nNode, "id", "unknown")

                If sName = "solidform" Then
                    ' The comparison ignores case, so True or TRUE give True, while values such as
                    ' 1 or yes give False and a missing attribute falls back to false.
                    Me.epgSkinSolid = EPGUtils.oXML.GetAttr(nNode, "value", "false").ToLower = "true"
                End If
            Next
        End If


        oChNodes = Nothing

        ' Presets are numeric sizes read as Long. The CInt calls are required under Option Strict
        ' and throw an OverflowException if a value lies outside the Integer range.
        oChNodes = oChDoc.SelectNodes("//preset")
        sName = ""
        If oChNodes.Count > 0 Then
            For idx = 0 To oChNodes.Count - 1
                nNode = oChNodes.Item(idx)
                sPresetId = EPGUtils.oXML.GetAttr(nNode, "id", "unknown")

                If sPresetId = "timeslot_width" Then
                    ' The fallback passed to GetAttrLong is used only when the element exists but
                    ' lacks a value attribute, and here it matches the field's initial 200.
                    Me.epgTimeslotWidth = CInt(EPGUtils.oXML.GetAttrLong(nNode, "value", 200))
                ElseIf sPresetId = "timeslot_minutes" Then
                    ' The fallback here is 30, while the field starts at 200, so a
                    ' timeslot_minutes element with no value attribute changes the field from 200
                    ' to 30.
                    Me.epgTimeslotMinutes = CInt(EPGUtils.oXML.GetAttrLong(nNode, "value", 30))
                ElseIf sPresetId = "channelheight" Then
                    Me.epgChannelHeight = CInt(EPGUtils.oXML.GetAttrLong(nNode, "value", 66))
                ElseIf sPresetId = "channelpadding" Then
                    Me.epgChannelPadding = CInt(EPGUtils.oXML.GetAttrLong(nNode, "value", 2))
                ElseIf sPresetId = "showpadding" Then
                    Me.epgShowPadding = CInt(EPGUtils.oXML.GetAttrLong(nNode, "value", 4))
                ElseIf sPresetId = "results_item_height" Then
                    Me.epgResultsHeight = CInt(EPGUtils.oXML.GetAttrLong(nNode, "value", 36))
                ElseIf sPresetId = "small_overlay_height" Then
                    ' The overlay fallbacks of 30, 130 and 300 differ from the field initialisers
                    ' of 3, 16 and 36, so the presence of the element alone changes these sizes.
                    Me.epgOverlaySmall = CInt(EPGUtils.oXML.GetAttrLong(nNode, "value", 30))
                ElseIf sPresetId = "medium_overlay_height" Then
                    Me.epgOverlayMedium = CInt(EPGUtils.oXML.GetAttrLong(nNode, "value", 130))
                ElseIf sPresetId = "large_overlay_height" Then
                    Me.epgOverlayLarge = CInt(EPGUtils.oXML.GetAttrLong(nNode, "value", 300))
                End If
            Next
        End If

        oChNodes = Nothing

        ' Regions are rebuilt from the element itself. Every branch passes the same 800 and 538 to
        ' the ScalableRectangle constructor, so changing either number means changing all fifteen
        ' calls alike.
        oChNodes = oChDoc.SelectNodes("//region")
        sName = ""
        If oChNodes.Count > 0 Then
            For idx = 0 To oChNodes.Count - 1
                nNode = oChNodes.Item(idx)
                sRegionId = EPGUtils.oXML.GetAttr(nNode, "id", "unknown")


                If sRegionId = "browse_channels" Then
                    ' Assignment replaces the field with a new object, so any code that kept a
                    ' reference to the previous rectangle still sees the old one.
                    Me.rgBrowse_channels = New ScalableRectangle(nNode, 800, 538)
                ElseIf sRegionId = "browse_results" Then
                    Me.rgBrowse_results = New ScalableRectangle(nNode, 800, 538)
                ElseIf sRegionId = "browse_programback" Then
                    Me.rgBrowse_programback = New ScalableRectangle(nNode, 800, 538)

                ElseIf sRegionId = "now_channels" Then
                    Me.rgNow_channels = New ScalableRectangle(nNode, 800, 538)
                ElseIf sRegionId = "now_results" Then
                    Me.rgNow_results = New ScalableRectangle(nNode, 800, 538)

                ElseIf sRegionId = "cb_channels" Then
                    Me.rgCB_channels = New ScalableRectangle(nNode, 800, 538)
                ElseIf sRegionId = "cb_results" Then
                    Me.rgCB_results = New ScalableRectangle(nNode, 800, 538)
                ElseIf sRegionId = "cb_programback" Then
                    Me.rgCB_programback = New ScalableRectangle(nNode, 800, 538)

                ElseIf sRegionId = "middle_band" Then
                    Me.rgMiddle_Band = New ScalableRectangle(nNode, 800, 538)
                ElseIf sRegionId = "main_bigtime" Then
                    Me.rgMain_BigTime = New ScalableRectangle(nNode, 800, 538)
                ElseIf sRegionId = "search_results" Then
                    Me.rgSearch_Results = New ScalableRectangle(nNode, 800, 538)

                ElseIf sRegionId = "overlay_programback" Then
                    Me.rgOverlay_programback = New ScalableRectangle(nNode, 800, 538)
                ElseIf sRegionId = "overlay_channel" Then
                    ' The configuration id is overlay_channel, but the field it fills is
                    ' rgOverlay_TVChannel.
                    Me.rgOverlay_TVChannel = New ScalableRectangle(nNode, 800, 538)


                ElseIf sRegionId = "main_title" Then
                    Me.rgMain_Title = New ScalableRectangle(nNode, 800, 538)

                ElseIf sRegionId = "main_programtime" Then
                    Me.rgMain_ProgramTime = New ScalableRectangle(nNode, 800, 538)


                End If
            Next
        End If

        oChNodes = Nothing

        ' Each color element sets a normal and a selected colour, taken from its value and
        ' selected attributes respectively.
        oChNodes = oChDoc.SelectNodes("//color")
        sName = ""
        If oChNodes.Count > 0 Then
            For idx = 0 To oChNodes.Count - 1
                nNode = oChNodes.Item(idx)
                sColorId = EPGUtils.oXML.GetAttr(nNode, "id", "unknown")
                If sColorId = "channel_back" Then
                    ' HexToInt turns the attribute text into an integer colour, and the outer
                    ' FromArgb(255, ...) replaces its alpha with 255, so the result is always
                    ' opaque. A missing attribute yields the #FFFFFF fallback, made opaque in the
                    ' same way.
                    Me.channel_Back = Color.FromArgb(255, Color.FromArgb(GDIUtils.HexToInt(EPGUtils.oXML.GetAttr(nNode, "value", "#FFFFFF"))))
                    ' A missing selected attribute falls back to #FFFFFF, not to the value colour
                    ' read on the line above, so the selected state does not inherit the normal
                    ' colour.
                    Me.channel_Back_Selected = Color.FromArgb(255, Color.FromArgb(GDIUtils.HexToInt(EPGUtils.oXML.GetAttr(nNode, "selected", "#FFFFFF"))))
                ElseIf sColorId = "programme_back" Then
                    Me.programme_Back = Color.FromArgb(255, Color.FromArgb(GDIUtils.HexToInt(EPGUtils.oXML.GetAttr(nNode, "value", "#FFFFFF"))))
                    Me.programme_Back_Selected = Color.FromArgb(255, Color.FromArgb(GDIUtils.HexToInt(EPGUtils.oXML.GetAttr(nNode, "selected", "#FFFFFF"))))
                ElseIf sColorId = "favorite_back" Then
                    Me.favorite_Back = Color.FromArgb(255, Color.FromArgb(GDIUtils.HexToInt(EPGUtils.oXML.GetAttr(nNode, "value", "#FFFFFF"))))
                    Me.favorite_Back_Selected = Color.FromArgb(255, Color.FromArgb(GDIUtils.HexToInt(EPGUtils.oXML.GetAttr(nNode, "selected", "#FFFFFF"))))
                ElseIf sColorId = "reminder_back" Then
                    Me.reminder_Back = Color.FromArgb(255, Color.FromArgb(GDIUtils.HexToInt(EPGUtils.oXML.GetAttr(nNode, "value", "#FFFFFF"))))
                    Me.reminder_Back_Selected = Color.FromArgb(255, Color.FromArgb(GDIUtils.HexToInt(EPGUtils.oXML.GetAttr(nNode, "selected", "#FFFFFF"))))
                ElseIf sColorId = "scheduled_back" Then
                    Me.scheduled_Back = Color.FromArgb(255, Color.FromArgb(GDIUtils.HexToInt(EPGUtils.oXML.GetAttr(nNode, "value", "#FFFFFF"))))
                    Me.scheduled_Back_Selected = Color.FromArgb(255, Color.FromArgb(GDIUtils.HexToInt(EPGUtils.oXML.GetAttr(nNode, "selected", "#FFFFFF"))))
                ElseIf sColorId = "main_back" Then
                    Me.main_Back = Color.FromArgb(255, Color.FromArgb(GDIUtils.HexToInt(EPGUtils.oXML.GetAttr(nNode, "value", "#FFFFFF"))))
                    Me.main_Back_Selected = Color.FromArgb(255, Color.FromArgb(GDIUtils.HexToInt(EPGUtils.oXML.GetAttr(nNode, "selected", "#FFFFFF"))))
                ElseIf sColorId = "dlg_error" Then
                    ' Dialog colours follow the same pattern, turning their transparent initial
                    ' values into opaque ones whenever the element is present.
                    Me.dlg_Error_Back = Color.FromArgb(255, Color.FromArgb(GDIUtils.HexToInt(EPGUtils.oXML.GetAttr(nNode, "value", "#FFFFFF"))))
                    Me.dlg_Error_Selected = Color.FromArgb(255, Color.FromArgb(GDIUtils.HexToInt(EPGUtils.oXML.GetAttr(nNode, "selected", "#FFFFFF"))))
                ElseIf sColorId = "dlg_question" Then
                    Me.dlg_Question_Back = Color.FromArgb(255, Color.FromArgb(GDIUtils.HexToInt(EPGUtils.oXML.GetAttr(nNode, "value", "#FFFFFF"))))
                    Me.dlg_Question_Selected = Color.FromArgb(255, Color.FromArgb(GDIUtils.HexToInt(EPGUtils.oXML.GetAttr(nNode, "selected", "#FFFFFF"))))
                ElseIf sColorId = "dlg_result" Then
                    Me.dlg_Result = Color.FromArgb(255, Color.FromArgb(GDIUtils.HexToInt(EPGUtils.oXML.GetAttr(nNode, "value", "#FFFFFF"))))
                    Me.dlg_Result_Selected = Color.FromArgb(255, Color.FromArgb(GDIUtils.HexToInt(EPGUtils.oXML.GetAttr(nNode, "selected", "#FFFFFF"))))
                End If
            Next
        End If

        oChNodes = Nothing

    End Sub
End Class
