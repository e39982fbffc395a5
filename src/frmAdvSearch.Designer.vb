<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAdvSearch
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.picBack = New System.Windows.Forms.PictureBox()
        Me.lbSearching = New System.Windows.Forms.Label()
        Me.txtSearch = New System.Windows.Forms.TextBox()
        Me.chkProgramTitle = New TVGViewer.SkCheckBox()
        Me.chkDescription = New TVGViewer.SkCheckBox()
        Me.chkSubtitle = New TVGViewer.SkCheckBox()
        Me.chkActors = New TVGViewer.SkCheckBox()
        Me.chkFullMatch = New TVGViewer.SkCheckBox()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.SuspendLayout()
        '
        'picBack
        '
        Me.picBack.Dock = System.Windows.Forms.DockStyle.Fill
        Me.picBack.Name = "picBack"
        Me.picBack.Size = New System.Drawing.Size(648, 432)
        Me.picBack.TabIndex = 0
        Me.picBack.TabStop = False
        '
        'lbSearching
        '
        Me.lbSearching.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lbSearching.BackColor = System.Drawing.Color.Red
        Me.lbSearching.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbSearching.Font = New System.Drawing.Font("Tahoma", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbSearching.ForeColor = System.Drawing.Color.White
        Me.lbSearching.Location = New System.Drawing.Point(56, 336)
        Me.lbSearching.Name = "lbSearching"
        Me.lbSearching.Size = New System.Drawing.Size(456, 24)
        Me.lbSearching.TabIndex = 9
        Me.lbSearching.Text = "SEARCHING PLEASE WAIT..."
        Me.lbSearching.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lbSearching.Visible = False
        '
        'txtSearch
        '
        Me.txtSearch.AcceptsTab = True
        Me.txtSearch.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.txtSearch.AutoSize = False
        Me.txtSearch.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtSearch.Font = New System.Drawing.Font("Tahoma", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSearch.ForeColor = System.Drawing.Color.Red
        Me.txtSearch.Location = New System.Drawing.Point(232, 72)
        Me.txtSearch.Name = "txtSearch"
        Me.txtSearch.Size = New System.Drawing.Size(296, 32)
        Me.txtSearch.TabIndex = 0
        Me.txtSearch.Text = "<SEARCHTEXT>"
        Me.txtSearch.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'chkProgramTitle
        '
        Me.chkProgramTitle.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.chkProgramTitle.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkProgramTitle.BackColor = System.Drawing.Color.Transparent
        Me.chkProgramTitle.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkProgramTitle.Font = New System.Drawing.Font("Impact", 20.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkProgramTitle.ForeColor = System.Drawing.Color.White
        Me.chkProgramTitle.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.chkProgramTitle.Location = New System.Drawing.Point(232, 168)
        Me.chkProgramTitle.Name = "chkProgramTitle"
        Me.chkProgramTitle.Size = New System.Drawing.Size(296, 32)
        Me.chkProgramTitle.TabIndex = 2
        Me.chkProgramTitle.Text = "TITLE"
        Me.chkProgramTitle.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkDescription
        '
        Me.chkDescription.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.chkDescription.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkDescription.BackColor = System.Drawing.Color.Transparent
        Me.chkDescription.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkDescription.Font = New System.Drawing.Font("Impact", 20.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkDescription.ForeColor = System.Drawing.Color.White
        Me.chkDescription.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.chkDescription.Location = New System.Drawing.Point(232, 208)
        Me.chkDescription.Name = "chkDescription"
        Me.chkDescription.Size = New System.Drawing.Size(296, 32)
        Me.chkDescription.TabIndex = 3
        Me.chkDescription.Text = "DESCRIPTION"
        Me.chkDescription.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkSubtitle
        '
        Me.chkSubtitle.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.chkSubtitle.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkSubtitle.BackColor = System.Drawing.Color.Transparent
        Me.chkSubtitle.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkSubtitle.Font = New System.Drawing.Font("Impact", 20.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSubtitle.ForeColor = System.Drawing.Color.White
        Me.chkSubtitle.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.chkSubtitle.Location = New System.Drawing.Point(232, 248)
        Me.chkSubtitle.Name = "chkSubtitle"
        Me.chkSubtitle.Size = New System.Drawing.Size(296, 32)
        Me.chkSubtitle.TabIndex = 4
        Me.chkSubtitle.Text = "SUB-TITLE"
        Me.chkSubtitle.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkActors
        '
        Me.chkActors.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.chkActors.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkActors.BackColor = System.Drawing.Color.Transparent
        Me.chkActors.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkActors.Font = New System.Drawing.Font("Impact", 20.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkActors.ForeColor = System.Drawing.Color.White
        Me.chkActors.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.chkActors.Location = New System.Drawing.Point(232, 288)
        Me.chkActors.Name = "chkActors"
        Me.chkActors.Size = New System.Drawing.Size(296, 32)
        Me.chkActors.TabIndex = 5
        Me.chkActors.Text = "ACTORS/CAST"
        Me.chkActors.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkFullMatch
        '
        Me.chkFullMatch.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.chkFullMatch.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkFullMatch.BackColor = System.Drawing.Color.Transparent
        Me.chkFullMatch.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkFullMatch.Font = New System.Drawing.Font("Impact", 20.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkFullMatch.ForeColor = System.Drawing.Color.White
        Me.chkFullMatch.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.chkFullMatch.Location = New System.Drawing.Point(232, 112)
        Me.chkFullMatch.Name = "chkFullMatch"
        Me.chkFullMatch.Size = New System.Drawing.Size(296, 32)
        Me.chkFullMatch.TabIndex = 1
        Me.chkFullMatch.Text = "EXACT MATCH"
        Me.chkFullMatch.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LinkLabel1
        '
        Me.LinkLabel1.ActiveLinkColor = System.Drawing.Color.White
        Me.LinkLabel1.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.LinkLabel1.Font = New System.Drawing.Font("Tahoma", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LinkLabel1.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline
        Me.LinkLabel1.LinkColor = System.Drawing.Color.Silver
        Me.LinkLabel1.Location = New System.Drawing.Point(96, 376)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(464, 32)
        Me.LinkLabel1.TabIndex = 6
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "PERFORM SEARCH"
        '
        'frmAdvSearch
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(1, Byte), Integer), CType(CType(2, Byte), Integer), CType(CType(3, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(648, 432)
        Me.ControlBox = False
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.LinkLabel1, Me.chkFullMatch, Me.chkActors, Me.chkSubtitle, Me.chkDescription, Me.chkProgramTitle, Me.lbSearching, Me.txtSearch, Me.picBack})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAdvSearch"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Now Showing - Advanced Search"
        Me.TopMost = True
        Me.TransparencyKey = System.Drawing.Color.FromArgb(CType(CType(1, Byte), Integer), CType(CType(2, Byte), Integer), CType(CType(3, Byte), Integer))
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents chkFullMatch As SkCheckBox
    Friend WithEvents chkActors As SkCheckBox
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents chkSubtitle As SkCheckBox
    Friend WithEvents chkDescription As SkCheckBox
    Friend WithEvents chkProgramTitle As SkCheckBox
    Friend WithEvents lbSearching As System.Windows.Forms.Label
    Friend WithEvents picBack As System.Windows.Forms.PictureBox
    Friend WithEvents txtSearch As System.Windows.Forms.TextBox
End Class
