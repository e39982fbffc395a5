''' <summary>
''' Paints the programme guide screens onto a Graphics the caller passes in: a time grid of shows
''' per channel, now and next lists, a single-channel browser, search results, a compact overlay
''' strip and dialog backgrounds. Layout starts in FixSizes, which turns the skin's regions into
''' pixel bounds for the main form, works out how many rows, timeslots and minutes fit, and then
''' rebuilds the program-description and overlay layouts. CreateSkinPanels must have filled oCPanel
''' and oIPanel before any paint routine runs. Each full-screen paint routine draws its region
''' backdrops, then its rows, then the selected show's details through DrawCurrentShow, and finally
''' the clock through drawBigTime. They all read and change the module-wide CurrentChannel,
''' CurrentShow, BaseChannel and BaseMinute, so painting can move the selection and the scroll
''' position. EnsureChannelVisible and EnsureShowVisible keep that window over the selection.
''' </summary>
Module epgDraw

    ''' <summary>
    ''' Indexes oCPanel: each value picks the skin box that CreateSkinPanels builds from the
    ''' matching skin colour. Every base state has a Selected twin, which is used for the
    ''' highlighted channel or show.
    ''' </summary>
    Public Enum PanelBackColors
        Channel
        Program
        Favorite
        Reminder
        Scheduled
        ChannelSelected
        ProgramSelected
        FavoriteSelected
        ReminderSelected
        ScheduledSelected
    End Enum

    ''' <summary>
    ''' Mode passed to GetShowOn. Callers here use InRange to find the show at a given time, dNext
    ''' to step forward from a time or a show's end, and dPrevious to step back from a show's start.
    ''' </summary>
    Public Enum SearchCompare
        InRange
        dNext
        dPrevious
    End Enum

    ''' <summary>
    ''' The order here must stay in step with the image list: each value is an image's index.
    ''' </summary>
    Public Enum IconStore
        more_left
        more_right
        timer
        changechannel_off
        changechannel_on
        heart
        pegged
        scheduled
        up
        down
        left_on
        right_on
        left_off
        right_off
        star
        check_off
        check_on
    End Enum

    ''' <summary>
    ''' Draws the overlay strip for CurrentChannel. It shows the channel panel with left and right
    ''' arrows, the channel number and title, and the clock, followed by either the show on now or a
    ''' notice that no guide data exists. All bounds come from oUFS.pdOverlay, so FixOverlaySizes
    ''' must have built that layout first.
    ''' </summary>
    Sub PaintOverlay(ByRef g As System.Drawing.Graphics, ByRef picChanOverlay As Control, ByRef imgIcons As ImageList)

        Dim iYOffset As Integer
        Dim rMain As New System.Drawing.Rectangle
        Dim bSelected As Boolean

        Dim curMinute As Integer

        ' With no current channel, the first key is taken. Without channels nothing is drawn.
        If CurrentChannel = "" Then
            If oChannels.Count > 0 Then
                CurrentChannel = oChannels.GetKey(0)
            Else
                Exit Sub
            End If
        End If

        ' Minutes since midnight; at 14:35 this is 875. Added to BaseDate, it gives the current
        ' clock time on BaseDate's day, and that is the time the show lookup uses.
        curMinute = Now.Minute + Now.Hour * 60
        Dim oChan As TVChannel
        Dim sNowShowKey As String

        Dim oShow As TVShow
        oChan = oChannels.Item(CurrentChannel)
        sNowShowKey = GetShowOn(oChan.Key, BaseDate.AddMinutes(curMinute), SearchCompare.InRange)

        ' The channel is drawn as selected only when CurrentChannel equals OriginalChannel and
        ' OriginalChannel is not empty.
        bSelected = ((OriginalChannel <> "") AndAlso (CurrentChannel = OriginalChannel))

        ' Text goes inside the channel bounds shrunk by the padding on every side, while the panel
        ' background fills the unshrunk bounds.
        rMain = System.Drawing.Rectangle.Inflate(oUFS.pdOverlay.Channel.NewBounds, -oUFS.epgChannelPadding, -oUFS.epgChannelPadding)
        oCPanel(IIf(bSelected = False, PanelBackColors.Channel, PanelBackColors.ChannelSelected)).Draw(g, oUFS.pdOverlay.Channel.NewBounds)

        'Draw the channel first
        iYOffset = rMain.Y
        ' An icon taller than the padded row is raised by half the difference so it sits centred
        ' on the row. For example, 32-pixel icons in a 20-pixel row start 6 pixels above rMain.Y.
        If imgIcons.ImageSize.Height > rMain.Height Then
            iYOffset = iYOffset - CInt((imgIcons.ImageSize.Height - rMain.Height) / 2)
        End If

        g.DrawImageUnscaled(imgIcons.Images(IconStore.more_left), rMain.X, iYOffset)
        g.DrawImageUnscaled(imgIcons.Images(IconStore.more_right), rMain.Right - imgIcons.ImageSize.Width, iYOffset)

        oUFS.overlay_tvchannel.Draw(g, " " & oChan.MapChannel.ToString & " : " & oChan.Title, rMain, True, , bSelected)

        'Draw the big time
        drawBigTime(g)

        ' The change-channel icon sits just right of the left arrow, and it is left out when the
        ' channel is drawn as selected.
        If Not bSelected Then
            g.DrawImageUnscaled(imgIcons.Images(IconStore.changechannel_on), rMain.X + imgIcons.ImageSize.Width, iYOffset)
        End If

        ' The key must be non-empty and present in oShows before the show is fetched. It then
        ' becomes CurrentShow, so that DrawCurrentShow renders it into the overlay layout rather
        ' than the full-screen one.
        If sNowShowKey <> "" AndAlso oShows.Contains(sNowShowKey) Then
            oShow = oShows.Item(sNowShowKey)
            CurrentShow = oShow.Key
            CurrentChannel = oChan.Key
            DrawCurrentShow(g, oUFS.pdOverlay)
            oShow = Nothing
        Else
            oUFS.title.Draw(g, "<NO EPG INFORMATION AVAILABLE>", oUFS.pdOverlay.Title.NewBounds, , bSelected, False)
        End If

    End Sub

    ''' <summary>
    ''' Builds every skin box from the skin colours. The skin type on SkinBoxControl1 is changed
    ''' between groups of CreateSkinBox calls, so each group is built with the type current at that
    ''' point. The ten panel boxes use whatever type is current on entry, the three dialog
    ''' backgrounds use Bevel, and oIPanel(0) and the dialog headers use Inset.
    ''' </summary>
    Sub CreateSkinPanels()
        oCPanel(PanelBackColors.Channel) = frmMySplash.SkinBoxControl1.CreateSkinBox(oUFS.channel_Back)
        oCPanel(PanelBackColors.Favorite) = frmMySplash.SkinBoxControl1.CreateSkinBox(oUFS.favorite_Back)
        oCPanel(PanelBackColors.Program) = frmMySplash.SkinBoxControl1.CreateSkinBox(oUFS.programme_Back)
        oCPanel(PanelBackColors.Reminder) = frmMySplash.SkinBoxControl1.CreateSkinBox(oUFS.reminder_Back)
        oCPanel(PanelBackColors.Scheduled) = frmMySplash.SkinBoxControl1.CreateSkinBox(oUFS.scheduled_Back)
        oCPanel(PanelBackColors.ChannelSelected) = frmMySplash.SkinBoxControl1.CreateSkinBox(oUFS.channel_Back_Selected)
        oCPanel(PanelBackColors.FavoriteSelected) = frmMySplash.SkinBoxControl1.CreateSkinBox(oUFS.favorite_Back_Selected)
        oCPanel(PanelBackColors.ProgramSelected) = frmMySplash.SkinBoxControl1.CreateSkinBox(oUFS.programme_Back_Selected)
        oCPanel(PanelBackColors.ReminderSelected) = frmMySplash.SkinBoxControl1.CreateSkinBox(oUFS.reminder_Back_Selected)
        oCPanel(PanelBackColors.ScheduledSelected) = frmMySplash.SkinBoxControl1.CreateSkinBox(oUFS.scheduled_Back_Selected)
        frmMySplash.SkinBoxControl1.CurrentSkin = SkinBoxControl.SkinType.Bevel
        oDlgErr_Back = frmMySplash.SkinBoxControl1.CreateSkinBox(oUFS.dlg_Error_Back)
        oDlgOk_Back = frmMySplash.SkinBoxControl1.CreateSkinBox(oUFS.dlg_Result)
        oDlgQuestion_Back = frmMySplash.SkinBoxControl1.CreateSkinBox(oUFS.dlg_Question_Back)

        ' Each byte of the main background colour becomes a 0 to 1 factor: 255 gives 1.0 and 128
        ' gives about 0.5. SkinDirty is raised only after all three factors are set.
        frmMain.pictureBox1.RedShift = oUFS.main_Back.R / 255.0F
        frmMain.pictureBox1.BlueShift = oUFS.main_Back.B / 255.0F
        frmMain.pictureBox1.GreenShift = oUFS.main_Back.G / 255.0F
        frmMain.pictureBox1.SkinDirty = True

        frmMySplash.SkinBoxControl1.CurrentSkin = SkinBoxControl.SkinType.Inset

        ' A fixed dark blue inset box, independent of the skin colours. The paint routines use it
        ' as the backdrop for the list, result and description regions.
        oIPanel(0) = frmMySplash.SkinBoxControl1.CreateSkinBox(Color.FromArgb(0, 0, 150))

        oDlgErr_Hdr = frmMySplash.SkinBoxControl1.CreateSkinBox(oUFS.dlg_Error_Selected)
        oDlgOk_Hdr = frmMySplash.SkinBoxControl1.CreateSkinBox(oUFS.dlg_Result_Selected)
        oDlgQuestion_Hdr = frmMySplash.SkinBoxControl1.CreateSkinBox(oUFS.dlg_Question_Selected)

    End Sub

    ''' <summary>
    ''' Sizes the overlay picture box from CurrentOverlaySize and places its bottom 20 pixels above
    ''' the primary screen's bottom edge. It then builds oUFS.pdOverlay by cloning the full-screen
    ''' layout at the overlay's size and recomputing the channel, description and program-time
    ''' bounds. The Hidden case only hides the box, so its height and top stay as they were while
    ''' the layout below is still recomputed from them.
    ''' </summary>
    Sub FixOverlaySizes(ByVal OSize As OverlaySize)

        Dim iSHeight As Integer = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height
        Dim iTopGap As Integer
        With frmMain
            iTopGap = 20

            Select Case CurrentOverlaySize
                Case OverlaySize.Hidden
                    .picChanOverlay.Visible = False
                Case OverlaySize.Small
                    .picChanOverlay.Height = oUFS.epgOverlaySmall
                    ' For example, a 1080-pixel screen and a 120-pixel small overlay give Top =
                    ' 1080 - 20 - 120 = 940.
                    .picChanOverlay.Top = iSHeight - iTopGap - oUFS.epgOverlaySmall
                Case OverlaySize.Medium
                    .picChanOverlay.Height = oUFS.epgOverlayMedium
                    .picChanOverlay.Top = iSHeight - iTopGap - oUFS.epgOverlayMedium
                Case OverlaySize.Large
                    .picChanOverlay.Height = oUFS.epgOverlayLarge
                    .picChanOverlay.Top = iSHeight - iTopGap - oUFS.epgOverlayLarge
            End Select

            oUFS.pdOverlay = oUFS.pdFullScreen.Clone(New Rectangle(0, 0, .picChanOverlay.Width, .picChanOverlay.Height))

            ' Both overlay regions take the small overlay height as their BaseHeight before
            ' GetNewRect maps them into the overlay's current rectangle, whatever size is chosen.
            oUFS.rgOverlay_TVChannel.BaseHeight = oUFS.epgOverlaySmall
            oUFS.pdOverlay.Channel.NewBounds = oUFS.rgOverlay_TVChannel.GetNewRect(New Rectangle(0, 0, .picChanOverlay.Width, .picChanOverlay.Height))

            oUFS.rgOverlay_programback.BaseHeight = oUFS.epgOverlaySmall
            oUFS.pdOverlay.Description.NewBounds = oUFS.rgOverlay_programback.GetNewRect(New Rectangle(0, 0, .picChanOverlay.Width, .picChanOverlay.Height))

            oUFS.pdOverlay.ProgramTime.AnchorBottom = False
            oUFS.pdOverlay.ProgramTime.NewBounds = _
                oUFS.pdOverlay.ProgramTime.GetNewRect(New Rectangle(0, 0, .picChanOverlay.Width, .picChanOverlay.Height))

        End With
    End Sub


    ''' <summary>
    ''' Copies the main screen's title, time, description and clock regions into pdFullScreen and
    ''' carves an additional-info strip out of the bottom of the description region. It then has
    ''' pdFullScreen resize everything to pictureBox1's current size.
    ''' </summary>
    Sub FixProgramDescriptions()
        With oUFS.pdFullScreen
            .ShowChannel = False
            .Title.OrigBounds = oUFS.rgMain_Title.OrigBounds
            .ProgramTime.OrigBounds = oUFS.rgMain_ProgramTime.OrigBounds
            .Description.OrigBounds = oUFS.rgBrowse_programback.OrigBounds
            .BigTime.OrigBounds = oUFS.rgMain_BigTime.OrigBounds
            ' The strip takes the description's X and width and the program-time row's height, and
            ' is placed so its bottom meets the description's bottom. For example, a description
            ' from Y 400 to 600 with a 30-pixel time row gives a strip starting at Y 570.
            .AdditionalInfo.OrigBounds = .Description.OrigBounds
            .AdditionalInfo.OrigBounds.Height = oUFS.rgMain_ProgramTime.OrigBounds.Height
            .AdditionalInfo.OrigBounds.Y = .Description.OrigBounds.Bottom - .AdditionalInfo.OrigBounds.Height

            .ResizeProgramDisplay(New Rectangle(0, 0, frmMain.pictureBox1.Width, frmMain.pictureBox1.Height))

        End With
    End Sub
    ''' <summary>
    ''' Maps every skin region onto the main form's size, except the two overlay regions, which are
    ''' mapped against the small overlay height. It then derives how many channel rows, timeslots
    ''' and minutes fit, and rebuilds the description and overlay layouts. Every paint routine reads
    ''' these counts, so this must run after any size change and before the next paint.
    ''' </summary>
    Sub FixSizes(ByVal picMain As Control)
        Dim MainWidth As Integer = frmMain.Width
        Dim MainHeight As Integer = frmMain.Height

        oUFS.rgBrowse_channels.NewBounds = oUFS.rgBrowse_channels.GetNewRect(New Rectangle(0, 0, MainWidth, MainHeight))
        oUFS.rgBrowse_results.NewBounds = oUFS.rgBrowse_results.GetNewRect(New Rectangle(0, 0, MainWidth, MainHeight))
        oUFS.rgBrowse_programback.NewBounds = oUFS.rgBrowse_programback.GetNewRect(New Rectangle(0, 0, MainWidth, MainHeight))
        oUFS.rgNow_channels.NewBounds = oUFS.rgNow_channels.GetNewRect(New Rectangle(0, 0, MainWidth, MainHeight))
        oUFS.rgNow_results.NewBounds = oUFS.rgNow_results.GetNewRect(New Rectangle(0, 0, MainWidth, MainHeight))

        oUFS.rgCB_channels.NewBounds = oUFS.rgCB_channels.GetNewRect(New Rectangle(0, 0, MainWidth, MainHeight))
        oUFS.rgCB_results.NewBounds = oUFS.rgCB_results.GetNewRect(New Rectangle(0, 0, MainWidth, MainHeight))
        oUFS.rgCB_programback.NewBounds = oUFS.rgCB_programback.GetNewRect(New Rectangle(0, 0, MainWidth, MainHeight))

        oUFS.rgSearch_Results.NewBounds = oUFS.rgSearch_Results.GetNewRect(New Rectangle(0, 0, MainWidth, MainHeight))

        oUFS.rgMiddle_Band.NewBounds = oUFS.rgMiddle_Band.GetNewRect(New Rectangle(0, 0, MainWidth, MainHeight))

        oUFS.rgOverlay_programback.NewBounds = oUFS.rgOverlay_programback.GetNewRect(New Rectangle(0, 0, MainWidth, oUFS.epgOverlaySmall))
        oUFS.rgOverlay_TVChannel.NewBounds = oUFS.rgOverlay_TVChannel.GetNewRect(New Rectangle(0, 0, MainWidth, oUFS.epgOverlaySmall))

        oUFS.rgMain_BigTime.NewBounds = oUFS.rgMain_BigTime.GetNewRect(New Rectangle(0, 0, MainWidth, MainHeight))
        oUFS.rgMain_ProgramTime.NewBounds = oUFS.rgMain_ProgramTime.GetNewRect(New Rectangle(0, 0, MainWidth, MainHeight))
        oUFS.rgMain_Title.NewBounds = oUFS.rgMain_Title.GetNewRect(New Rectangle(0, 0, MainWidth, MainHeight))

        ' The header takes the middle band's vertical position and height but the horizontal
        ' extent of the channel list, so it lines up over that column.
        With oUFS.rgChannel_Header
            'Fake this animal out...
            .NewBounds = oUFS.rgMiddle_Band.NewBounds
            .NewBounds.X = oUFS.rgBrowse_channels.NewBounds.X
            .NewBounds.Width = oUFS.rgBrowse_channels.NewBounds.Width
        End With
        ' The same is done for the programme header, which lines up over the results column.
        With oUFS.rgProgramme_Header
            'Fake this animal out...
            .NewBounds = oUFS.rgMiddle_Band.NewBounds
            .NewBounds.X = oUFS.rgBrowse_results.NewBounds.X
            .NewBounds.Width = oUFS.rgBrowse_results.NewBounds.Width
        End With

        ' Channel rows that fit, less one; 600 / 40 = 15 gives 14. CInt rounds to nearest, so 610
        ' / 40 = 15.25 also gives 14.
        oUFS.cMaxChannels = CInt(oUFS.rgBrowse_channels.NewBounds.Height / oUFS.epgChannelHeight) - 1
        ' Fix truncates. A 700-pixel results width with 100-pixel slots gives 7 + 1 = 8, and
        ' paintMain labels slots 0 to cMaxTimeslots - 2.
        oUFS.cMaxTimeslots = Fix(oUFS.rgBrowse_results.NewBounds.Width / oUFS.epgTimeslotWidth) + 1
        ' Minutes visible across the results width. With 100-pixel, 30-minute slots, a minute is
        ' about 3.33 pixels, so 700 pixels show 210 minutes.
        oUFS.cMaxMinutesDisplayed = Fix(oUFS.rgBrowse_results.NewBounds.Width / (oUFS.epgTimeslotWidth / oUFS.epgTimeslotMinutes))
        ' Pixels per minute, which DrawShows multiplies by minute offsets to get box positions and
        ' widths.
        oUFS.cMinuteWidth = oUFS.epgTimeslotWidth / oUFS.epgTimeslotMinutes
        oUFS.cTimeSlotSize = oUFS.rgBrowse_results.NewBounds.Width

        FixProgramDescriptions()
        FixOverlaySizes(CurrentOverlaySize)

    End Sub

    ''' <summary>
    ''' Draws the clock as an abbreviated day name and a 12-hour time in upper case, such as TUE
    ''' 07:45 PM in an English culture, inside the padded big-time region.
    ''' </summary>
    Sub drawBigTime(ByVal g As System.Drawing.Graphics)
        oUFS.bigtime.Draw(g, Now.ToString("ddd  hh:mm tt").ToUpper, Rectangle.Inflate(oUFS.rgMain_BigTime.NewBounds, -oUFS.epgChannelPadding, -oUFS.epgChannelPadding), True, , False)
    End Sub
    ''' <summary>
    ''' Draws the channel list. In ChannelBrowser mode it also fills the results column, for the
    ''' highlighted channel, with a vertical list of the previous show, the current one and the
    ''' shows after it. It then draws the selected show's details and the clock. The show on now on
    ''' that channel becomes CurrentShow, and its channel becomes CurrentChannel.
    ''' </summary>
    Sub paintChannelBrowser(ByRef g As System.Drawing.Graphics, ByRef picMain As Control, ByRef imgIcons As ImageList)
        oIPanel(0).Draw(g, oUFS.rgCB_channels.NewBounds)
        oIPanel(0).Draw(g, oUFS.rgCB_results.NewBounds)
        oIPanel(0).Draw(g, oUFS.rgCB_programback.NewBounds)

        ' A translucent black band (alpha 100) darkens the middle strip, which is the vertical
        ' position the column headers take in FixSizes.
        Using oBand As New SolidBrush(Color.FromArgb(100, 0, 0, 0))
            g.FillRectangle(oBand, oUFS.rgMiddle_Band.NewBounds)
        End Using

        Dim sNowShowKey As String
        Dim curMinute As Integer
        Dim iChan As Integer

        If CurrentDisplayMode <> DisplayMode.SearchResults Then
            'Displays the channels
            Dim rMain As Rectangle

            rMain = Rectangle.Inflate(oUFS.rgCB_channels.NewBounds, -oUFS.epgChannelPadding, -oUFS.epgChannelPadding)
            rMain.Height = oUFS.epgChannelHeight
            Dim oChan As TVChannel
            ' Draws at most cMaxChannels rows starting at BaseChannel, and stops early at the end
            ' of the channel list.
            For iChan = BaseChannel To BaseChannel + oUFS.cMaxChannels - 1
                If iChan >= oChannels.Count Then Exit For
                oChan = GetChannelByIndex(iChan)
                ' The highlighted channel gets a thinner strip: a quarter of the row height is
                ' trimmed from the top and from the bottom, so a 40-pixel row gives a 20-pixel
                ' strip. The strip reaches right to the results column's left edge.
                If CurrentDisplayMode = DisplayMode.ChannelBrowser AndAlso oChan.Key = CurrentChannel Then
                    Dim rTemp As Rectangle
                    rTemp = Rectangle.Inflate(rMain, 0, -CInt(oUFS.epgChannelHeight / 4))
                    rTemp.Width = oUFS.rgCB_results.NewBounds.Left - oUFS.rgCB_channels.NewBounds.Left
                    oCPanel(PanelBackColors.ChannelSelected).Draw(g, rTemp)
                    DrawChannelAt(g, oChan, rMain, oChan.Key = CurrentChannel)
                Else
                    DrawChannelAt(g, oChan, rMain, oChan.Key = CurrentChannel)
                End If

                If oChan.Key = CurrentChannel AndAlso CurrentDisplayMode = DisplayMode.ChannelBrowser Then
                    Dim rChan As Rectangle
                    Dim rTP As Rectangle
                    Dim sTitle As String
                    Dim oShow As TVShow
                    Dim i As Integer
                    ' The results column is repainted blank so the per-channel show list replaces
                    ' anything drawn there earlier.
                    oIPanel(0).Draw(g, oUFS.rgCB_results.NewBounds)
                    oUFS.timeline.Draw(g, "CHANNEL BROWSER - " & oChan.Title, oUFS.rgProgramme_Header.NewBounds, False)

                    ' rTP is the first text row inside the results column, padded on every side.
                    ' Later rows are offset from it by multiples of epgChannelHeight: row 0 holds
                    ' the previous show, row 1 the current one, and rows 2 onward the following
                    ' shows.
                    rTP = New Rectangle(oUFS.rgCB_results.NewBounds.X + oUFS.epgChannelPadding, oUFS.rgCB_results.NewBounds.Y + oUFS.epgChannelPadding, oUFS.rgCB_results.NewBounds.Width - 2 * oUFS.epgChannelPadding, oUFS.epgChannelHeight - 2 * oUFS.epgChannelPadding)
                    rChan = rTP
                    curMinute = Now.Minute + Now.Hour * 60
                    sNowShowKey = GetShowOn(oChan.Key, Now, SearchCompare.InRange)
                    If sNowShowKey <> "" Then
                        If oShows.Contains(sNowShowKey) Then
                            oShow = oShows(sNowShowKey)
                            ' The previous show is looked up from two minutes before the current
                            ' show's start and drawn in row 0. Row 1 holds the current show, drawn
                            ' with the last flag set.
                            sTitle = GetShowOn(oChan.Key, oShow.StartTime.AddMinutes(-2), SearchCompare.dPrevious)
                            If sTitle <> "" Then
                                If oShows.Contains(sTitle) Then
                                    Dim oPrevShow As TVShow
                                    oPrevShow = oShows(sTitle)
                                    oUFS.results_programme_title.Draw(g, oPrevShow.StartTime.ToString("hh:mm tt  ") & oPrevShow.Title, rChan.X, rChan.Y, rChan.Width, , , False)
                                End If
                            End If

                            oUFS.results_programme_title.Draw(g, oShow.StartTime.ToString("hh:mm tt  ") & oShow.Title, rChan.X, rChan.Y + oUFS.epgChannelHeight * 1, rChan.Width, , , True)
                            ' Painting the browser moves the selection to the show on now on the
                            ' highlighted channel.
                            CurrentShow = oShow.Key
                            CurrentChannel = oShow.ChannelKey

                            ' The pass with i = -1 draws nothing and only advances oNextShow by
                            ' one show. Row 2 therefore receives the show found after the one
                            ' dNext returned here, and drawing continues down to row cMaxChannels
                            ' - 1.
                            sTitle = GetShowOn(oChan.Key, BaseDate.AddMinutes(curMinute), SearchCompare.dNext)
                            If sTitle <> "" Then
                                If oShows.Contains(sTitle) Then
                                    Dim oNextShow As TVShow
                                    oNextShow = oShows(sTitle)
                                    For i = -1 To oUFS.cMaxChannels - 3
                                        If i > -1 Then
                                            oUFS.results_programme_title.Draw(g, oNextShow.StartTime.ToString("hh:mm tt  ") & oNextShow.Title, rChan.X, rChan.Y + oUFS.epgChannelHeight * (i + 2), rChan.Width)
                                        End If
                                        ' Each step searches from two minutes after the drawn
                                        ' show's end. The loop ends at the first lookup that
                                        ' returns no key, or a key that is not in oShows.
                                        sTitle = GetShowOn(oChan.Key, oNextShow.EndTime.AddMinutes(2), SearchCompare.dNext)
                                        If (sTitle = "" Or Not oShows.Contains(sTitle)) Then Exit For
                                        oNextShow = oShows(sTitle)
                                    Next
                                End If
                            End If
                        End If
                    End If

                End If

                rMain.Y = rMain.Y + oUFS.epgChannelHeight
            Next
        End If

        ' Shared tail of the full-screen paint routines: the details of CurrentShow if one is set,
        ' otherwise a placeholder, and then the clock.
        If CurrentShow <> "" Then
            DrawCurrentShow(g, oUFS.pdFullScreen)
        Else
            oUFS.title.Draw(g, "<NO SHOW SELECTED>", oUFS.rgMain_Title.NewBounds, , , False)

        End If

        drawBigTime(g)
    End Sub


    ''' <summary>
    ''' Fills the results column with one full-width bar per visible channel. The bar shows the show
    ''' on now in ShowingNow mode, or otherwise the show that follows it. The routine then draws the
    ''' channel names, the selected show's details and the clock.
    ''' </summary>
    Sub paintNowNext(ByRef g As System.Drawing.Graphics, ByRef picMain As Control, ByRef imgIcons As ImageList)
        Dim sNowShowKey As String
        Dim curMinute As Integer
        Dim iChan As Integer


        oIPanel(0).Draw(g, oUFS.rgNow_channels.NewBounds)
        oIPanel(0).Draw(g, oUFS.rgNow_results.NewBounds)
        oIPanel(0).Draw(g, oUFS.rgBrowse_programback.NewBounds)

        Using oBand As New SolidBrush(Color.FromArgb(100, 0, 0, 0))
            g.FillRectangle(oBand, oUFS.rgMiddle_Band.NewBounds)
        End Using

        Dim oChan As TVChannel
        If CurrentDisplayMode = DisplayMode.ShowingNow Then
            Dim oShow As TVShow

            oUFS.timeline.Draw(g, "NOW SHOWING - " & Now.ToString("h:mm tt").ToUpper, oUFS.rgProgramme_Header.NewBounds, False)
            ' Bars are clipped to the results column. ResetClip below lifts the clip before the
            ' channel names are drawn.
            g.SetClip(oUFS.rgBrowse_results.NewBounds)
            curMinute = Now.Minute + Now.Hour * 60

            ' This loop runs to BaseChannel + cMaxChannels inclusive, one row more than the
            ' channel-name loop. DrawFullShow skips any channel at or past BaseChannel +
            ' cMaxChannels.
            For iChan = BaseChannel To BaseChannel + oUFS.cMaxChannels
                If iChan >= oChannels.Count Then Exit For
                oChan = GetChannelByIndex(iChan)
                sNowShowKey = GetShowOn(oChan.Key, BaseDate.AddMinutes(curMinute), SearchCompare.InRange)
                If sNowShowKey <> "" Then
                    If oShows.Contains(sNowShowKey) Then
                        oShow = oShows(sNowShowKey)

                        ' An empty CurrentChannel is taken by the first channel that has a show on
                        ' now. CurrentShow is filled only for the current channel, so an existing
                        ' selection is kept.
                        If CurrentChannel = "" Then CurrentChannel = oChan.Key
                        If CurrentShow = "" And CurrentChannel = oChan.Key Then
                            CurrentShow = sNowShowKey
                            CurrentChannel = oChan.Key
                        End If

                        DrawFullShow(g, oShow, oChan, picMain, imgIcons)
                        oShow = Nothing
                    End If
                End If
                oChan = Nothing

            Next

        Else
            Dim sNextStartTime As String
            Dim oShow As TVShow
            Dim NextMinute As Integer

            oUFS.timeline.Draw(g, "COMING UP NEXT", oUFS.rgProgramme_Header.NewBounds, False)
            NextMinute = Now.Minute + Now.Hour * 60
            For iChan = BaseChannel To BaseChannel + oUFS.cMaxChannels
                If iChan >= oChannels.Count Then Exit For
                oChan = GetChannelByIndex(iChan)
                sNowShowKey = GetShowOn(oChan.Key, BaseDate.AddMinutes(NextMinute), SearchCompare.InRange)
                If sNowShowKey <> "" AndAlso oShows.Contains(sNowShowKey) Then
                    oShow = oShows(sNowShowKey)
                    ' The following show is the one in range one minute after the current show
                    ' ends; a show ending at 20:00 finds whatever covers 20:01.
                    sNextStartTime = GetShowOn(oShow.ChannelKey, oShow.EndTime.AddMinutes(1), SearchCompare.InRange)
                    If sNextStartTime <> "" Then
                        oShow = oShows(sNextStartTime)

                        If CurrentChannel = "" Then CurrentChannel = oChan.Key
                        If CurrentShow = "" And CurrentChannel = oChan.Key Then
                            CurrentShow = oShow.Key
                            CurrentChannel = oChan.Key
                        End If
                        DrawFullShow(g, oShow, oChan, picMain, imgIcons)
                    End If
                    oShow = Nothing
                Else
                    sNowShowKey = GetShowOn(oChan.Key, Now, SearchCompare.dNext)
                End If

                oChan = Nothing

            Next

        End If

        'Draw the Channels
        g.ResetClip()

        If CurrentDisplayMode <> DisplayMode.SearchResults Then
            Dim rMain As Rectangle
            rMain = Rectangle.Inflate(oUFS.rgNow_channels.NewBounds, -oUFS.epgChannelPadding, -oUFS.epgChannelPadding)
            rMain.Height = oUFS.epgChannelHeight
            For iChan = BaseChannel To BaseChannel + oUFS.cMaxChannels - 1
                If iChan >= oChannels.Count Then Exit For
                oChan = GetChannelByIndex(iChan)
                DrawChannelAt(g, oChan, rMain, oChan.Key = CurrentChannel)
                rMain.Y = rMain.Y + oUFS.epgChannelHeight
            Next
        End If


        If CurrentShow <> "" Then
            DrawCurrentShow(g, oUFS.pdFullScreen)
        Else
            oUFS.title.Draw(g, "<NO SHOW SELECTED>", oUFS.pdFullScreen.Title.NewBounds, , , False)
        End If


        drawBigTime(g)
    End Sub

    ''' <summary>
    ''' Draws the results list held in olSearchResults under headings chosen by srMode, and takes
    ''' the list's current key as CurrentShow. It then draws that show's details and the clock.
    ''' Nothing is drawn when there are no channels.
    ''' </summary>
    Sub paintSearchResults(ByRef g As System.Drawing.Graphics, ByRef picMain As Control, ByRef imgIcons As ImageList)
        If oChannels.Count = 0 Then Exit Sub

        oIPanel(0).Draw(g, oUFS.rgSearch_Results.NewBounds)
        oIPanel(0).Draw(g, oUFS.rgBrowse_programback.NewBounds)

        Using oBand As New SolidBrush(Color.FromArgb(100, 0, 0, 0))
            g.FillRectangle(oBand, oUFS.rgMiddle_Band.NewBounds)
        End Using

        Dim sHdr1, sHDR2 As String

        sHDR2 = ""
        sHdr1 = ""
        ' Headings per mode; a mode not listed here leaves both headings empty. The count sits in
        ' placeholder {1}, so 12 results for the keyword news read 12 RESULTS FOUND FOR KEYWORD
        ' 'NEWS'.
        Select Case srMode
            Case SearchResultsMode.BrowseByCategory
                sHdr1 = "BROWSE BY CATEGORY"
                sHDR2 = String.Format("{1} Results found for Category(s): {0}", srCatList, srResults).ToUpper
            Case SearchResultsMode.Search
                sHdr1 = "KEYWORD SEARCH"
                sHDR2 = String.Format("{1} Results found for keyword '{0}'", srKeyword, srResults).ToUpper
            Case SearchResultsMode.Favorites
                sHdr1 = "BROWSE FAVORITES"
                sHDR2 = String.Format("{0} TV Shows Found", srResults).ToUpper
            Case SearchResultsMode.Reminders
                sHdr1 = "BROWSE REMINDERS"
                sHDR2 = String.Format("{0} TV Shows Found", srResults).ToUpper
            Case SearchResultsMode.Scheduled
                sHdr1 = "BROWSE SCHEDULED RECORDINGS"
                sHDR2 = String.Format("{0} Scheduled Recordings Found", srResults).ToUpper
            Case SearchResultsMode.OtherEpisodes
                sHdr1 = "BROWSE ALL SCREENINGS FOR TV SHOW"
                sHDR2 = String.Format("{1} Screenings were found for '{0}' ", srKeyword, srResults)
        End Select
        Dim rResults As Rectangle
        rResults = Rectangle.Inflate(oUFS.rgSearch_Results.NewBounds, -oUFS.epgChannelPadding, -oUFS.epgChannelPadding)
        ' The list area gives up one channel-row height at its bottom.
        rResults.Height = rResults.Height - oUFS.epgChannelHeight
        oUFS.results_header.Draw(g, sHDR2, oUFS.rgSearch_Results.NewBounds, True)

        oUFS.timeline.Draw(g, sHdr1, rResults.X, oUFS.rgProgramme_Header.NewBounds.Y, rResults.Width, True)

        olSearchResults.h = oUFS.epgResultsHeight
        olSearchResults.loc = rResults.Location
        olSearchResults.w = rResults.Width
        ' Items that fit, less one. A 500-pixel list with epgResultsHeight 40 gives CInt(12.5) -
        ' 1, and since CInt rounds halves to even, that is 12 - 1 = 11.
        olSearchResults.MaxItems = CInt(rResults.Height / olSearchResults.h) - 1
        olSearchResults.CenterText = False
        olSearchResults.PrintItemList(g)
        ' With an empty list, CurrentShow keeps whatever value it already had.
        If olSearchResults.Items.Length > 0 Then
            CurrentShow = olSearchResults.GetCurrentKey
        End If


        If CurrentShow <> "" Then
            DrawCurrentShow(g, oUFS.pdFullScreen)
        Else
            oUFS.title.Draw(g, "<NO SHOW SELECTED>", oUFS.pdFullScreen.Title.NewBounds, , , False)
        End If

        drawBigTime(g)

    End Sub

    ''' <summary>
    ''' Draws the main time grid. Time labels run across the header starting at BaseMinute on
    ''' today's date, and the day name goes over the channel column. DrawShows draws every show
    ''' overlapping the window, clipped to the results column, and then come the channel names, the
    ''' selected show and the clock.
    ''' </summary>
    Sub paintMain(ByRef g As System.Drawing.Graphics, ByRef picMain As Control, ByRef imgIcons As ImageList)
        If oChannels.Count = 0 Then Exit Sub


        Dim i As Integer
        Dim BaseTime As Date
        Dim oChan As TVChannel
        Dim rChan As Rectangle
        Dim iChan As Integer
        ' Today's midnight plus BaseMinute; BaseMinute 1110 labels the first slot 6:30 PM.
        BaseTime = New Date(Now.Year, Now.Month, Now.Day, 0, 0, 0).AddMinutes(BaseMinute)

        oIPanel(0).Draw(g, oUFS.rgBrowse_channels.NewBounds)
        oIPanel(0).Draw(g, oUFS.rgBrowse_results.NewBounds)
        oIPanel(0).Draw(g, oUFS.rgBrowse_programback.NewBounds)
        Using oBand As New SolidBrush(Color.FromArgb(100, 0, 0, 0))
            g.FillRectangle(oBand, oUFS.rgMiddle_Band.NewBounds)
        End Using

        'Draw the times
        For i = 0 To oUFS.cMaxTimeslots - 2
            ' Labels cMaxTimeslots - 1 slots, each one epgTimeslotMinutes later and
            ' epgTimeslotWidth pixels further right than the one before.
            oUFS.timeline.Draw(g, BaseTime.AddMinutes(i * oUFS.epgTimeslotMinutes).ToString("h:mm tt").ToUpper, oUFS.rgProgramme_Header.NewBounds.Left + i * oUFS.epgTimeslotWidth, oUFS.rgProgramme_Header.NewBounds.Top, oUFS.epgTimeslotWidth, , , False)
        Next
        ' The leading spaces in the format push the day name to the right within the header.
        oUFS.channel_header.Draw(g, BaseTime.ToString("     dddd").ToUpper, oUFS.rgChannel_Header.NewBounds, , , False)

        ' Show boxes are clipped to the results column while DrawShows runs, and ResetClip
        ' restores full drawing for the channel names.
        g.SetClip(oUFS.rgBrowse_results.NewBounds)
        DrawShows(g, picMain, imgIcons)

        g.ResetClip()
        If CurrentDisplayMode <> DisplayMode.SearchResults Then

            'Draw the Channels
            rChan = Rectangle.Inflate(oUFS.rgBrowse_channels.NewBounds, -oUFS.epgChannelPadding, -oUFS.epgChannelPadding)
            rChan.Height = oUFS.epgChannelHeight
            For iChan = BaseChannel To BaseChannel + oUFS.cMaxChannels - 1
                If iChan >= oChannels.Count Then Exit For
                oChan = GetChannelByIndex(iChan)

                DrawChannelAt(g, oChan, rChan, oChan.Key = CurrentChannel)
                rChan.Y = rChan.Y + oUFS.epgChannelHeight
            Next
        End If


        If CurrentShow <> "" Then
            DrawCurrentShow(g, oUFS.pdFullScreen)
        Else
            oUFS.title.Draw(g, "<NO SHOW SELECTED>", oUFS.pdFullScreen.Title.NewBounds, , , False)
        End If

        drawBigTime(g)

    End Sub

    ''' <summary>
    ''' Moves BaseMinute so the given show falls inside the grid window. A show ending at or before
    ''' the window start makes the window begin one slot before the show's end. A show starting
    ''' after the window end minus half a slot makes the window begin half a slot before the show's
    ''' start. The result is then rounded down to a 30-minute boundary.
    ''' </summary>
    Public Sub EnsureShowVisible(ByRef oShw As TVShow) 'Must be able to display this show
        Dim queryDate As Date
        queryDate = BaseDate.AddMinutes(BaseMinute)

        If oShw.EndTime <= queryDate Then
            ' With BaseDate at midnight and 30-minute slots, a show ending at 14:10 gives 13:40,
            ' which is BaseMinute 820. The rounding below turns that into 810, which is 13:30.
            BaseMinute = DateDiff(DateInterval.Minute, BaseDate, oShw.EndTime.AddMinutes(-oUFS.epgTimeslotMinutes))
        ElseIf oShw.StartTime > BaseDate.AddMinutes(BaseMinute + oUFS.cMaxMinutesDisplayed - oUFS.epgTimeslotMinutes / 2) Then
            BaseMinute = DateDiff(DateInterval.Minute, BaseDate, oShw.StartTime.AddMinutes(-oUFS.epgTimeslotMinutes / 2))
        End If

        ' Rounds to a multiple of 30 whatever epgTimeslotMinutes is; for example, 845 becomes 840.
        If BaseMinute Mod 30 <> 0 Then
            BaseMinute = BaseMinute - (BaseMinute Mod 30)
        End If

    End Sub

    ''' <summary>
    ''' Moves BaseChannel by the least amount that puts the channel at iChannelIndex inside the
    ''' cMaxChannels visible rows. With no index given, it uses the Index of CurrentChannel. If
    ''' neither is available, it does nothing.
    ''' </summary>
    Public Sub EnsureChannelVisible(Optional ByVal iChannelIndex As Integer = -1)
        With oUFS
            If iChannelIndex < 0 AndAlso (CurrentChannel <> "" And oChannels.Contains(CurrentChannel)) Then
                iChannelIndex = CType(oChannels(CurrentChannel), TVChannel).Index
            End If

            If iChannelIndex >= 0 Then
                ' When the channel is below the visible rows, it becomes the last row: index 20
                ' with 14 rows gives BaseChannel 7, so rows 7 to 20 are shown. When it is above
                ' them, it becomes the first row.
                If iChannelIndex >= BaseChannel + .cMaxChannels Then
                    BaseChannel = iChannelIndex - .cMaxChannels + 1
                ElseIf iChannelIndex < BaseChannel Then
                    BaseChannel = iChannelIndex
                End If
            End If
        End With
    End Sub
    ''' <summary>
    ''' Follows the channel's NextChannel link. It returns sFirstChannel when the key is empty,
    ''' unknown, or has an empty link, so a chain whose last link is empty leads back to
    ''' sFirstChannel.
    ''' </summary>
    Public Function GetNextChannel(ByVal sChan As String) As String
        Dim sTemp As String = ""
        Dim tempChan As TVChannel
        If sChan = "" Or Not oChannels.ContainsKey(sChan) Then
            sTemp = ""
        Else

            tempChan = oChannels(sChan)
            If tempChan.NextChannel <> "" Then

                sTemp = tempChan.NextChannel
            End If
        End If
        If sTemp = "" Then
            sTemp = sFirstChannel
        End If
        Return sTemp
    End Function
    ''' <summary>
    ''' The mirror of GetNextChannel: it follows PreviousChannel and falls back to sFinalChannel in
    ''' the same cases.
    ''' </summary>
    Public Function GetPreviousChannel(ByVal sChan As String) As String
        Dim sTemp As String = ""
        Dim tempChan As TVChannel
        If sChan = "" Or Not oChannels.ContainsKey(sChan) Then
            sTemp = ""
        Else

            tempChan = oChannels.Item(sChan)
            If tempChan.PreviousChannel <> "" Then

                sTemp = tempChan.PreviousChannel
            End If
        End If
        If sTemp = "" Then
            sTemp = sFinalChannel
        End If
        Return sTemp
    End Function
    ''' <summary>
    ''' Searches the oSSVS channel list for the channel whose Number equals the mapped number and
    ''' returns it. When there are no channels, it shows No channels Found! and returns Nothing. In
    ''' every other case without a match, including ssAvail being false or a negative number, it
    ''' shows Unable to Find channel! and returns Nothing, so callers have to check for Nothing.
    ''' </summary>
    Public Function GetSSChannel(ByVal iMappedChannel As Integer) As HMNVSVBLib.IVideoChannel
        Dim j As Integer
        If ssAvail AndAlso iMappedChannel > -1 Then
            If oSSVS.ChannelCount < 1 Then
                MsgBox("No channels Found!")
                Return Nothing
            End If

            For j = 0 To oSSVS.ChannelCount - 1

                If oSSVS.GetChannel(j).Number = iMappedChannel Then
                    Return oSSVS.GetChannel(j)
                End If
            Next j
        End If
        MsgBox("Unable to Find channel!")
        Return Nothing
    End Function
    ''' <summary>
    ''' Walks every show in oShows and draws each one whose channel row is visible and whose time
    ''' overlaps the window from BaseMinute to BaseMinute + cMaxMinutesDisplayed. The box position
    ''' comes from minute offsets times cMinuteWidth, and the row comes from ChannelID -
    ''' BaseChannel.
    ''' </summary>
    Sub DrawShows(ByRef g As System.Drawing.Graphics, ByRef picMain As Control, ByRef imgIcons As ImageList)

        If oShows.Count < 0 Then
            Exit Sub
        End If

        Dim iStartMinute, iEndMinute As Integer
        iStartMinute = BaseMinute
        iEndMinute = BaseMinute + oUFS.cMaxMinutesDisplayed
        Dim BaseDateTime As Date
        Dim EndDateTime As Date
        Dim i, x, y As Integer

        BaseDateTime = BaseDate.AddMinutes(iStartMinute)
        EndDateTime = BaseDate.AddMinutes(iEndMinute)

        Dim rShows As Rectangle
        rShows = Rectangle.Inflate(oUFS.rgBrowse_results.NewBounds, -oUFS.epgChannelPadding, -oUFS.epgChannelPadding)

        For i = 0 To oShows.Count - 1
            Dim oShow As TVShow
            Dim iLeft, iWidth, iYOffset As Integer
            Dim Chop As Boolean
            Dim bStartBefore As Boolean
            oShow = oShows.GetByIndex(i)

            ' ChannelID acts as the row index here, the same role iChan plays when paintMain draws
            ' the channel names.
            If oShow.ChannelID >= BaseChannel AndAlso oShow.ChannelID < (BaseChannel + oUFS.cMaxChannels) Then

                ' Overlap test: the show starts before the window ends and ends after it starts,
                ' so a show ending exactly at the window start is skipped.
                If oShow.StartTime < EndDateTime AndAlso oShow.EndTime > BaseDateTime Then

                    ' With nothing selected, the first overlapping show in oShows order on the
                    ' current channel, or on any channel if none is current, becomes the
                    ' selection, and the channel list scrolls to it.
                    If CurrentShow = "" AndAlso (CurrentChannel = "" Or CurrentChannel = oShow.ChannelKey) Then
                        CurrentShow = oShow.Key
                        CurrentChannel = oShow.ChannelKey


                        EnsureChannelVisible()

                    End If


                    bStartBefore = False
                    Chop = False
                    ' Offsets are minutes from the window start, clamped to the window. For a
                    ' window of 18:00 to 21:30, a show from 17:30 to 18:45 gives x 0 with the
                    ' start arrow flagged, and y 45.
                    x = DateDiff(DateInterval.Minute, BaseDateTime, oShow.StartTime)
                    If x < 0 Then
                        x = 0
                        bStartBefore = True
                    End If

                    y = DateDiff(DateInterval.Minute, BaseDateTime, oShow.EndTime)
                    If y > oUFS.cMaxMinutesDisplayed Then
                        y = oUFS.cMaxMinutesDisplayed
                        Chop = True
                    End If

                    ' With cMinuteWidth 4, x 15 and y 45 give a box 60 pixels in from the left and
                    ' 120 pixels wide.
                    iLeft = rShows.Left + x * oUFS.cMinuteWidth
                    iWidth = (y - x) * oUFS.cMinuteWidth
                    iYOffset = (oShow.ChannelID - BaseChannel) * oUFS.epgChannelHeight + rShows.Top
                    ' Boxes that start at or beyond the right edge are not drawn.
                    If iLeft < rShows.Left + rShows.Width Then
                        DrawShowAt(g, oShow, New Rectangle(iLeft, iYOffset, iWidth, oUFS.epgChannelHeight), picMain, imgIcons, bStartBefore, Chop)
                    End If

                End If
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Draws one channel row: the normal or selected channel panel over the full bounds, and the
    ''' title inside those bounds shrunk by the padding.
    ''' </summary>
    Public Sub DrawChannelAt(ByRef g As System.Drawing.Graphics, ByRef oCh As TVChannel, ByRef ChBounds As Rectangle, ByVal IsSelected As Boolean)
        Dim rMain As Rectangle
        rMain = Rectangle.Inflate(ChBounds, -oUFS.epgChannelPadding, -oUFS.epgChannelPadding)
        oCPanel(IIf(IsSelected = False, PanelBackColors.Channel, PanelBackColors.ChannelSelected)).Draw(g, ChBounds)
        oUFS.channel.Draw(g, oCh.Title, rMain.X, rMain.Y, rMain.Width, True, , IsSelected)
    End Sub

    ''' <summary>
    ''' Draws one show box. It refreshes the show's Scheduled, Favorite and Reminder flags from the
    ''' semicolon-delimited lists, picks a panel colour by priority, and draws the arrow and status
    ''' icons. Last comes the title, formatted through tMask when one is given.
    ''' </summary>
    Public Sub DrawShowAt(ByRef g As System.Drawing.Graphics, ByRef oShw As TVShow, ByRef rDst As Rectangle, ByRef picMain As Control, ByRef imgIcons As ImageList, Optional ByVal bStartBefore As Boolean = False, Optional ByVal bEndAfter As Boolean = False, Optional ByVal tMask As String = "")
        Dim pSelected As PanelBackColors
        Dim x As Integer
        pSelected = PanelBackColors.Program

        ' Each list is searched for ';' + item + ';', so every entry needs semicolons on both
        ' sides. Scheduled entries carry a leading 's', which is added when the key lacks one, so
        ' key 123 is looked for as ;s123;. Favourites match by title and reminders by key.
        oShw.Scheduled = InStr(sSSEvents, ";" & IIf(oShw.Key.StartsWith("s"), "", "s") & oShw.Key & ";") > 0
        oShw.Favorite = InStr(sFavorites, ";" & oShw.Title & ";") > 0

        oShw.Reminder = InStr(sReminders, ";" & oShw.Key & ";") > 0

        ' Priority runs Scheduled, then Reminder, then Favorite, then plain. The selected show
        ' uses the Selected variant of the same colour.
        If oShw.Key = CurrentShow Then
            If oShw.Scheduled Then
                pSelected = PanelBackColors.ScheduledSelected
            ElseIf oShw.Reminder Then
                pSelected = PanelBackColors.ReminderSelected
            ElseIf oShw.Favorite Then
                pSelected = PanelBackColors.FavoriteSelected
            Else
                pSelected = PanelBackColors.ProgramSelected
            End If
        ElseIf oShw.Scheduled Then
            pSelected = PanelBackColors.Scheduled
        ElseIf oShw.Reminder Then
            pSelected = PanelBackColors.Reminder
        ElseIf oShw.Favorite Then
            pSelected = PanelBackColors.Favorite
        Else
            pSelected = PanelBackColors.Program
        End If
        ' The panel stops one padding short of the row height, which leaves a gap between rows.
        oCPanel(pSelected).Draw(g, New Rectangle(rDst.X, rDst.Y, rDst.Width, oUFS.epgChannelHeight - oUFS.epgChannelPadding))
        ' x is the running distance from the right edge for the next icon: 4 pixels to start, plus
        ' icon width + 4 for each icon placed. The end arrow, reminder, scheduled and heart icons
        ' therefore stack leftward in that order.
        x = 4
        If bStartBefore Then
            g.DrawImageUnscaled(imgIcons.Images(IconStore.more_left), rDst.X + 2, rDst.Y)
        End If

        If bEndAfter Then
            g.DrawImageUnscaled(imgIcons.Images(IconStore.more_right), rDst.X + rDst.Width - imgIcons.ImageSize.Width - 2, rDst.Y)

            x = x + imgIcons.ImageSize.Width + 4
        End If
        If oShw.Reminder Then
            ' Status icons sit 7 pixels below the top of the box, while the arrows align with the
            ' top.
            g.DrawImageUnscaled(imgIcons.Images(IconStore.pegged), rDst.X + rDst.Width - imgIcons.ImageSize.Width - x, rDst.Y + 7)
            x = x + imgIcons.ImageSize.Width + 4
        End If

        If oShw.Scheduled Then
            g.DrawImageUnscaled(imgIcons.Images(IconStore.scheduled), rDst.X + rDst.Width - imgIcons.ImageSize.Width - x, rDst.Y + 7)
            x = x + imgIcons.ImageSize.Width + 4
        End If

        If oShw.Favorite Then
            g.DrawImageUnscaled(imgIcons.Images(IconStore.heart), rDst.X + rDst.Width - imgIcons.ImageSize.Width - x, rDst.Y + 7)
        End If

        Dim sTitle As String
        sTitle = oShw.Title
        If tMask <> "" Then
            ' tMask is a String.Format pattern with {0} as the title, {1} the start time, {2} the
            ' duration and {3} the channel key. DrawFullShow passes one that gives text such as
            ' 07:30 PM - News - (30 Mins).
            sTitle = String.Format(tMask, oShw.Title, oShw.StartTime, oShw.Duration, oShw.ChannelKey)
        End If
        ' The title is drawn only when the box is wider than the channel panel's two top corner
        ' images, so narrow slivers show no text.
        If rDst.Width > (oCPanel(PanelBackColors.Channel).RightTopImage.Width + oCPanel(PanelBackColors.Channel).LeftTopImage.Width) Then
            ' The text starts after the show padding and moves one icon width right when the start
            ' arrow is drawn. Its width is cut by two icon widths whether or not arrows are
            ' present, and the last flag passed says whether this is the selected show.
            oUFS.results_programme_title.Draw(g, sTitle, rDst.X + oUFS.epgShowPadding + IIf(bStartBefore, imgIcons.ImageSize.Width, 0), rDst.Y + oUFS.epgShowPadding, rDst.Width - 2 * imgIcons.ImageSize.Width, , , oShw.Key = CurrentShow)

        End If

    End Sub

    ''' <summary>
    ''' Draws a show as a bar across the whole results column in its channel's row, whatever its
    ''' times are, with start time, title and duration as text. Channels outside the visible rows
    ''' are skipped.
    ''' </summary>
    Public Sub DrawFullShow(ByRef g As System.Drawing.Graphics, ByRef oShw As TVShow, ByRef oChn As TVChannel, ByRef picMain As Control, ByRef imgIcons As ImageList)

        Dim iTop As Integer
        Dim rMain As Rectangle
        If oChn.Index < BaseChannel Or oChn.Index >= BaseChannel + oUFS.cMaxChannels Then Exit Sub
        rMain = Rectangle.Inflate(oUFS.rgBrowse_results.NewBounds, -oUFS.epgChannelPadding, -oUFS.epgChannelPadding)

        iTop = (oChn.Index - BaseChannel) * oUFS.epgChannelHeight + rMain.Top
        DrawShowAt(g, oShw, New Rectangle(rMain.Left, iTop, rMain.Width, oUFS.epgChannelHeight), picMain, imgIcons, False, False, "{1:hh:mm tt} - {0} - ({2} Mins)")

    End Sub

    ''' <summary>
    ''' Renders CurrentShow into a layout: the title, the summary and extra information, and a time
    ''' line with status icons. When the show belongs to another channel, the grid scrolls to that
    ''' channel and to the show's time. Nothing is drawn if CurrentShow is not in oShows.
    ''' </summary>
    Public Sub DrawCurrentShow(ByRef g As System.Drawing.Graphics, ByRef oPD As ProgramDisplay)
        If oShows.Contains(CurrentShow) Then
            Dim oShow As TVShow
            Dim oChan As TVChannel
            Dim rDest As Rectangle
            Dim sTitle As String
            Dim sSummary As String
            Dim sMore As String
            Dim sFB As String

            oShow = oShows(CurrentShow)
            ' Selecting a show on a different channel scrolls both ways: the rows through
            ' EnsureChannelVisible, and the time window through BaseMinute with fixed 30-minute
            ' margins. A show ending at 14:10 with BaseDate at midnight gives 820, which is
            ' rounded to 810.
            Dim lastchan As String = CurrentChannel
            CurrentChannel = oShow.ChannelKey
            If lastchan <> CurrentChannel Then
                EnsureChannelVisible()
                If oShow.EndMinute <= BaseMinute Then
                    BaseMinute = DateDiff(DateInterval.Minute, BaseDate, oShow.EndTime.AddMinutes(-30))
                ElseIf oShow.StartMinute > BaseMinute + oUFS.cMaxMinutesDisplayed - CInt(30 / 2) Then
                    BaseMinute = DateDiff(DateInterval.Minute, BaseDate, oShow.StartTime.AddMinutes(-30))
                End If

                If BaseMinute Mod 30 <> 0 Then
                    BaseMinute = BaseMinute - (BaseMinute Mod 30)
                End If
            End If

            ' The flags are refreshed the same way DrawShowAt refreshes them, so the icons drawn
            ' below match the current lists.
            oShow.Scheduled = InStr(sSSEvents, ";" & IIf(oShow.Key.StartsWith("s"), "", "s") & oShow.Key & ";") > 0
            oShow.Favorite = InStr(sFavorites, ";" & oShow.Title & ";") > 0
            oShow.Reminder = InStr(sReminders, ";" & oShow.Key & ";") > 0
            oChan = oChannels.Item(CurrentChannel)
            ' In Overlay mode, the text goes inside the layout's own description bounds, drawn
            ' over the inset backdrop. In every other mode it uses the main screen's description
            ' region, whatever layout is passed.
            rDest = Rectangle.Inflate(oPD.Description.NewBounds, -oUFS.epgChannelPadding, -oUFS.epgChannelPadding)
            If CurrentDisplayMode = DisplayMode.Overlay Then
                rDest = Rectangle.Inflate(oPD.Description.NewBounds, -oUFS.epgChannelPadding, -oUFS.epgChannelPadding)
                oIPanel(0).Draw(g, oPD.Description.NewBounds)
            Else
                rDest = Rectangle.Inflate(oUFS.rgBrowse_programback.NewBounds, -oUFS.epgChannelPadding, -oUFS.epgChannelPadding)

            End If

            sTitle = oShow.Title
            ' Removes a few HTML closing tags. String.Concat with an empty string turns a Nothing
            ' description into an empty string.
            sSummary = String.Concat(oShow.Description, "").Replace("</TABLE>", "").Replace("</td>", "").Replace("</tr>", "")
            ' Double spaces are collapsed in three passes, and '- -' is merged into '-'.
            sMore = Replace(oShow.GetExtraInfo(), "  ", " ").Replace("  ", " ").Replace("- -", "-")

            Dim iLineHeight As Integer
            ' The time line holds the start day and time, the end time, the FullDateTime day and
            ' month in brackets, and the channel title.
            sFB = (oShow.StartTime.ToString("ddd  hh:mm tt") & " - " & oShow.EndTime.ToString("hh:mm tt") & oShow.FullDateTime.ToString(" (d-MMM)").ToUpper & " - " & oChan.Title).Replace("</td>", "")


            ' One line's height, measured from a sample that has both ascender and descender
            ' letters.
            iLineHeight = g.MeasureString("Thing1y", oUFS.line1.CoreFont).ToSize.Height

            oUFS.title.Draw(g, sTitle, oPD.Title.NewBounds.X, oPD.Title.NewBounds.Y, oPD.Title.NewBounds.Width, , , False)

            ' If the area cannot hold two lines, only the summary is drawn. Otherwise the summary
            ' is measured within the area less one line, so at least one line is left for the
            ' extra information drawn 2 pixels below it.
            If iLineHeight * 2 > rDest.Height Then
                oUFS.line1.Draw(g, sSummary, New Rectangle(rDest.X, rDest.Y, rDest.Width, rDest.Height))
            Else
                Dim sSize As Size
                Dim iHH As Integer
                sSize = g.MeasureString(sSummary, oUFS.line1.CoreFont, New SizeF(rDest.Width, rDest.Height - iLineHeight)).ToSize
                iHH = sSize.Height + 1
                oUFS.line1.Draw(g, sSummary, New Rectangle(rDest.X, rDest.Y, rDest.Width, iHH))
                oUFS.line2.Draw(g, sMore, New Rectangle(rDest.X, rDest.Y + iHH + 2, rDest.Width, rDest.Height - iHH - 2))
            End If
            Dim ProgTimerect As Rectangle
            Dim icoWidth As Integer = frmMain.imgIcons.ImageSize.Width
            Dim iOffset As Integer = 0
            ' Offset that centres an icon in the program-time row; the icons are then drawn 5
            ' pixels above that. A 30-pixel row with 16-pixel icons gives 7, so icons are drawn at
            ' +2.
            Dim IconOffset As Integer = (oUFS.rgMain_ProgramTime.NewBounds.Height - frmMain.imgIcons.ImageSize.Height) / 2
            ' Each status reserves icon width + 2 pixels. A scheduled favourite with 16-pixel
            ' icons reserves 36 pixels, and the time text is moved right and narrowed by that
            ' amount.
            If oShow.Scheduled Then iOffset = iOffset + icoWidth + 2
            If oShow.Favorite Then iOffset = iOffset + icoWidth + 2
            If oShow.Reminder Then iOffset = iOffset + icoWidth + 2

            ' Position and height come from rgMain_ProgramTime, but the width comes from the
            ' layout's ProgramTime bounds.
            ProgTimerect = New Rectangle(oUFS.rgMain_ProgramTime.NewBounds.Location, New Size(oPD.ProgramTime.NewBounds.Width, oUFS.rgMain_ProgramTime.NewBounds.Height))
            Dim bColored As Boolean = False

            If iOffset > 0 Then
                bColored = True
                With ProgTimerect
                    .X = .X + iOffset
                    .Width = .Width - iOffset
                End With

                ' When any status is set, the row gets the favourite panel as its background, the
                ' icons are redrawn in the order their widths were reserved, and the text draw
                ' receives bColored as True.
                oCPanel(PanelBackColors.Favorite).Draw(g, oUFS.rgMain_ProgramTime.NewBounds)
                iOffset = 0
                If oShow.Scheduled Then
                    ' The icons come out in the same order as the widths reserved above.
                    g.DrawImageUnscaled(frmMain.imgIcons.Images(IconStore.scheduled), oUFS.rgMain_ProgramTime.NewBounds.X + iOffset, oUFS.rgMain_ProgramTime.NewBounds.Y + IconOffset - 5)
                    iOffset = iOffset + icoWidth + 2
                End If
                If oShow.Favorite Then
                    g.DrawImageUnscaled(frmMain.imgIcons.Images(IconStore.heart), oUFS.rgMain_ProgramTime.NewBounds.X + iOffset, oUFS.rgMain_ProgramTime.NewBounds.Y + IconOffset - 5)
                    iOffset = iOffset + icoWidth + 2
                End If
                If oShow.Reminder Then
                    g.DrawImageUnscaled(frmMain.imgIcons.Images(IconStore.pegged), oUFS.rgMain_ProgramTime.NewBounds.X + iOffset, oUFS.rgMain_ProgramTime.NewBounds.Y + IconOffset - 5)
                    iOffset = iOffset + icoWidth + 2

                End If

            End If

            oUFS.time.Draw(g, sFB, ProgTimerect, , , bColored)
        End If
    End Sub

    ''' <summary>
    ''' Selects a show by key and scrolls the channel list to its channel; an empty or unknown key
    ''' leaves the selection as it was. The time window is not moved.
    ''' </summary>
    Sub SetCurrentShow(ByVal sNewShow As String)

        If sNewShow <> "" AndAlso oShows.Contains(sNewShow) Then
            CurrentShow = sNewShow
            Dim sNewChan As String = CType(oShows(CurrentShow), TVShow).ChannelKey
            CurrentChannel = sNewChan
            EnsureChannelVisible()

        End If
    End Sub

    ''' <summary>
    ''' Paints a dialog: a bevel box of the given colour over w by h, a darkened band near the top
    ''' with the outlined title, and the outlined footer at the bottom. A hint line goes just above
    ''' the footer when one is given. SkinBoxControl1 is left with its skin type set to Bevel.
    ''' </summary>
    Sub PaintDlgBackground(ByVal g As System.Drawing.Graphics, ByVal w As Integer, ByVal h As Integer, ByVal strTitle As String, ByVal strFooter As String, ByVal strHint As String, ByVal cBackColor As Color)

        Dim rBox As New Rectangle(0, 0, w, h)
        Dim rSmall As Rectangle
        Dim bCanvas As SkinBoxControl.SkinBox
        frmMySplash.SkinBoxControl1.CurrentSkin = SkinBoxControl.SkinType.Bevel
        bCanvas = frmMySplash.SkinBoxControl1.CreateSkinBox(cBackColor)
        bCanvas.Draw(g, New Rectangle(0, 0, w, h))


        ' The title row is inset by twice the padding, is one channel row tall, and is moved down
        ' by another two paddings. The band behind it spans the full width, one big-time font
        ' height tall with padding above and below.
        rSmall = Rectangle.Inflate(rBox, -oUFS.epgChannelPadding * 2, -oUFS.epgChannelPadding * 2)
        rSmall.Height = oUFS.epgChannelHeight
        rSmall.Y = rSmall.Top + oUFS.epgChannelPadding * 2
        g.FillRectangle(New SolidBrush(Color.FromArgb(100, Color.Black)), Rectangle.Inflate(New Rectangle(0, rSmall.Top, w, oUFS.bigtime.CoreFont.Height), 0, oUFS.epgChannelPadding))
        oUFS.bigtime.DrawOutline(g, strTitle, rSmall, True, , False)

        ' The footer sits one big-time font height plus padding above the bottom edge, and the
        ' hint sits one programme-title font height plus padding above the footer.
        rSmall.Y = h - oUFS.bigtime.CoreFont.Height - oUFS.epgChannelPadding
        oUFS.bigtime.DrawOutline(g, strFooter, rSmall, True, , False)

        rSmall.Y = rSmall.Y - oUFS.programme_title.CoreFont.Height - oUFS.epgChannelPadding
        If strHint <> "" Then
            oUFS.programme_title.Draw(g, strHint, rSmall, True, , False)
        End If

    End Sub

End Module
