Imports System.Xml.Serialization
Imports System.Drawing.Design

Public Class frmConfig

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub frmConfig_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The grid edits a UserSettingsColor wrapper built around oUFS, not oUFS itself.
        PropertyGrid1.SelectedObject = New UserSettingsColor(oUFS)
    End Sub

    Private Sub btApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btApply.Click
        ' Skin panels are rebuilt before the main window is invalidated, so its next repaint uses
        ' the new settings.
        CreateSkinPanels()
        frmMain.Invalidate()
    End Sub

    Private Sub btSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btSave.Click

    End Sub
End Class
