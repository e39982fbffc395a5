' Draws a resizable nine-slice frame inside a PictureBox. MasterImage stacks skin variants as
' bands PartHeight pixels tall, and FixSkinImage cuts the band chosen by CurrentSkin.
' ReSplitSkinnedPanel optionally tints that band and splits it at the SX and SY guides into the
' nine slices of a SkinBox. Paint composes the slices and corner overlays into a cached bitmap the
' size of the control, and rebuilds it when SkinDirty is set or the size changes. Most setters set
' SkinDirty and invalidate, the drawing methods clear it after resplitting, and exceptions are
' swallowed so a failed step keeps the previous slices.
Imports System.ComponentModel

Partial Public Class SkinBoxControl
    Inherits System.Windows.Forms.PictureBox

    ''' <summary>
    ''' Starts True and is set by the colour, guide and image setters. DrawExternal and
    ''' DrawExternalOverlay clear it after resplitting, which stops Paint rebuilding its cache on
    ''' every paint.
    ''' </summary>
    Public SkinDirty As Boolean = True
    ''' <summary>
    ''' The band of the master image for the current skin. It is set to Nothing when the master
    ''' image, part height or skin changes, which forces Paint to rebuild.
    ''' </summary>
    Private mvarSkinImage As System.Drawing.Image = Nothing
    Private mvarMasterImage As System.Drawing.Image = Nothing
    ''' <summary>
    ''' Height of one skin band; band n of the master image starts at y = n * PartHeight.
    ''' </summary>
    Private mvarPartHeight As Integer = 20
    Private mvarCurrentSkin As SkinType = SkinType.Bevel
    ''' <summary>
    ''' Slices used by Paint and the DrawExternal methods; CreateSkinBox fills separate SkinBox
    ''' instances instead.
    ''' </summary>
    Private dtSkinBox As New SkinBox
    ''' <summary>
    ''' Column guides: left is 0 to SX1, middle is SX1 to SX2 and right is SX3 to the band's right
    ''' edge, so pixels from SX2 to SX3 are never copied. On a 40-pixel band the defaults give
    ''' widths 5, 5 and 15.
    ''' </summary>
    Private mvarSX1 As Integer = 5, mvarSX2 As Integer = 10, mvarSX3 As Integer = 25
    ''' <summary>
    ''' Row guides, used the same way. With the default PartHeight of 20, an SY3 of 25 gives the
    ''' bottom row a height of -5, so its slices are not cut.
    ''' </summary>
    Private mvarSY1 As Integer = 5, mvarSY2 As Integer = 10, mvarSY3 As Integer = 25
    Private mvarColorShift As Boolean = False
    ''' <summary>
    ''' Channel multipliers, applied only when ShiftColors is true; 1.0 leaves a channel unchanged.
    ''' </summary>
    Private mvarRedShift As Single = 1.0, mvarGreenShift As Single = 1.0, mvarBlueShift As Single = 1.0, mvarAlphaShift As Single = 1.0
    ''' <summary>
    ''' Corner images drawn over the frame at their natural size, each aligned to its own corner.
    ''' </summary>
    Private mvarRightTopOverlay As System.Drawing.Image = Nothing,
        mvarLeftTopOverlay As System.Drawing.Image = Nothing,
        mvarRightBottomOverlay As System.Drawing.Image = Nothing,
        mvarLeftBottomOverlay As System.Drawing.Image = Nothing

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' The overlay setters neither set SkinDirty nor invalidate, so the cached background shows a
    ''' new overlay only after its next rebuild.
    ''' </summary>
    Public Property RightTopOverlay As System.Drawing.Image
        Get
            Return mvarRightTopOverlay
        End Get
        Set(value As System.Drawing.Image)
            mvarRightTopOverlay = value
        End Set
    End Property
    Public Property LeftTopOverlay As System.Drawing.Image
        Get
            Return mvarLeftTopOverlay
        End Get
        Set(value As System.Drawing.Image)
            mvarLeftTopOverlay = value
        End Set
    End Property
    Public Property RightBottomOverlay As System.Drawing.Image
        Get
            Return mvarRightBottomOverlay
        End Get
        Set(value As System.Drawing.Image)
            mvarRightBottomOverlay = value
        End Set
    End Property
    Public Property LeftBottomOverlay As System.Drawing.Image
        Get
            Return mvarLeftBottomOverlay
        End Get
        Set(value As System.Drawing.Image)
            mvarLeftBottomOverlay = value
        End Set
    End Property
    ''' <summary>
    ''' The colour setters mark the skin dirty and invalidate, so the next Paint recuts and retints
    ''' the slices.
    ''' </summary>
    <Category("Color Processing")> Public Property ShiftColors As Boolean
        Get
            Return mvarColorShift
        End Get
        Set(value As Boolean)
            mvarColorShift = value
            SkinDirty = True
            Invalidate()
        End Set
    End Property
    <Category("Color Processing")> Public Property RedShift As Single
        Get
            Return mvarRedShift
        End Get
        Set(value As Single)
            mvarRedShift = value
            SkinDirty = True
            Invalidate()
        End Set
    End Property
    <Category("Color Processing")> Public Property GreenShift As Single
        Get
            Return mvarGreenShift
        End Get
        Set(value As Single)
            mvarGreenShift = value
            SkinDirty = True
            Invalidate()
        End Set
    End Property
    <Category("Color Processing")> Public Property BlueShift As Single
        Get
            Return mvarBlueShift
        End Get
        Set(value As Single)
            mvarBlueShift = value
            SkinDirty = True
            Invalidate()
        End Set
    End Property
    <Category("Color Processing")> Public Property AlphaShift As Single
        Get
            Return mvarAlphaShift
        End Get
        Set(value As Single)
            mvarAlphaShift = value
            SkinDirty = True
            Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' Recuts the band on every call, even when one is already cut. For Ruffle (2) with PartHeight
    ''' 20 the band is the master's full width from y 40 to 60. With no master image the existing
    ''' band is kept.
    ''' </summary>
    Public Sub FixSkinImage()
        'Create the SkinImage if not currently correct

        If Not mvarMasterImage Is Nothing Then GetImageSlice(mvarSkinImage, mvarMasterImage, New Rectangle(0, mvarCurrentSkin * mvarPartHeight, mvarMasterImage.Width, mvarPartHeight))
    End Sub
    'Properties for the Skinned Panel component.
    <Category("Skinned Panel")> Public Property MasterImage() As System.Drawing.Image
        Get
            Return mvarMasterImage
        End Get
        Set(value As System.Drawing.Image)
            ' Clearing the cut band makes Paint's rebuild test true even after SkinDirty has been
            ' cleared.
            mvarMasterImage = value
            mvarSkinImage = Nothing
            SkinDirty = True
            Invalidate()
        End Set
    End Property

    Public Property PartHeight() As Integer
        Get
            Return mvarPartHeight
        End Get
        Set(value As Integer)
            mvarPartHeight = value
            mvarSkinImage = Nothing
            SkinDirty = True
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' The enum's ordinal is the band index, from Bevel at 0 to Sloped at 4.
    ''' </summary>
    Public Property CurrentSkin() As SkinType
        Get
            Return mvarCurrentSkin
        End Get
        Set(value As SkinType)
            mvarCurrentSkin = value
            mvarSkinImage = Nothing
            SkinDirty = True
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' The getters return by assigning to the property name. A guide change keeps the band and only
    ''' marks the slices for recutting.
    ''' </summary>
    <Category("Skinned Panel")> Public Property SX1() As Integer
        Get
            SX1 = mvarSX1
        End Get
        Set(value As Integer)
            mvarSX1 = value
            SkinDirty = True
            Invalidate()
        End Set
    End Property

    <Category("Skinned Panel")> Public Property SX2() As Integer
        Get
            SX2 = mvarSX2
        End Get
        Set(value As Integer)
            mvarSX2 = value
            SkinDirty = True
            Invalidate()
        End Set
    End Property

    <Category("Skinned Panel")> Public Property SX3() As Integer
        Get
            SX3 = mvarSX3
        End Get
        Set(value As Integer)
            mvarSX3 = value
            SkinDirty = True
            Invalidate()
        End Set
    End Property

    <Category("Skinned Panel")> Public Property SY1() As Integer
        Get
            SY1 = mvarSY1
        End Get
        Set(value As Integer)
            mvarSY1 = value
            SkinDirty = True
            Invalidate()
        End Set
    End Property

    <Category("Skinned Panel")> Public Property SY2() As Integer
        Get
            SY2 = mvarSY2
        End Get
        Set(value As Integer)
            mvarSY2 = value
            SkinDirty = True
            Invalidate()
        End Set
    End Property

    <Category("Skinned Panel")> Public Property SY3() As Integer
        Get
            SY3 = mvarSY3
        End Get
        Set(value As Integer)
            mvarSY3 = value
            SkinDirty = True
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Writes a new bitmap the size of rSrc into ImageIn, which is ByRef, so the caller's field is
    ''' replaced. The region is copied 1:1 in pixels. When either side is zero or negative nothing
    ''' is allocated, and ImageIn keeps an older slice or Nothing.
    ''' </summary>
    Public Sub GetImageSlice(ByRef ImageIn As System.Drawing.Image, ByRef ImageSrc As System.Drawing.Image, ByVal rSrc As Rectangle)
        'Slices a section out of the borderimage
        Try
            If rSrc.Width > 0 And rSrc.Height > 0 Then
                ImageIn = New System.Drawing.Bitmap(rSrc.Width, rSrc.Height)
                Using g As Graphics = Drawing.Graphics.FromImage(ImageIn)
                    g.DrawImage(ImageSrc, 0, 0, rSrc, System.Drawing.GraphicsUnit.Pixel)
                End Using
            End If
        Catch ex As Exception

        End Try
    End Sub

    Public Sub ReSplitSkinnedPanel(ByRef SkBox As SkinBox)
        'If the property sheet is loaded then the delayed refon the SY2 and SX2 properties prevents
        'recalculation of the skin leaving the image too small.
        'This detects and prevents this condition.
        Try
            ' The band is recut first so the guides apply to the current skin. With no band,
            ' CreateParts throws on its width and the handler keeps the old slices.
            FixSkinImage()

            ' Each shift is scaled to 0-255 here and divided back by 255 in CreateParts, so 0.5
            ' becomes 128 and then about 0.502. Color.FromArgb throws for a shift outside 0 to 1,
            ' and the handler then leaves the previous slices in place. Without ShiftColors the
            ' slices are cut from the skin image as it is.
            If mvarColorShift Then
                SkBox.CreateParts(mvarSkinImage, Me, Color.FromArgb(CInt(255 * mvarRedShift), CInt(255 * mvarGreenShift), CInt(255 * mvarBlueShift)), mvarAlphaShift)
            Else
                SkBox.CreateParts(mvarSkinImage, Me)
            End If
        Catch ex As Exception

        End Try

    End Sub
    Private _bkground As Image
    ''' <summary>
    ''' Runs on the Paint event, so the frame is drawn over whatever the PictureBox itself painted.
    ''' </summary>
    Private Sub SkinBoxControl_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        'Draw the control

        Try
            ' The background is a cached bitmap of the control's size, built only when the skin is
            ' marked dirty, one of the images is missing or the control has been resized.
            If SkinDirty Or mvarSkinImage Is Nothing OrElse _bkground Is Nothing OrElse _bkground.Size <> Size Then
                ReSplitSkinnedPanel(dtSkinBox)
                If Not _bkground Is Nothing Then _bkground.Dispose()
                _bkground = New Bitmap(Width, Height)
                Using g As Graphics = Graphics.FromImage(_bkground)
                    ' Bakes the overlay fields into the cached bitmap. DrawExternalOverlay also
                    ' clears SkinDirty, so later paints reuse the cache until it is marked dirty
                    ' again or the size changes.
                    DrawExternalOverlay(g, Width, Height, mvarLeftTopOverlay, mvarLeftBottomOverlay, mvarRightTopOverlay, mvarRightBottomOverlay)
                End Using
            End If
            If Not _bkground Is Nothing Then
                e.Graphics.DrawImageUnscaled(_bkground, 0, 0)
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Draws the frame and this control's overlays onto any Graphics at any size. The frame and the
    ''' overlays use separate Try blocks, so a failure drawing the frame still lets the overlays
    ''' draw.
    ''' </summary>
    Public Sub DrawExternal(ByRef g As Graphics, iW As Integer, iH As Integer)
        Try
            If SkinDirty Or mvarSkinImage Is Nothing Then
                ReSplitSkinnedPanel(dtSkinBox)
                ' The cached background still holds the old slices, so the next Paint rebuilds it.
                _bkground = Nothing
            End If
            ' Cleared after the resplit so the slices are not cut again.
            SkinDirty = False
            dtSkinBox.Draw(g, New Rectangle(0, 0, iW, iH))
        Catch ex As Exception

        End Try
        Try
            ' Overlays are placed by their own size: a 16 by 16 right-bottom image on a 100 by 40
            ' area lands at (84, 24). Left-top is drawn last, so it lies on top where corners
            ' overlap.
            If Not mvarRightBottomOverlay Is Nothing Then g.DrawImage(mvarRightBottomOverlay, iW - mvarRightBottomOverlay.Width, iH - mvarRightBottomOverlay.Height)
            If Not mvarRightTopOverlay Is Nothing Then g.DrawImage(mvarRightTopOverlay, iW - mvarRightTopOverlay.Width, 0)
            If Not mvarLeftBottomOverlay Is Nothing Then g.DrawImage(mvarLeftBottomOverlay, 0, iH - mvarLeftBottomOverlay.Height)
            If Not mvarLeftTopOverlay Is Nothing Then g.DrawImage(mvarLeftTopOverlay, 0, 0)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Works like DrawExternal, but the overlays come from the arguments, so a caller can omit or
    ''' swap them. Everything shares one Try, so an exception in the frame also skips the overlays.
    ''' </summary>
    Public Sub DrawExternalOverlay(ByRef g As Graphics, iW As Integer, iH As Integer, Optional iLT As Image = Nothing, Optional iLB As Image = Nothing, Optional iRT As Image = Nothing, Optional iRB As Image = Nothing)
        Try
            If SkinDirty Or mvarSkinImage Is Nothing Then
                ReSplitSkinnedPanel(dtSkinBox)
            End If
            SkinDirty = False
            dtSkinBox.Draw(g, New Rectangle(0, 0, iW, iH))
            If Not iRB Is Nothing Then g.DrawImage(iRB, iW - iRB.Width, iH - iRB.Height)
            If Not iRT Is Nothing Then g.DrawImage(iRT, iW - iRT.Width, 0)
            If Not iLB Is Nothing Then g.DrawImage(iLB, 0, iH - iLB.Height)
            If Not iLT Is Nothing Then g.DrawImage(iLT, 0, 0)
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Also handles Move. Paint compares the cached bitmap's size with the control's, so only a
    ''' size change forces a rebuild.
    ''' </summary>
    Private Sub SkinBoxControl_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize, MyBase.Move
        Invalidate()
    End Sub
    Private Sub SkinBoxControl_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Click
        Invalidate()
    End Sub
    ''' <summary>
    ''' Builds a diagonal colour matrix that multiplies red, green, blue and alpha by the factors;
    ''' Matrix44 keeps the homogeneous term at 1, and the defaults leave the image unchanged. The
    ''' caller owns the returned ImageAttributes.
    ''' </summary>
    Public Function GetColorMatrix(Optional ByVal cmRed As Single = 1.0, Optional ByVal cmGreen As Single = 1.0, Optional ByVal cmBlue As Single = 1.0, Optional ByVal cmAlpha As Single = 1.0) As System.Drawing.Imaging.ImageAttributes
        Dim cm As System.Drawing.Imaging.ColorMatrix = New System.Drawing.Imaging.ColorMatrix
        cm.Matrix00 = cmRed
        cm.Matrix11 = cmGreen
        cm.Matrix22 = cmBlue
        cm.Matrix33 = cmAlpha
        cm.Matrix44 = 1.0
        GetColorMatrix = New System.Drawing.Imaging.ImageAttributes
        GetColorMatrix.SetColorMatrix(cm)
    End Function
    ''' <summary>
    ''' Builds an independent tinted SkinBox from the current band without touching the control's
    ''' own slices or SkinDirty. If cutting or slicing fails, the returned SkinBox holds Nothing or
    ''' partly filled slices.
    ''' </summary>
    Public Function CreateSkinBox(mColor As System.Drawing.Color, Optional Alpha As Single = 1.0) As SkinBox
        Dim newSkinBox As New SkinBox
        Try
            FixSkinImage()
            newSkinBox.CreateParts(mvarSkinImage, Me, mColor, Alpha)
        Catch ex As Exception

        End Try
        Return newSkinBox
    End Function
    Public Enum SkinType
        Bevel
        Ring
        Ruffle
        Inset
        Sloped
    End Enum
    ''' <summary>
    ''' Holds the nine slices cut from one band and draws them: corners and side columns keep their
    ''' width and height, and middles stretch to fill the bounds.
    ''' </summary>
    Public Class SkinBox
        'Store the SkinBox image slices
        Public LeftBottomImage As System.Drawing.Image = Nothing
        Public RightBottomImage As System.Drawing.Image = Nothing
        Public RightBottomOverlayImage As System.Drawing.Image = Nothing
        Public MiddleTopImage As System.Drawing.Image = Nothing
        Public MiddleBottomImage As System.Drawing.Image = Nothing
        Public LeftTopImage As System.Drawing.Image = Nothing
        Public RightTopImage As System.Drawing.Image = Nothing
        Public MiddleImage As System.Drawing.Image = Nothing
        Public LeftImage As System.Drawing.Image = Nothing
        Public RightImage As System.Drawing.Image = Nothing

        Public Function GetColorMatrix(Optional ByVal cmRed As Single = 1.0, Optional ByVal cmGreen As Single = 1.0, Optional ByVal cmBlue As Single = 1.0, Optional ByVal cmAlpha As Single = 1.0) As System.Drawing.Imaging.ImageAttributes
            Dim cm As System.Drawing.Imaging.ColorMatrix = New System.Drawing.Imaging.ColorMatrix
            cm.Matrix00 = cmRed
            cm.Matrix11 = cmGreen
            cm.Matrix22 = cmBlue
            cm.Matrix33 = cmAlpha
            cm.Matrix44 = 1.0
            GetColorMatrix = New System.Drawing.Imaging.ImageAttributes
            GetColorMatrix.SetColorMatrix(cm)
        End Function

        ''' <summary>
        ''' Tints the whole band through the colour matrix into a same-sized copy, then slices the
        ''' copy with cpSrc's guides. The copy can be disposed afterwards because each slice is
        ''' drawn into its own new bitmap.
        ''' </summary>
        Public Sub CreateParts(ByRef imgMaster As System.Drawing.Image,
                               cpSrc As SkinBoxControl,
                               ByRef newColorOverlay As System.Drawing.Color,
                               newAlpha As Single)
            'Take the image in imgsrc and split it into 9 sections based on the current properties
            'shifting the color if required.
            Dim myImageAttributes As System.Drawing.Imaging.ImageAttributes = Nothing
            'Color Shift
            myImageAttributes = GetColorMatrix(newColorOverlay.R / 255, newColorOverlay.G / 255, newColorOverlay.B / 255, newAlpha)

            Dim imgClone As System.Drawing.Image = New Bitmap(imgMaster.Width, imgMaster.Height)
            Using g As Graphics = Graphics.FromImage(imgClone)
                g.DrawImage(imgMaster, New Rectangle(0, 0, imgMaster.Width, imgMaster.Height), 0, 0, imgMaster.Width, imgMaster.Height, GraphicsUnit.Pixel, myImageAttributes)
            End Using
            myImageAttributes.Dispose()

            CreateParts(imgClone, cpSrc)
            imgClone.Dispose()
        End Sub
        ''' <summary>
        ''' Cuts the nine slices using cpSrc's guides. Each goes through GetImageSlice, so a slice
        ''' whose width or height is not positive keeps its previous image.
        ''' </summary>
        Public Sub CreateParts(ByRef imgsrc As System.Drawing.Image,
                               cpSrc As SkinBoxControl)
            'Take the image in imgsrc and split it into 9 sections based on the current properties
            'Sections
            Dim MW As Integer = cpSrc.SX2 - cpSrc.SX1 'Middle top width
            ' The right column runs from SX3 to the image edge; a 40-pixel band with SX3 at 25
            ' gives 15.
            Dim R3 As Integer = imgsrc.Width - cpSrc.SX3 ' rhs width
            Dim MH As Integer = cpSrc.SY2 - cpSrc.SY1 'Middle height
            ' The bottom row runs from SY3 to the image bottom, and its height is zero or negative
            ' when SY3 is at or below that edge.
            Dim B3 As Integer = (imgsrc.Height - cpSrc.SY3)
            'Fill the LH edge
            cpSrc.GetImageSlice(LeftTopImage, imgsrc, New Rectangle(0, 0, cpSrc.SX1, cpSrc.SY1))
            cpSrc.GetImageSlice(LeftImage, imgsrc, New Rectangle(0, cpSrc.SY1, cpSrc.SX1, MH))
            cpSrc.GetImageSlice(LeftBottomImage, imgsrc, New Rectangle(0, cpSrc.SY3, cpSrc.SX1, B3))
            'Fill the middle
            cpSrc.GetImageSlice(MiddleTopImage, imgsrc, New Rectangle(cpSrc.SX1, 0, MW, cpSrc.SY1))
            cpSrc.GetImageSlice(MiddleImage, imgsrc, New Rectangle(cpSrc.SX1, cpSrc.SY1, MW, MH))
            cpSrc.GetImageSlice(MiddleBottomImage, imgsrc, New Rectangle(cpSrc.SX1, cpSrc.SY3, MW, B3))
            'Fill the RHS
            cpSrc.GetImageSlice(RightTopImage, imgsrc, New Rectangle(cpSrc.SX3, 0, R3, cpSrc.SY1))
            cpSrc.GetImageSlice(RightImage, imgsrc, New Rectangle(cpSrc.SX3, cpSrc.SY1, R3, MH))
            cpSrc.GetImageSlice(RightBottomImage, imgsrc, New Rectangle(cpSrc.SX3, cpSrc.SY3, R3, B3))
        End Sub
        ''' <summary>
        ''' Lays out three rows: the top at Bounds.Y with LeftTopImage's height, the middle
        ''' stretched to fill what remains, and the bottom directly under it. Heights come from the
        ''' left column, so a missing left slice counts as 0. A height of 100 with top 5 and bottom
        ''' 10 gives the middle 85.
        ''' </summary>
        Public Sub Draw(ByRef g As Graphics, ByRef Bounds As Rectangle)
            'Draw the control from the images according to the grid coordinates, eveything in client coords
            Dim ImageScaleHeight As Integer, CenterImageHeight As Integer, BottomImageHeight As Integer
            Dim SidesImageHeight As Integer = 0
            Try
                ImageScaleHeight = IIf(Not LeftTopImage Is Nothing, LeftTopImage.Height, 0)
                CenterImageHeight = IIf(Not LeftImage Is Nothing, LeftImage.Height, 0)
                BottomImageHeight = IIf(Not LeftBottomImage Is Nothing, LeftBottomImage.Height, 0)
                Dim R1 As Integer = (Bounds.Height - ImageScaleHeight - BottomImageHeight)
                ' With no LeftImage the divisor is 0, so the Mod throws and the handler skips the
                ' whole frame.
                Dim R2 = R1 Mod CenterImageHeight
                SidesImageHeight = (R1 - R2) / CenterImageHeight
                DrawScaledRow(g, LeftTopImage, MiddleTopImage, RightTopImage, Bounds.Y, , , Bounds.Width, Bounds.X)
                ' The middle row is drawn only when there is room. With a height of 12, top 5 and
                ' bottom 10, R1 is -3, so the bottom row starts at Y + 2, over the top row.
                If Bounds.Height > ImageScaleHeight + BottomImageHeight Then DrawScaledRow(g, LeftImage, MiddleImage, RightImage, ImageScaleHeight + Bounds.Y, R1, , Bounds.Width, Bounds.X)
                DrawScaledRow(g, LeftBottomImage, MiddleBottomImage, RightBottomImage, R1 + Bounds.Y + ImageScaleHeight, , , Bounds.Width, Bounds.X)
            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' Draws one row: the left image at XOffset and the right image against the right edge,
        ''' each at natural width, with the middle stretched across the gap rather than tiled. Left
        ''' and right use maxheight or the left image's height, and the middle uses maxheight or its
        ''' own height.
        ''' </summary>
        Public Sub DrawScaledRow(ByRef g As Graphics, ByRef imgL As Image, ByRef imgM As Image, ByRef imgR As Image, ByVal y As Integer, Optional ByVal maxheight As Integer = -1, Optional ByVal frodo As Integer = 0, Optional ByVal maxWidth As Integer = 10, Optional ByVal XOffset As Integer = 0)
            Dim MW, L2, B2, ML, MR As Integer
            Try
                'draw a section of 3 images
                MW = maxWidth
                L2 = IIf(Not imgL Is Nothing, imgL.Width, 0)
                ML = IIf(Not imgM Is Nothing, imgM.Width, 0)
                MR = IIf(Not imgR Is Nothing, imgR.Width, 0)
                B2 = IIf(maxheight = -1, IIf(Not imgM Is Nothing, imgM.Height, 0), maxheight)
                Dim R1 As Integer = MW - L2 - MR
                ' A missing middle image makes ML 0, so the Mod throws and the row is skipped.
                ' With maxWidth 100, left 5 and right 15, the middle spans 80 pixels.
                Dim R2 = R1 Mod ML
                Dim MH As Integer = (R1 - R2) / ML
                '-2 2042.01 so that the repeated rectangles don't have any gaps between them.
                If Not imgL Is Nothing Then
                    If maxheight = -1 Then maxheight = imgL.Height
                    ' Each source rectangle drops a one-pixel border on every side, so a 5 by 5
                    ' slice stretches its inner 3 by 3 pixels to the destination.
                    g.DrawImage(imgL, New Rectangle(XOffset, y, imgL.Width, maxheight), 1, 1, imgL.Width - 2, imgL.Height - 2, GraphicsUnit.Pixel)
                End If
                ' When the side widths fill or exceed the row, the middle is skipped and the sides
                ' overlap.
                If R1 > 0 Then g.DrawImage(imgM, New Rectangle(L2 + XOffset, y, R1, B2), 1, 1, imgM.Width - 2, imgM.Height - 2, GraphicsUnit.Pixel)
                ' A 100-wide row with a 15-wide right image starts that image at XOffset + 85.
                If Not imgR Is Nothing Then g.DrawImage(imgR, New Rectangle(MW - MR + XOffset, y, MR, maxheight), 1, 1, imgR.Width - 2, imgR.Height - 2, GraphicsUnit.Pixel)
            Catch ex As Exception

            End Try
        End Sub
    End Class
End Class
