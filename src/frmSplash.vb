''' <summary>
''' Splash form that paints a loading banner and a version footer, runs InitializeEPG from its Load
''' handler, then hides itself and builds and shows the main Form1 in overlay mode. It is also the
''' single-instance target. Window messages are first offered to WndProc2 subscribers. Commands from
''' another instance arrive as a Base64-serialized string array, and each command brings the main
''' form back to the front. Key presses reaching the splash are forwarded to the main form.
''' </summary>
Public Class frmSplash
  Implements mMain.SingleInstance.ISingleInstanceForm

  Private Event WndProc2 As mMain.SingleInstance.ISingleInstanceForm._WndProc Implements mMain.SingleInstance.ISingleInstanceForm.WndProc

  Public Sub New()
    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()

  End Sub

  Private Sub picLoading_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picLoading.Paint
    Try
      Dim oFont As New Font("Tahoma", 12, FontStyle.Bold, GraphicsUnit.Pixel)
      GDIUtils.DrawShadowText(e.Graphics, oFont, strLoadingText.ToUpper, Color.White, Color.Black, 40, 85, 297, True)

      ' Footer bar is 20 px high, sits 30 px above the bottom of picLoading and is inset 30 px on
      ' each side. For example, a form 400 px wide gives a bar 340 px wide.
      Dim rc As Rectangle = New Rectangle(30, picLoading.Height - 30, Me.Width - 60, 20)
      With e.Graphics
        Dim rcX As Rectangle = rc
        .FillRectangle(Brushes.Black, rcX)

        ' Moves the version text 2 px down inside the black bar.
        rcX.Y += 2
        GDIUtils.DrawShadowText(e.Graphics, oFont, VersionString & " : " & VersionDate, Color.White, Color.Black, rcX.X, rcX.Y, rcX.Width, True)

      End With
      oFont.Dispose()
    Catch ex As Exception

    End Try
  End Sub

  Protected Overrides Sub WndProc(ByRef m As Message)
    Dim _IsHandled As Boolean = False
    ' A subscriber sets _IsHandled to True to stop the default message processing.
    RaiseEvent WndProc2(m, _IsHandled)
    If Not (_IsHandled) Then
      MyBase.WndProc(m)
    End If
  End Sub

  ''' <summary>
  ''' Shadows the form's Handle so that the interface member returns the base window handle.
  ''' </summary>
  Public Shadows ReadOnly Property Handle() As IntPtr Implements mMain.SingleInstance.ISingleInstanceForm.Handle
    Get
      Return MyBase.Handle
    End Get
  End Property

  Public Sub HandleCommand(ByVal strCmd As String) Implements mMain.SingleInstance.ISingleInstanceForm.HandleCommand
    Dim strArgs() As String

    Try
      strArgs = mMain.SerialHelper.DeserializeFromBase64String(strCmd)
      HandleCommand(strArgs)
    Catch ex As Exception
      ' If the string cannot be decoded, the whole raw string is treated as a single argument.
      HandleCommand(New String() {strCmd})
    Finally
      strArgs = Nothing
    End Try

  End Sub
  Public Sub HandleCommand(ByVal strArgs() As String) Implements mMain.SingleInstance.ISingleInstanceForm.HandleCommand
    For Each s As String In strArgs
    Next

    Try
      frmMain.Show()
      CurrentDisplayMode = DisplayMode.Overlay
      frmMain.picChanOverlay.Visible = True
      frmMain.pictureBox1.Visible = False
      frmMain.RePaintMain()
      frmMain.Select()
      ' Arguments are joined with ";" and searched as a substring. For example, {"x","refresh"}
      ' becomes "x;refresh", which matches and triggers the full-screen keys.
      If InStr(Join(strArgs, ";"), "refresh") > 0 Then
        ssControl.SendFullScreenKeys(frmMain)
      End If
    Catch
    End Try
  End Sub

  Private Sub frmSplash_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    Try

      ' Shows and paints the splash before the blocking InitializeEPG call, so the loading text is
      ' visible while it runs.
      Me.Show()
      Me.Refresh()
      picLoading.Invalidate()

      Me.KeyPreview = True

      InitializeEPG(True)


      Me.Visible = False : Me.Hide() : Me.Refresh() : picLoading.Visible = False
      Me.KeyPreview = True
      Application.DoEvents()

      ' The solid-skin master image is cloned from picTmp before picTmp is cleared on the next
      ' line.
      frmMain = New Form1()
      If oUFS.epgSkinSolid Then frmMain.pictureBox1.MasterImage = CType(frmMain.picTmp.Image.Clone, Image)
      frmMain.picTmp.Image = Nothing

      frmMain.Show()
      Application.DoEvents()


      ' Skin panels are created only after frmMain has been shown and messages have been pumped.
      epgDraw.CreateSkinPanels()
      frmMain.Visible = True : CurrentDisplayMode = DisplayMode.Overlay : frmMain.picChanOverlay.Visible = True
      ' Clears the main form's loading flag before the first full refresh and repaint.
      frmMain.bLoading = False : frmMain.Refresh()
      Application.DoEvents()
      frmMain.Focus()
      frmMain.RePaintMain()

      frmMain.Activate()

    Catch ex As Exception
      MsgBox("Startup Error on form load!" & vbNewLine & "error : " & ex.Message)
    End Try
  End Sub

  Private Sub frmSplash_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
    ' KeyPreview is set during Load so that this handler sees keys before child controls do.
    frmMain.Form1_KeyPress(sender, e)
    frmMain.Activate()
  End Sub
End Class
