' Holds a text style and paints titles with it onto a Graphics. The style is a pixel-sized font
' plus fore, selected and shadow colours and a shadow size. Each drawing method first truncates
' the title with ".." through GDIUtils and can centre it horizontally or around a vertical
' midline. It then paints a shadow pass before the foreground pass, so the text sits on top. A
' style is built by copying another UserFont and then overriding values from XML attributes.
Option Explicit On

Imports System.Drawing.Text
Imports System.Drawing.Drawing2D

Public Class UserFont
    Public CoreFont As New Font("Tahoma", 24, FontStyle.Bold, GraphicsUnit.Pixel)
    Public ForeColor As Color = Color.White
    Public SelectedColor As Color = Color.Yellow
    Public ShadowColor As Color = Color.Black
    Public ShadowSize As Long = 3
    Public DoShadow As Boolean = True

    Sub Draw(ByRef g As Graphics, ByVal Title As String, ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, Optional ByVal CenterText As Boolean = False, Optional ByVal CenterVert As Integer = -1, Optional ByVal Selected As Boolean = False)
        Dim sTitle As String = GDIUtils.GetTruncatedString(g, CoreFont, Title, "..", w, -1)
        ' Centres the text within w using the measured width of the truncated text: with w 200 and
        ' text 120 wide, x moves right by 40.
        If CenterText Then x += Int((w - g.MeasureString(sTitle, CoreFont).Width) / 2)
        ' A CenterVert of 0 or more is a midline offset from y: CenterVert 20 and a font height of
        ' 29 give 20 - Int(14.5) = 6.
        Dim VertOffset As Integer = IIf(CenterVert > -1, CenterVert - Int((CoreFont.Height) / 2), 0)
        Using oShadow As New SolidBrush(ShadowColor), oFore As New SolidBrush(IIf(Selected, SelectedColor, ForeColor))
            ' ShadowSize alone decides whether the shadow pass runs, offset down and right by that
            ' many pixels. It must come before the foreground draw so it lies beneath.
            If ShadowSize <> 0 Then g.DrawString(sTitle, CoreFont, oShadow, x + ShadowSize, (y + VertOffset) + ShadowSize)
            g.DrawString(sTitle, CoreFont, oFore, x, (y + VertOffset))
        End Using
    End Sub

    Function DrawOutline(ByRef g As Graphics, ByVal Title As String, ByRef myRect As Rectangle, Optional ByVal CenterText As Boolean = False, Optional ByVal CenterVert As Integer = -1, Optional ByVal Selected As Boolean = False) As String
        Dim x As Integer = myRect.Left
        Dim y As Integer = myRect.Top
        Dim w As Integer = myRect.Width
        Dim tTitle As String = GDIUtils.GetTruncatedString(g, CoreFont, Title, "..", w, myRect.Height)
        If CenterText Then x += Int((w - g.MeasureString(tTitle, CoreFont).Width) / 2)
        Dim VertOffset As Integer = IIf(CenterVert > -1, CenterVert - Int((CoreFont.Height) / 2), 0)
        Dim iTargRectF As RectangleF = New RectangleF(x, y + VertOffset, myRect.Width, myRect.Height)
        Using oShadow As New SolidBrush(ShadowColor), oFore As New SolidBrush(IIf(Selected, SelectedColor, ForeColor))
            ' Nine shadow passes at -2, 0 and 2 pixels on each axis ring the text with an outline.
            ' ShadowSize plays no part here.
            For i As Integer = -1 To 1
                For j As Integer = -1 To 1
                    iTargRectF.X = x + i * 2
                    iTargRectF.Y = y + VertOffset + j * 2
                    g.DrawString(tTitle, CoreFont, oShadow, iTargRectF)
                Next
            Next
            g.DrawString(tTitle, CoreFont, oFore, New RectangleF(x, y + VertOffset, myRect.Width, myRect.Height))
        End Using
        ' Returns the truncated text so the caller knows what was actually shown.
        Return tTitle
    End Function

    Function Draw(ByRef g As Graphics, ByVal Title As String, ByRef myRect As Rectangle, Optional ByVal CenterText As Boolean = False, Optional ByVal CenterVert As Integer = -1, Optional ByVal Selected As Boolean = False) As String
        Dim x As Integer = myRect.Left
        Dim y As Integer = myRect.Top
        Dim w As Integer = myRect.Width
        Dim tTitle As String = GDIUtils.GetTruncatedString(g, CoreFont, Title, "..", w, myRect.Height)
        If CenterText Then x += Int((w - g.MeasureString(tTitle, CoreFont).Width) / 2)
        Dim VertOffset As Integer = IIf(CenterVert > -1, CenterVert - Int((CoreFont.Height) / 2), 0)
        Using oShadow As New SolidBrush(ShadowColor), oFore As New SolidBrush(IIf(Selected, SelectedColor, ForeColor))
            If ShadowSize <> 0 Then g.DrawString(tTitle, CoreFont, oShadow, New RectangleF(x + ShadowSize, (y + VertOffset) + ShadowSize, myRect.Width, myRect.Height))
            g.DrawString(tTitle, CoreFont, oFore, New RectangleF(x, y + VertOffset, myRect.Width, myRect.Height))
        End Using
        Return tTitle
    End Function

    Public Sub SetFromDefaultFont(ByRef InFont As UserFont)
        ' Clone gives this style its own Font object, so replacing CoreFont later leaves the
        ' source style's font alone.
        CoreFont = InFont.CoreFont.Clone()
        ShadowColor = InFont.ShadowColor
        DoShadow = InFont.DoShadow
        SelectedColor = InFont.SelectedColor
        ShadowSize = InFont.ShadowSize
        ForeColor = InFont.ForeColor
    End Sub

    Public Sub LoadFromXMLSetting(ByRef oNd As Xml.XmlNode, ByRef DFont As UserFont)
        ' The defaults must be copied first, because the single-argument overload uses the current
        ' values as fallbacks for missing attributes.
        SetFromDefaultFont(DFont)
        LoadFromXMLSetting(oNd)
    End Sub

    Public Sub LoadFromXMLSetting(ByRef oNd As Xml.XmlNode)
        Dim tFam As String = oXML.GetAttr(oNd, "family", CoreFont.FontFamily.Name)
        Dim tSize As Long = oXML.GetAttrLong(oNd, "size", CoreFont.Size)
        ' Each style flag compares its attribute with "true". A missing attribute falls back to
        ' the current font's flag.
        Dim tBold As Boolean = oXML.GetAttr(oNd, "bold", IIf(CoreFont.Bold, "true", "false")) = "true"
        Dim tItalic As Boolean = oXML.GetAttr(oNd, "italic", IIf(CoreFont.Italic, "true", "false")) = "true"
        Dim tUnderline As Boolean = oXML.GetAttr(oNd, "underline", IIf(CoreFont.Underline, "true", "false")) = "true"
        ' FontStyle.Regular is zero, so ORing it in for a cleared flag adds nothing.
        CoreFont = New Font(tFam, tSize, IIf(tBold, FontStyle.Bold, FontStyle.Regular) Or IIf(tItalic, FontStyle.Italic, FontStyle.Regular) Or IIf(tUnderline, FontStyle.Underline, FontStyle.Regular), GraphicsUnit.Pixel)

        ShadowSize = oXML.GetAttrLong(oNd, "shadowsize", ShadowSize)
        ' DoShadow follows the size, so a zero or negative size turns it off.
        DoShadow = ShadowSize > 0

        ForeColor = GetColorSetting(oNd, "color", ForeColor)
        ShadowColor = GetColorSetting(oNd, "shadowcolor", ShadowColor)
        SelectedColor = GetColorSetting(oNd, "selectedcolor", SelectedColor)
    End Sub

    Function GetColorSetting(ByRef oNd As Xml.XmlNode, ByVal AttrName As String, ByRef DefaultColor As Color) As Color
        ' The default is assigned before the Try, so an empty attribute or any parsing exception
        ' returns it.
        GetColorSetting = DefaultColor
        Try
            Dim uC As String = oXML.GetAttr(oNd, AttrName, "")
            ' The parsed alpha is replaced with 255, so loaded colours are opaque.
            If uC <> "" Then GetColorSetting = Color.FromArgb(255, Color.FromArgb(GDIUtils.HexToInt(uC)))
        Catch
        End Try
    End Function
End Class
