Partial Class frmBrowseCategory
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
    Friend WithEvents picBackground As System.Windows.Forms.PictureBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.picBackground = New System.Windows.Forms.PictureBox()
        Me.SuspendLayout()
        '
        'picBackground
        '
        Me.picBackground.BackColor = System.Drawing.Color.FromArgb(CType(CType(1, Byte), Integer), CType(CType(2, Byte), Integer), CType(CType(3, Byte), Integer))
        Me.picBackground.Dock = System.Windows.Forms.DockStyle.Fill
        Me.picBackground.Name = "picBackground"
        Me.picBackground.Size = New System.Drawing.Size(624, 352)
        Me.picBackground.TabIndex = 1
        Me.picBackground.TabStop = False
        '
        'frmBrowseCategory
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(624, 352)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.picBackground})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmBrowseCategory"
        Me.Text = "Now Showing - Browse By Category"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub

End Class
