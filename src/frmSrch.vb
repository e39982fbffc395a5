' Search dialog. On load it paints a background bitmap into picLoading, holding a skin box, a
' translucent title band and prompt text, and fills the text box with a placeholder. Enter runs
' SearchShows and records the outcome in srSearched and srResults before closing. Escape closes
' with srSearched still False.
Option Explicit

Public Class frmSrch

  Public Sub New()
    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()

  End Sub

  Dim _Img As Drawing.Image

  ''' <summary>
  ''' The bitmap is sized to the form's Width and Height, while w and h bound only the skin box and
  ''' channel bar. The previous image is disposed first, and picLoading keeps a reference to the new
  ''' one.
  ''' </summary>
  Public Sub CreateBackImage(ByVal w As Integer, ByVal h As Integer)
    If _Img IsNot Nothing Then _Img.Dispose()
    _Img = Nothing

    _Img = New Bitmap(Width, Height)
    Dim g As Drawing.Graphics = Drawing.Graphics.FromImage(_Img)
    With g
      Dim rcSkin As System.Drawing.Rectangle = New Rectangle(0, 0, w, h)
      Dim sb As SkinBoxControl.SkinBox
      With frmMain.SkinBoxControl1
        .CurrentSkin = SkinBoxControl.SkinType.Bevel
        sb = .CreateSkinBox(Color.Gray, 1)
        sb.Draw(g, New Rectangle(0, 0, w, h))
      End With

      ' Insets the bar by twice the padding, then fixes its height. For example, with padding 3,
      ' Inflate moves Y to 6 and the next line brings it to 12.
      Dim rcChBar As System.Drawing.Rectangle = Rectangle.Inflate(rcSkin, -oUFS.epgChannelPadding * 2, -oUFS.epgChannelPadding * 2)
      rcChBar.Height = oUFS.epgChannelHeight : rcChBar.Y += oUFS.epgChannelPadding * 2
      Using oBand As New System.Drawing.SolidBrush(Color.FromArgb(100, Color.Black))
        ' The band spans the full width at the title font's height, grown by the padding above and
        ' below.
        .FillRectangle(oBand, Rectangle.Inflate(New Rectangle(0, rcChBar.Top, Width, oUFS.bigtime.CoreFont.Height), 0, oUFS.epgChannelPadding))
      End Using
      Dim rcTemp As System.Drawing.Rectangle = New Rectangle(0, rcChBar.Top, Width, oUFS.bigtime.CoreFont.Height)
      oUFS.bigtime.DrawOutline(g, "NOW SHOWING - BASIC SEARCH", rcTemp, True, -1, True)
      ' Places the prompt at twice the font height plus 20 px. For example, a height of 18 gives Y
      ' = 56.
      rcTemp.Y = rcTemp.Height + rcTemp.Height + 20
      oUFS.bigtime.DrawOutline(g, "ENTER SEARCH PHRASE:", rcTemp, True, -1, False)
      ' Footer text sits 10 px above the form's bottom edge, using the title font's height for its
      ' rectangle.
      rcTemp.Y = Height - rcTemp.Height - 10
      oUFS.channel.DrawOutline(g, "PRESS <ENTER> TO SEARCH - <ESC> TO EXIT", rcTemp, True, -1, False)
      picLoading.Image = _Img : picLoading.Invalidate()
    End With
    g.Dispose()
  End Sub

  Private Sub frmSrch_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
    Select Case e.KeyCode
      Case Keys.Enter

        Dim iResults As Integer = 0

        ' The text is trimmed before the length check, so "abc " is rejected.
        If txtSearch.Text.Trim.Length < 4 Then
          lbSearching.Visible = True
          lbSearching.Text = "Keyword Must be >3 Letters!"
          Application.DoEvents()
          Exit Sub
        End If

        ' An unchanged placeholder is treated as a cancel.
        If txtSearch.Text = "<searchtext>" Then
          srSearched = False
          Me.Close()
        Else
          lbSearching.Visible = True
          lbSearching.Text = "Searching... Please Wait"
          lbSearching.Visible = True
          Me.Refresh()
          Application.DoEvents()
          iResults = SearchShows(txtSearch.Text)
          ' Only a positive result count closes the dialog.
          If iResults > 0 Then
            srSearched = True
            srResults = iResults
            lbSearching.Visible = False
            Application.DoEvents()
            Me.Close()
            Application.DoEvents()
          Else
            lbSearching.Text = "No Results Found!"
          End If
        End If

      Case Keys.Escape
        Me.Close()
    End Select
  End Sub

  Private Sub frmSrch_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    CreateBackImage(Width, Height)
    ' Reset here so that closing without a search reports no results.
    srSearched = False
    txtSearch.Text = "<searchtext>"
    Me.Focus()
    txtSearch.Focus()
    txtSearch.Select()
  End Sub

  Private Sub frmSrch_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
    txtSearch.Focus()
    txtSearch.Select()
  End Sub
End Class
