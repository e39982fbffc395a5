Partial Class frmDlg
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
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
    Friend WithEvents imgDlg As System.Windows.Forms.ImageList
    Friend WithEvents picMessage As System.Windows.Forms.PictureBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmDlg))
        Me.picMessage = New System.Windows.Forms.PictureBox
        Me.imgDlg = New System.Windows.Forms.ImageList(Me.components)
        Me.SuspendLayout()
        '
        'picMessage
        '
        Me.picMessage.Location = New System.Drawing.Point(8, 8)
        Me.picMessage.Name = "picMessage"
        Me.picMessage.Size = New System.Drawing.Size(576, 288)
        Me.picMessage.TabIndex = 0
        Me.picMessage.TabStop = False
        '
        'imgDlg
        '
        Me.imgDlg.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.imgDlg.ImageSize = New System.Drawing.Size(32, 32)
        Me.imgDlg.ImageStream = CType(resources.GetObject("imgDlg.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgDlg.TransparentColor = System.Drawing.Color.Transparent
        '
        'frmDlg
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(592, 304)
        Me.ControlBox = False
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.picMessage})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.Name = "frmDlg"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Now Showing - Message"
        Me.TopMost = True
        Me.TransparencyKey = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
