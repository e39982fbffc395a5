' Draws text and simple list views with GDI+. GetTruncatedString shortens text to a width, and
' both DrawShadowText overloads call it before drawing the text twice: a shadow copy at an offset,
' then the foreground. GDIList keeps parallel Items, Keys and Selected arrays with a cursor
' (CurrentItem) and a window of visible rows (BaseItem, MaxItems). Its Move methods change the
' cursor and then call FixBaseItem to keep the cursor inside the window, and PrintItemList paints
' that window and a scrollbar. ProgramDisplay holds seven layout regions, and its Clone and
' ResizeProgramDisplay methods copy or recompute each region's bounds.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Windows.Forms
Imports HMNVSVBLib
Imports System.Runtime.InteropServices

Module GDIUtils

    ''' <summary>
    ''' Text narrower than maxwidth comes back unchanged. Otherwise the text is measured in a box
    ''' maxwidth less the width of sTruncateString wide and one line high (Font.Height + 1 by
    ''' default). The characters that fit get sTruncateString appended.
    ''' </summary>
    Public Function GetTruncatedString(ByRef g As Graphics, ByRef oFont As Font, ByVal sString As String, ByVal sTruncateString As String, ByVal maxwidth As Integer, Optional ByVal maxheight As Integer = -1) As String
        Dim testwidth As Integer
        Dim truncwidth As Integer
        Dim tmpheight As Integer
        Dim charsfit As Integer
        Dim linesfit As Integer

        ' Both widths come back from MeasureString as Single and are rounded into Integer
        ' variables.
        truncwidth = g.MeasureString(sTruncateString, oFont).Width
        testwidth = g.MeasureString(sString, oFont).Width
        ' Only text strictly narrower passes through unchanged; text exactly maxwidth wide is
        ' truncated.
        If (testwidth < maxwidth) Then
            Return sString
        Else
            tmpheight = (IIf(maxheight = -1, oFont.Height + 1, maxheight))
            ' Math.Max keeps the layout box at least 1 pixel wide even when the marker is wider
            ' than maxwidth. For example, maxwidth 100 and a marker 10 wide give a 90-pixel box,
            ' and charsfit receives how many characters fit in it.
            g.MeasureString(sString, oFont, New SizeF(Math.Max(maxwidth - truncwidth, 1), tmpheight), StringFormat.GenericDefault, charsfit, linesfit)
            ' The marker is always appended on this branch, even when every character fit in the
            ' box.
            Return sString.Substring(0, charsfit) & sTruncateString
        End If
    End Function
    ''' <summary>
    ''' The title is truncated with ".." to w. When centred, x moves by half the unused width: w 200
    ''' and a text width of 150 add 25. The shadow is drawn first, 3 pixels right and down, so the
    ''' foreground covers it.
    ''' </summary>
    Public Sub DrawShadowText(ByRef g As Graphics, ByVal sFont As Font, ByVal Title As String, ByVal sFontColor As Color, ByVal sFontShadowColor As Color, ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, Optional ByVal CenterText As Boolean = False)
        Dim tmps As String
        tmps = GetTruncatedString(g, sFont, Title, "..", w)
        If (CenterText) Then
            x = x + CInt(Int((w - g.MeasureString(tmps, sFont).Width) / 2))
        End If

        Using oShadow As New SolidBrush(sFontShadowColor), oFore As New SolidBrush(sFontColor)
            g.DrawString(tmps, sFont, oShadow, x + 3, y + 3)
            g.DrawString(tmps, sFont, oFore, x, y)
        End Using
    End Sub
    ''' <summary>
    ''' Font, colours and shadow offset come from the UserFont. When CenterVert is above -1, y is
    ''' treated as a top edge and the text is centred on y + CenterVert. For example, CenterVert 18
    ''' and a font height of 24 draw at y + 6.
    ''' </summary>
    Public Sub DrawShadowText(ByRef g As Graphics, ByVal oFont As UserFont, ByVal Title As String, ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, Optional ByVal CenterText As Boolean = False, Optional ByVal CenterVert As Integer = -1)
        Dim tmps As String
        Dim tmpy As Integer

        tmps = GetTruncatedString(g, oFont.CoreFont, Title, "..", w)
        If (CenterText) Then
            x = x + CInt(Int((w - g.MeasureString(tmps, oFont.CoreFont).Width) / 2))
        End If

        tmpy = IIf(CenterVert > -1, (CenterVert - Int(oFont.CoreFont.Height / 2)), 0) + y

        g.DrawString(tmps, oFont.CoreFont, New SolidBrush(oFont.ShadowColor), x + oFont.ShadowSize, tmpy + oFont.ShadowSize)
        g.DrawString(tmps, oFont.CoreFont, New SolidBrush(oFont.ForeColor), x, tmpy)
    End Sub

    ''' <summary>
    ''' Strips "#" and "0x" and parses the rest as hex, so "#FF8000" gives 16744448. Eight hex
    ''' digits wrap into negative values, and any non-hex character makes Integer.Parse throw.
    ''' </summary>
    Public Function HexToInt(ByVal sHex As String) As Integer
        Dim value As Integer = 0
        Dim sCol As String
        sCol = Replace(sHex, "#", "")
        sCol = Replace(sCol, "0x", "")
        ' Replace gives Nothing for an empty result.
        If (sCol = "") Then
            Return 0
        End If
        value = Integer.Parse(sCol, Globalization.NumberStyles.HexNumber)
        Return value
    End Function
End Module
''' <summary>
''' Scrolling list state and painter. CurrentItem is the highlighted index, or -1 when the list is
''' empty. BaseItem is the index drawn in the top row.
''' </summary>
Public Class GDIList
    ''' <summary>
    ''' Items, Keys and Selected are read by the same index, so they must be kept the same length.
    ''' </summary>
    Public Items() As String = New String() {}
    Public Keys() As String = New String() {}
    Public Selected() As Boolean = New Boolean() {}
    Public DisplayTVShows As Boolean = True
    Public CurrentItem As Integer = 0
    ''' <summary>
    ''' Number of rows visible at once. It is also the step for page moves.
    ''' </summary>
    Public MaxItems As Integer = 8
    Public BaseItem As Integer = 0
    Public Uppercase As Boolean = True
    Public CenterText As Boolean = True
    Public CheckedList As Boolean = False
    Private sFont As Font = New Font("Tahoma", 24, FontStyle.Bold, GraphicsUnit.Pixel)
    Private sFontColor As Color = color.LightGray
    Private sFontColorSelected As Color = color.Yellow
    Private sFontShadowColor As Color = color.Black
    ''' <summary>
    ''' Row width. Row height is h, and the first row is drawn one row height below loc.Y.
    ''' </summary>
    Public w As Integer = 725
    Public h As Integer = 36
    Public loc As Point = New Point(35, 170)

    ''' <summary>
    ''' The arrays are stored by reference, not copied. CheckedList must be set before this call,
    ''' because Selected is only rebuilt when it is true.
    ''' </summary>
    Public Sub InitList(ByVal newkeys() As String, ByVal newitems() As String)
        Items = newitems
        Keys = newkeys
        If Items.length > 0 Then
            CurrentItem = 0
            BaseItem = 0
        Else
            CurrentItem = -1
            BaseItem = 0
        End If
        If CheckedList Then
            ' ReDim takes an upper bound, so Selected gets Items.Length + 1 entries, all reset to
            ' False.
            ReDim Selected(newitems.length)
            For i As Integer = 0 To Selected.length - 1
                Selected(i) = False
            Next
        End If
    End Sub
    Public Function GetCurrentKey() As String
        ' Keys and Items are bounds-checked separately, so a missing or out-of-range entry yields
        ' "" rather than throwing.
        If (CurrentItem > -1 AndAlso CurrentItem < Keys.Length) Then
            Return Keys(CurrentItem)
        End If
        Return ""
    End Function

    Public Function GetCurrentItem() As String
        If (CurrentItem > -1 AndAlso CurrentItem < Items.Length) Then
            Return Items(CurrentItem)
        End If
        Return ""
    End Function
    ''' <summary>
    ''' Scrolls only as far as needed to show the cursor. With MaxItems 8 and BaseItem 0, moving the
    ''' cursor to 9 sets BaseItem to 2, so rows 2 to 9 are visible.
    ''' </summary>
    Public Sub FixBaseItem()
        If CurrentItem < BaseItem Then
            BaseItem = CurrentItem
        ElseIf CurrentItem >= BaseItem + MaxItems Then
            BaseItem = CurrentItem - MaxItems + 1
        End If
    End Sub
    Public Sub MoveStart()
        CurrentItem = 0
        FixBaseItem()
    End Sub
    Public Sub MoveEnd()
        ' On an empty list this sets 0, not -1.
        CurrentItem = IIf(Items.Length > 0, Items.Length - 1, 0)
        FixBaseItem()
    End Sub
    Public Sub MovePageUp()
        Dim tmp As Integer
        tmp = CurrentItem - MaxItems
        If (tmp < 0) Then
            CurrentItem = 0
        Else
            CurrentItem = tmp
        End If
        FixBaseItem()
    End Sub
    Public Sub MovePageDown()
        Dim tmp As Integer
        tmp = CurrentItem + MaxItems
        ' With 10 items, MaxItems 8 and cursor 3, the target 11 is clamped to 9. On an empty list
        ' the cursor becomes -1.
        If (tmp >= Items.Length) Then
            CurrentItem = Items.Length - 1
        Else
            CurrentItem = tmp
        End If
        FixBaseItem()
    End Sub
    Public Sub MoveUp()
        ' A cursor of -1 is first moved to 0, so the first press after an empty state selects the
        ' top item.
        If CurrentItem < 0 And Items.Length > 0 Then CurrentItem = 0
        If CurrentItem > 0 Then
            CurrentItem = CurrentItem - 1
        End If
        FixBaseItem()
    End Sub
    Public Sub MoveDown()
        If CurrentItem < 0 And Items.Length > 0 Then CurrentItem = 0
        If CurrentItem < Items.Length - 1 Then
            CurrentItem = CurrentItem + 1
        End If
        FixBaseItem()
    End Sub
    Public Sub CheckUncheckItem()
        If CurrentItem < 0 And Items.Length > 0 Then CurrentItem = 0
        If Items.Length = 0 Then
            Exit Sub
        End If
        ' Needs Selected to have been sized by InitList with CheckedList set.
        Selected(CurrentItem) = Not Selected(CurrentItem)
    End Sub
    Public Sub PrintItemList(ByRef g As Graphics)
        Dim i As Integer
        Dim x As Integer
        Dim sKey As String
        Dim arrowwidth As Integer = 40

        Dim newy As Integer = loc.Y
        x = loc.X
        ' Centres text inside the 4-pixel-shorter row box. For example, h 36 and a font height of
        ' 28 give 2.
        Dim textyoffset As Integer = CInt((h - 4 - sFont.Height) / 2.0F)

        If CurrentItem >= Items.Length Then CurrentItem = 0

        ' An empty list, or a single blank item, shows a message in the first row instead.
        If Items.Length = 0 Or (Items.length = 1 AndAlso Trim(Items(0)) = "") Then
            newy = newy + h
            DrawShadowText(g, sFont, " - No Results Were Found - ", sFontColor, sFontShadowColor, loc.X, newy + textyoffset, w, CenterText)
        Else
            Dim imgheightoffset As Integer = CInt((h - EPGUtils.frmMain.imgIcons.ImageSize.Height) / 2.0F) - 2

            If BaseItem > Items.Length Then BaseItem = 0

            For i = BaseItem To BaseItem + MaxItems - 1
                If (i >= Items.Length) Then Exit For
                ' The cursor is clamped into the visible window on every pass, so painting can
                ' move the selection.
                If (CurrentItem < BaseItem) Then CurrentItem = BaseItem
                If (CurrentItem > BaseItem + MaxItems - 1) Then CurrentItem = BaseItem + MaxItems - 1
                newy = newy + h
                sKey = Keys(i)

                ' Publishes the key of the highlighted row to CurrentShow.
                If DisplayTVShows AndAlso (i = CurrentItem) Then
                    CurrentShow = sKey
                End If

                ' Each row is inset 10 pixels on each side and leaves a 4-pixel gap below.
                Dim fillrect As Rectangle = New Rectangle(loc.X + 10, newy, w - 20, h - 4)
                Dim rect As Rectangle = fillrect

                If DisplayTVShows Then
                    ' A key not found in oShows draws no show for that row; only its checkbox, if
                    ' any, is drawn.
                    If (oShows.Contains(sKey)) Then
                        Dim show As TVShow = CType(oShows(sKey), TVShow)
                        Dim newrect As Rectangle = Rectangle.Inflate(rect, oUFS.epgChannelPadding * -10, 0)
                        newrect.X = newrect.X - 5
                        ' Both branches draw the show the same way; only the current row also gets
                        ' a white border.
                        If (i = CurrentItem) Then
                            epgDraw.DrawShowAt(g, show, newrect, frmMain.pictureBox1, frmMain.imgIcons, False, False, "{1: ddd hh:mm tt} {0}")
                            g.DrawRectangle(New Pen(Color.White, 2.0F), newrect)
                        Else
                            epgDraw.DrawShowAt(g, show, newrect, frmMain.pictureBox1, frmMain.imgIcons, False, False, "{1: ddd hh:mm tt} {0}")
                        End If
                    End If
                Else
                    Dim newrect As Rectangle = Rectangle.Inflate(rect, oUFS.epgChannelPadding * -8, 0)
                    If (i = CurrentItem) Then
                        oUFS.results_programme_title.DrawOutline(g, Items(i), newrect, CenterText, CInt(sFont.Height / 2), True)
                        Dim selrect As Rectangle = Rectangle.Inflate(rect, -20, 0)
                        selrect.X = rect.X
                        g.DrawRectangle(New Pen(sFontColorSelected, 2.0F), selrect)
                    Else
                        oUFS.results_programme_title.Draw(g, Items(i), newrect, CenterText, CInt(sFont.Height / 2), False)
                    End If
                End If

                If CheckedList Then
                    ' The checkbox icon sits at the left edge of the row, vertically centred by
                    ' imgheightoffset.
                    g.DrawImageUnscaled(EPGUtils.frmMain.imgIcons.Images(IIf(Selected(i), epgDraw.IconStore.check_on, epgDraw.IconStore.check_off)), New Point(rect.Location.X + oUFS.epgChannelPadding, rect.Location.Y + imgheightoffset))
                End If

            Next

            ' The scrollbar appears only when there are more items than rows. It spans the
            ' MaxItems rows and has square caps sbw high at the top and bottom.
            If MaxItems < Items.Length Then
                Dim sbx As Integer = x + w - arrowwidth
                Dim sby As Integer = loc.Y + h
                Dim sbw As Integer = 30
                Dim sbh As Integer = MaxItems * h
                oCPanel(epgDraw.PanelBackColors.Program).Draw(g, New Rectangle(sbx, sby, sbw, sbh))
                g.FillRectangle(New SolidBrush(Color.FromArgb(100, Color.Black)), New Rectangle(sbx + 2, sby + 2, sbw - 6, sbw - 4))
                If (BaseItem > 0) Then
                    g.DrawImage(EPGUtils.frmMain.imgIcons.Images(epgDraw.IconStore.up), New Point(sbx + 4, sby - 10))
                End If
                ' The thumb covers the visible fraction of the list. For example, 20 items,
                ' MaxItems 8 and BaseItem 4 give 0.2 to 0.6. With h 36 the track is 288 - 60 = 228
                ' pixels, so the thumb starts about 46 pixels down and is about 91 pixels tall.
                Dim lowerbound As Single = CSng(BaseItem) / Items.Length
                Dim upperbound As Single = (CSng(BaseItem) + MaxItems) / Items.Length
                If upperbound > 1 Then upperbound = 1

                Dim sbitemy As Integer = sby + sbw
                Dim sbitemh As Integer = sbh - (sbw * 2)

                Dim botrect As Rectangle = New Rectangle(sbx + 2, sbitemy + (lowerbound * sbitemh), sbw - 9, (upperbound - lowerbound) * sbitemh)
                g.FillRectangle(New SolidBrush(Color.FromArgb(150, Color.White)), botrect)
                g.DrawRectangle(New Pen(Color.White, 1.0F), botrect)

                g.FillRectangle(New SolidBrush(Color.FromArgb(100, Color.Black)), New Rectangle(sbx + 2, sbitemy + sbitemh + 2, sbw - 6, sbw - 4))
                ' The down arrow is drawn only while rows remain below the window.
                If (BaseItem + MaxItems < Items.Length) Then
                    g.DrawImage(EPGUtils.frmMain.imgIcons.Images(epgDraw.IconStore.down), New Point(sbx + 4, sbitemy + sbitemh - 10))
                End If
            End If
        End If
    End Sub

End Class
''' <summary>
''' Seven layout regions for one programme's details, each a ScalableRectangle. ShowChannel is a
''' plain flag alongside them.
''' </summary>
Public Class ProgramDisplay
    Public Title As New ScalableRectangle(New Rectangle(0, 0, 1, 1), True, True, True, True)
    Public ProgramTime As New ScalableRectangle(New Rectangle(0, 0, 1, 1), True, True, True, True)
    Public Description As New ScalableRectangle(New Rectangle(0, 0, 1, 1), True, True, True, True)
    Public AdditionalInfo As New ScalableRectangle(New Rectangle(0, 0, 1, 1), True, True, True, True)
    Public BigTime As New ScalableRectangle(New Rectangle(0, 0, 1, 1), True, True, True, True)
    Public Channel As New ScalableRectangle(New Rectangle(0, 0, 1, 1), True, True, True, True)
    Public Icons As New ScalableRectangle(New Rectangle(0, 0, 1, 1), True, True, True, True)
    Public ShowChannel As Boolean = False

    ''' <summary>
    ''' Copies the regions and then rescales them to NewBounds.
    ''' </summary>
    Public Function Clone(ByVal NewBounds As Rectangle) As ProgramDisplay
        Dim newpd As ProgramDisplay = Clone()
        newpd.ResizeProgramDisplay(NewBounds)
        Return newpd
    End Function

    ''' <summary>
    ''' Fresh ScalableRectangle instances keep the copy from sharing region objects with the source.
    ''' Only OrigBounds and NewBounds are carried over, and ShowChannel is not copied, so the clone
    ''' has False.
    ''' </summary>
    Public Function Clone() As ProgramDisplay
        Dim newpd As ProgramDisplay = New ProgramDisplay
        newpd.Title = New ScalableRectangle(New Rectangle(0, 0, 1, 1), True, True, True, True)
        newpd.ProgramTime = New ScalableRectangle(New Rectangle(0, 0, 1, 1), True, True, True, True)
        newpd.Description = New ScalableRectangle(New Rectangle(0, 0, 1, 1), True, True, True, True)
        newpd.AdditionalInfo = New ScalableRectangle(New Rectangle(0, 0, 1, 1), True, True, True, True)
        newpd.BigTime = New ScalableRectangle(New Rectangle(0, 0, 1, 1), True, True, True, True)
        newpd.Channel = New ScalableRectangle(New Rectangle(0, 0, 1, 1), True, True, True, True)
        newpd.Icons = New ScalableRectangle(New Rectangle(0, 0, 1, 1), True, True, True, True)

        newpd.Title.OrigBounds = Me.Title.OrigBounds
        newpd.ProgramTime.OrigBounds = Me.ProgramTime.OrigBounds
        newpd.Description.OrigBounds = Me.Description.OrigBounds
        newpd.AdditionalInfo.OrigBounds = Me.AdditionalInfo.OrigBounds
        newpd.BigTime.OrigBounds = Me.BigTime.OrigBounds
        newpd.Channel.OrigBounds = Me.Channel.OrigBounds
        newpd.Icons.OrigBounds = Me.Icons.OrigBounds

        newpd.Title.NewBounds = Me.Title.NewBounds
        newpd.ProgramTime.NewBounds = Me.ProgramTime.NewBounds
        newpd.Description.NewBounds = Me.Description.NewBounds
        newpd.AdditionalInfo.NewBounds = Me.AdditionalInfo.NewBounds
        newpd.BigTime.NewBounds = Me.BigTime.NewBounds
        newpd.Channel.NewBounds = Me.Channel.NewBounds
        newpd.Icons.NewBounds = Me.Icons.NewBounds
        Return newpd
    End Function

    ''' <summary>
    ''' Each region's NewBounds is replaced with its own GetNewRect result for the given bounds.
    ''' </summary>
    Public Sub ResizeProgramDisplay(ByVal NewBounds As Rectangle)
        Title.NewBounds = Title.GetNewRect(NewBounds)
        ProgramTime.NewBounds = ProgramTime.GetNewRect(NewBounds)
        Description.NewBounds = Description.GetNewRect(NewBounds)
        AdditionalInfo.NewBounds = AdditionalInfo.GetNewRect(NewBounds)
        BigTime.NewBounds = BigTime.GetNewRect(NewBounds)
        Channel.NewBounds = Channel.GetNewRect(NewBounds)
        Icons.NewBounds = Icons.GetNewRect(NewBounds)
    End Sub
End Class
