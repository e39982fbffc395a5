Partial Class frmSplash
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

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  Friend WithEvents imgIcons As System.Windows.Forms.ImageList
  Friend WithEvents picLoading As System.Windows.Forms.PictureBox
  Friend WithEvents SkinBoxControl1 As SkinBoxControl
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container
    Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmSplash))
    Me.picLoading = New System.Windows.Forms.PictureBox
    Me.imgIcons = New System.Windows.Forms.ImageList(Me.components)
    Me.SkinBoxControl1 = New SkinBoxControl
    Me.SuspendLayout()
    '
    'picLoading
    '
    Me.picLoading.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
    Me.picLoading.Image = CType(resources.GetObject("picLoading.Image"), System.Drawing.Bitmap)
    Me.picLoading.Name = "picLoading"
    Me.picLoading.Size = New System.Drawing.Size(456, 144)
    Me.picLoading.TabIndex = 6
    Me.picLoading.TabStop = False
    '
    'imgIcons
    '
    Me.imgIcons.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
    Me.imgIcons.ImageSize = New System.Drawing.Size(20, 50)
    Me.imgIcons.ImageStream = CType(resources.GetObject("imgIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
    Me.imgIcons.TransparentColor = System.Drawing.Color.Transparent
    '
    'SkinBoxControl1
    '
    Me.SkinBoxControl1.AlphaShift = 1.0!
    Me.SkinBoxControl1.BlueShift = 1.0!
    Me.SkinBoxControl1.CurrentSkin = SkinBoxControl.SkinType.Bevel
    Me.SkinBoxControl1.GreenShift = 1.0!
    Me.SkinBoxControl1.LeftBottomOverlay = Nothing
    Me.SkinBoxControl1.LeftTopOverlay = Nothing
    Me.SkinBoxControl1.Location = New System.Drawing.Point(0, 96)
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
    Me.SkinBoxControl1.TabIndex = 10
    Me.SkinBoxControl1.TabStop = False
    Me.SkinBoxControl1.Visible = False
    '
    'frmSplash
    '
    Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
    Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
    Me.ClientSize = New System.Drawing.Size(383, 144)
    Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.picLoading, Me.SkinBoxControl1})
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
    Me.Name = "frmSplash"
    Me.ShowInTaskbar = False
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
    Me.TopMost = True
    Me.TransparencyKey = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
    Me.ResumeLayout(False)

  End Sub

End Class
