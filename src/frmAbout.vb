Option Strict Off
Option Explicit On
''' <summary>
''' About box in the style of the other dialogs: the skinned background from PaintDlgBackground
''' with the version and its date drawn on it. Any key closes it.
''' </summary>
Public Class frmAbout

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Dim _img As Image

    Private Sub frmAbout_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        _img = New Bitmap(Width, Height)
        Dim g As Graphics = Graphics.FromImage(_img)
        epgDraw.PaintDlgBackground(g, Width, Height, "ABOUT TVGVIEWER", "PRESS ANY KEY TO EXIT", "", Color.DarkBlue)
        ' The version line sits in the middle, two font heights tall.
        Dim rVersion As New Rectangle(0, CInt(Height / 2) - EPGUtils.oUFS.bigtime.CoreFont.Height, Width, EPGUtils.oUFS.bigtime.CoreFont.Height * 2)
        EPGUtils.oUFS.bigtime.DrawOutline(g, EPGUtils.VersionString & " : " & EPGUtils.VersionDate, rVersion, True, -1, True)
        picBack.Image = _img
    End Sub

    Private Sub frmAbout_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Me.Close()
    End Sub
End Class
