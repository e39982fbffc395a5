Partial Class frmSrch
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
  Friend WithEvents lbSearching As System.Windows.Forms.Label
  Friend WithEvents txtSearch As System.Windows.Forms.TextBox
  Friend WithEvents picLoading As System.Windows.Forms.PictureBox
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Me.txtSearch = New System.Windows.Forms.TextBox
    Me.lbSearching = New System.Windows.Forms.Label
    Me.picLoading = New System.Windows.Forms.PictureBox
    Me.SuspendLayout()
    '
    'txtSearch
    '
    Me.txtSearch.AcceptsTab = True
    Me.txtSearch.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
    Me.txtSearch.Font = New System.Drawing.Font("Impact", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.txtSearch.ForeColor = System.Drawing.Color.Red
    Me.txtSearch.Location = New System.Drawing.Point(32, 120)
    Me.txtSearch.Name = "txtSearch"
    Me.txtSearch.Size = New System.Drawing.Size(472, 47)
    Me.txtSearch.TabIndex = 1
    Me.txtSearch.Text = "<SEARCHTEXT>"
    Me.txtSearch.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
    '
    'lbSearching
    '
    Me.lbSearching.BackColor = System.Drawing.Color.Red
    Me.lbSearching.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
    Me.lbSearching.Font = New System.Drawing.Font("Tahoma", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lbSearching.ForeColor = System.Drawing.Color.White
    Me.lbSearching.Location = New System.Drawing.Point(72, 176)
    Me.lbSearching.Name = "lbSearching"
    Me.lbSearching.Size = New System.Drawing.Size(400, 24)
    Me.lbSearching.TabIndex = 7
    Me.lbSearching.Text = "SEARCHING PLEASE WAIT..."
    Me.lbSearching.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    Me.lbSearching.Visible = False
    '
    'picLoading
    '
    Me.picLoading.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
    Me.picLoading.Dock = System.Windows.Forms.DockStyle.Fill
    Me.picLoading.Name = "picLoading"
    Me.picLoading.Size = New System.Drawing.Size(550, 250)
    Me.picLoading.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
    Me.picLoading.TabIndex = 6
    Me.picLoading.TabStop = False
    '
    'frmSrch
    '
    Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
    Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
    Me.ClientSize = New System.Drawing.Size(550, 254)
    Me.ControlBox = False
    Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lbSearching, Me.txtSearch, Me.picLoading})
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
    Me.KeyPreview = True
    Me.MaximizeBox = False
    Me.Name = "frmSrch"
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
    Me.Text = "now showing - Search EPG"
    Me.TopMost = True
    Me.TransparencyKey = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
    Me.ResumeLayout(False)

  End Sub

End Class
