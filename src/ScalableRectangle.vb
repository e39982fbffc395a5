' Maps a rectangle laid out on a BaseWidth by BaseHeight canvas onto a resized canvas according to
' four edge anchors. The constructors store OrigBounds and the anchor flags through SetBounds.
' GetNewRect derives a rectangle from that state for any new canvas size, and SetNewBounds also
' keeps the result in NewBounds.
Option Explicit On

Imports System.Drawing.Text
Imports System.Drawing.Drawing2D
Imports System.Xml

Public Class ScalableRectangle
    Public BaseWidth As Integer = 800 'Rendared "normal" size
    Public BaseHeight As Integer = 538
    Public OrigBounds As Rectangle = New Rectangle(0, 0, 800, 538)
    Public NewBounds As Rectangle = New Rectangle(0, 0, 800, 538)
    Public AnchorTop As Boolean = True
    Public AnchorBottom As Boolean = True
    Public AnchorLeft As Boolean = True
    Public AnchorRight As Boolean = True

    Public Sub SetBounds(ByVal iOrigBounds As Rectangle, Optional ByVal iAnchorTop As Boolean = True, Optional ByVal iAnchorBottom As Boolean = False, Optional ByVal iAnchorLeft As Boolean = True, Optional ByVal iAnchorRight As Boolean = False)
        OrigBounds = New Rectangle(iOrigBounds.Location, iOrigBounds.Size)
        AnchorTop = iAnchorTop
        AnchorBottom = iAnchorBottom
        AnchorLeft = iAnchorLeft
        AnchorRight = iAnchorRight
    End Sub

    Public Sub New(ByVal iOrigBounds As Rectangle, Optional ByVal iAnchorTop As Boolean = True, Optional ByVal iAnchorBottom As Boolean = True, Optional ByVal iAnchorLeft As Boolean = True, Optional ByVal iAnchorRight As Boolean = True)
        SetBounds(iOrigBounds, iAnchorTop, iAnchorBottom, iAnchorLeft, iAnchorRight)
    End Sub

    ''' <summary>
    ''' Missing attributes give zero coordinates. Anchors default to left and right, and each flag
    ''' is set when its word appears anywhere in the attribute text.
    ''' </summary>
    Public Sub New(ByRef ond As XmlNode, Optional ByVal CanvasWidth As Integer = 800, Optional ByVal CanvasHeight As Integer = 538)
        Dim sAnchors As String = oXML.GetAttr(ond, "anchors", "left,right")
        BaseWidth = CanvasWidth
        BaseHeight = CanvasHeight
        SetBounds(New Rectangle(oXML.GetAttrLong(ond, "x", 0), oXML.GetAttrLong(ond, "y", 0), oXML.GetAttrLong(ond, "width", 0), oXML.GetAttrLong(ond, "height", 0)), (InStr(sAnchors, "top") > 0), (InStr(sAnchors, "bottom") > 0), (InStr(sAnchors, "left") > 0), (InStr(sAnchors, "right") > 0))
    End Sub

    Public Function SetNewBounds(ByVal NewBounds As Rectangle) As Rectangle
        Me.NewBounds = GetNewRect(NewBounds)
        Return Me.NewBounds
    End Function

    Public Function GetNewRect(ByVal NewBounds As Rectangle) As Rectangle
        Dim RetRect As Rectangle = New Rectangle(OrigBounds.Location, OrigBounds.Size)

        ' With top and bottom both anchored, Y stays and the height grows with the canvas: base
        ' 538, height 100 and new height 638 give 200. With only top anchored, nothing changes.
        If AnchorTop And AnchorBottom Then
            RetRect.Height = NewBounds.Height - (BaseHeight - OrigBounds.Height)
        ElseIf Not AnchorTop Then
            If AnchorBottom Then
                ' Keeps the bottom gap: top 400, height 100, base 538 and new height 638 give Y =
                ' 638 - 38 - 100 = 500.
                RetRect.Y = NewBounds.Height - (BaseHeight - (OrigBounds.Height + OrigBounds.Top)) - OrigBounds.Height
            Else
                ' With neither edge anchored, the rectangle shifts by half the growth so it stays
                ' centred.
                RetRect.Y = OrigBounds.Y + ((NewBounds.Height - BaseHeight) / 2)
            End If
        End If

        If AnchorLeft And AnchorRight Then
            RetRect.Width = NewBounds.Width - (BaseWidth - OrigBounds.Right) - OrigBounds.Left
        ElseIf Not AnchorLeft Then
            If AnchorRight Then
                ' Keeps the right margin: left 600, width 100, base 800 and new width 1000 give X
                ' = 1000 - 200 = 800.
                RetRect.X = NewBounds.Width - (BaseWidth - OrigBounds.Right + OrigBounds.Width)
            Else
                RetRect.X = OrigBounds.X + ((NewBounds.Width - BaseWidth) / 2)
            End If
        End If

        Return RetRect
    End Function
End Class
