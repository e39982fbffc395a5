Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents SkinBoxControl1 As TVGViewer.SkinBoxControl
    Friend WithEvents picChanOverlay As System.Windows.Forms.PictureBox
    Friend WithEvents imgIcons As System.Windows.Forms.ImageList
    Friend WithEvents pictureBox1 As TVGViewer.SkinBoxControl
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents pbHO As System.Windows.Forms.PictureBox
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents pbLogoSelected As System.Windows.Forms.PictureBox
    Friend WithEvents NotifyIcon1 As System.Windows.Forms.NotifyIcon
    Friend WithEvents ctxMain As System.Windows.Forms.ContextMenu
    Friend WithEvents picTmp As System.Windows.Forms.PictureBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Form1))
        Me.imgIcons = New System.Windows.Forms.ImageList(Me.components)
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.ctxMain = New System.Windows.Forms.ContextMenu
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.MenuItem5 = New System.Windows.Forms.MenuItem
        Me.MenuItem6 = New System.Windows.Forms.MenuItem
        Me.SkinBoxControl1 = New TVGViewer.SkinBoxControl
        Me.pictureBox1 = New TVGViewer.SkinBoxControl
        Me.pbHO = New System.Windows.Forms.PictureBox
        Me.pbLogoSelected = New System.Windows.Forms.PictureBox
        Me.picChanOverlay = New System.Windows.Forms.PictureBox
        Me.picTmp = New System.Windows.Forms.PictureBox
        Me.SuspendLayout()
        '
        'imgIcons
        '
        Me.imgIcons.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.imgIcons.ImageSize = New System.Drawing.Size(20, 50)
        Me.imgIcons.ImageStream = CType(resources.GetObject("imgIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgIcons.TransparentColor = System.Drawing.Color.Transparent
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.ContextMenu = Me.ctxMain
        Me.NotifyIcon1.Icon = CType(resources.GetObject("NotifyIcon1.Icon"), System.Drawing.Icon)
        Me.NotifyIcon1.Text = "Now Showing - Showshifter EPG"
        Me.NotifyIcon1.Visible = True
        '
        'ctxMain
        '
        Me.ctxMain.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem1, Me.MenuItem2, Me.MenuItem4, Me.MenuItem3, Me.MenuItem5, Me.MenuItem6})
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 0
        Me.MenuItem1.Text = "Activate EPG"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 1
        Me.MenuItem2.Text = "-"
        '
        'MenuItem4
        '
        Me.MenuItem4.Enabled = False
        Me.MenuItem4.Index = 2
        Me.MenuItem4.Text = "Refresh EPG Data"
        '
        'MenuItem3
        '
        Me.MenuItem3.Enabled = False
        Me.MenuItem3.Index = 3
        Me.MenuItem3.Text = "Reload Configuration"
        '
        'MenuItem5
        '
        Me.MenuItem5.Index = 4
        Me.MenuItem5.Text = "-"
        '
        'MenuItem6
        '
        Me.MenuItem6.Index = 5
        Me.MenuItem6.Text = "Unload"
        '
        'SkinBoxControl1
        '
        Me.SkinBoxControl1.AlphaShift = 1.0!
        Me.SkinBoxControl1.BlueShift = 1.0!
        Me.SkinBoxControl1.CurrentSkin = TVGViewer.SkinBoxControl.SkinType.Bevel
        Me.SkinBoxControl1.GreenShift = 1.0!
        Me.SkinBoxControl1.LeftBottomOverlay = Nothing
        Me.SkinBoxControl1.LeftTopOverlay = Nothing
        Me.SkinBoxControl1.Location = New System.Drawing.Point(32, 440)
        Me.SkinBoxControl1.MasterImage = CType(resources.GetObject("SkinBoxControl1.MasterImage"), System.Drawing.Bitmap)
        Me.SkinBoxControl1.Name = "SkinBoxControl1"
        Me.SkinBoxControl1.PartHeight = 20
        Me.SkinBoxControl1.RedShift = 0.0!
        Me.SkinBoxControl1.RightBottomOverlay = Nothing
        Me.SkinBoxControl1.RightTopOverlay = Nothing
        Me.SkinBoxControl1.ShiftColors = True
        Me.SkinBoxControl1.Size = New System.Drawing.Size(88, 32)
        Me.SkinBoxControl1.SX1 = 11
        Me.SkinBoxControl1.SX2 = 14
        Me.SkinBoxControl1.SX3 = 38
        Me.SkinBoxControl1.SY1 = 8
        Me.SkinBoxControl1.SY2 = 11
        Me.SkinBoxControl1.SY3 = 12
        Me.SkinBoxControl1.TabIndex = 9
        Me.SkinBoxControl1.TabStop = False
        Me.SkinBoxControl1.Visible = False
        '
        'pictureBox1
        '
        Me.pictureBox1.AlphaShift = 1.0!
        Me.pictureBox1.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.pictureBox1.BlueShift = 1.0!
        Me.pictureBox1.CurrentSkin = TVGViewer.SkinBoxControl.SkinType.Bevel
        Me.pictureBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pictureBox1.GreenShift = 0.3!
        Me.pictureBox1.LeftBottomOverlay = Nothing
        Me.pictureBox1.LeftTopOverlay = CType(resources.GetObject("pictureBox1.LeftTopOverlay"), System.Drawing.Bitmap)
        Me.pictureBox1.MasterImage = CType(resources.GetObject("pictureBox1.MasterImage"), System.Drawing.Bitmap)
        Me.pictureBox1.Name = "pictureBox1"
        Me.pictureBox1.PartHeight = 170
        Me.pictureBox1.RedShift = 0.3!
        Me.pictureBox1.RightBottomOverlay = CType(resources.GetObject("pictureBox1.RightBottomOverlay"), System.Drawing.Bitmap)
        Me.pictureBox1.RightTopOverlay = CType(resources.GetObject("pictureBox1.RightTopOverlay"), System.Drawing.Bitmap)
        Me.pictureBox1.ShiftColors = True
        Me.pictureBox1.Size = New System.Drawing.Size(792, 560)
        Me.pictureBox1.SX1 = 37
        Me.pictureBox1.SX2 = 53
        Me.pictureBox1.SX3 = 218
        Me.pictureBox1.SY1 = 85
        Me.pictureBox1.SY2 = 104
        Me.pictureBox1.SY3 = 136
        Me.pictureBox1.TabIndex = 10
        Me.pictureBox1.TabStop = False
        Me.pictureBox1.Visible = False
        '
        'pbHO
        '
        Me.pbHO.Image = CType(resources.GetObject("pbHO.Image"), System.Drawing.Bitmap)
        Me.pbHO.Location = New System.Drawing.Point(144, 232)
        Me.pbHO.Name = "pbHO"
        Me.pbHO.Size = New System.Drawing.Size(400, 56)
        Me.pbHO.TabIndex = 11
        Me.pbHO.TabStop = False
        Me.pbHO.Visible = False
        '
        'pbLogoSelected
        '
        Me.pbLogoSelected.Image = CType(resources.GetObject("pbLogoSelected.Image"), System.Drawing.Bitmap)
        Me.pbLogoSelected.Location = New System.Drawing.Point(32, 280)
        Me.pbLogoSelected.Name = "pbLogoSelected"
        Me.pbLogoSelected.Size = New System.Drawing.Size(120, 88)
        Me.pbLogoSelected.TabIndex = 12
        Me.pbLogoSelected.TabStop = False
        Me.pbLogoSelected.Visible = False
        '
        'picChanOverlay
        '
        Me.picChanOverlay.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.picChanOverlay.Cursor = System.Windows.Forms.Cursors.Cross
        Me.picChanOverlay.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.picChanOverlay.Location = New System.Drawing.Point(0, 416)
        Me.picChanOverlay.Name = "picChanOverlay"
        Me.picChanOverlay.Size = New System.Drawing.Size(792, 144)
        Me.picChanOverlay.TabIndex = 6
        Me.picChanOverlay.TabStop = False
        Me.picChanOverlay.Visible = False
        '
        'picTmp
        '
        Me.picTmp.Image = CType(resources.GetObject("picTmp.Image"), System.Drawing.Bitmap)
        Me.picTmp.Location = New System.Drawing.Point(448, 456)
        Me.picTmp.Name = "picTmp"
        Me.picTmp.Size = New System.Drawing.Size(136, 64)
        Me.picTmp.TabIndex = 13
        Me.picTmp.TabStop = False
        Me.picTmp.Visible = False
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(792, 560)
        Me.ControlBox = False
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.pbLogoSelected, Me.pbHO, Me.SkinBoxControl1, Me.picChanOverlay, Me.pictureBox1, Me.picTmp})
        Me.Cursor = System.Windows.Forms.Cursors.Cross
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form1"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "now-showing"
        Me.TopMost = True
        Me.TransparencyKey = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ResumeLayout(False)

    End Sub

End Class
