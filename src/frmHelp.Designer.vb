Partial Class frmHelp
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
    Friend WithEvents lbSearching As System.Windows.Forms.Label
    Friend WithEvents picBack As System.Windows.Forms.PictureBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.picBack = New System.Windows.Forms.PictureBox
        Me.lbSearching = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'picBack
        '
        Me.picBack.Dock = System.Windows.Forms.DockStyle.Fill
        Me.picBack.Name = "picBack"
        Me.picBack.Size = New System.Drawing.Size(755, 500)
        Me.picBack.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picBack.TabIndex = 7
        Me.picBack.TabStop = False
        '
        'lbSearching
        '
        Me.lbSearching.BackColor = System.Drawing.Color.Black
        Me.lbSearching.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbSearching.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbSearching.ForeColor = System.Drawing.Color.White
        Me.lbSearching.Location = New System.Drawing.Point(80, 64)
        Me.lbSearching.Name = "lbSearching"
        Me.lbSearching.Size = New System.Drawing.Size(592, 16)
        Me.lbSearching.TabIndex = 9
        Me.lbSearching.Text = "REFER TO WEBSITE/DOCS FOR MORE DETAILED INFORMATION"
        Me.lbSearching.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'frmHelp
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(752, 500)
        Me.ControlBox = False
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lbSearching, Me.picBack})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.Name = "frmHelp"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "now showing - Help"
        Me.TopMost = True
        Me.TransparencyKey = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
