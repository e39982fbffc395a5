' Shows a skinned message box whose title, message and footer are painted onto picMessage rather
' than held in labels. Callers set strTitle, strMessage, strFooter and CurrentDlgMode before the
' form paints, then read bOk after it closes. The mode picks one of three background and header
' skin pairs from EPGUtils and the matching icon from imgDlg. The key handler ends the dialog with
' bOk set to the user's answer.
Option Strict Off
Option Explicit On 
Public Class frmDlg

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' The members keep their default values 0, 1 and 2, which the paint handler uses directly as
    ''' indexes into imgDlg, so reordering them changes which icon is shown.
    ''' </summary>
    Enum DlgMode
        dlg_Error
        dlg_Info
        dlg_Question
    End Enum
    ''' <summary>
    ''' These defaults describe a success notice and are shown unless the caller replaces them
    ''' before the first paint.
    ''' </summary>
    Public strTitle As String = "Operation Success"
    Public strMessage As String = "The Requested Operation was completed successfully" & vbCrLf & vbCrLf & "Press any Key to Continue with what you were doing"
    Public strFooter As String = "Press Any Key to Continue"
    ''' <summary>
    ''' Stays False unless the dialog is closed with Space, Y or Enter.
    ''' </summary>
    Public bOk As Boolean = False
    Public bErrorDlg As Boolean = False

    Public CurrentDlgMode As DlgMode = DlgMode.dlg_Error
    Public BackPanel As SkinBoxControl.SkinBox
    Public BackPanelHeader As SkinBoxControl.SkinBox
    Public BackPanelFooter As SkinBoxControl.SkinBox

    Private Sub frmDlg_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Any key not listed here leaves the dialog open.
        Select Case e.KeyCode
            Case Keys.X, Keys.Escape
                bOk = False
                Me.Close()
            Case Keys.Space, Keys.Y, Keys.Enter
                bOk = True
                Me.Close()
        End Select
    End Sub

    ''' <summary>
    ''' The layout follows the picture box, whatever part is repainted. For 576x288 with a padding
    ''' of 4 and a row height of 30: header (8, 8, 560, 30), inner header (16, 16, 544, 14), message
    ''' from y = 46 with a height of 242, footer at y = 254.
    ''' </summary>
    Private Sub picMessage_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picMessage.Paint

        Dim rHdr As New Rectangle(EPGUtils.oUFS.epgChannelPadding * 2, EPGUtils.oUFS.epgChannelPadding * 2, picMessage.ClientRectangle.Width - (4 * EPGUtils.oUFS.epgChannelPadding), EPGUtils.oUFS.epgChannelHeight)
        Dim rHdrIn As Rectangle = Rectangle.Inflate(rHdr, EPGUtils.oUFS.epgChannelPadding * -2, EPGUtils.oUFS.epgChannelPadding * -2)
        ' The message area runs from below the header to the very bottom of the picture box, so it
        ' encloses the footer row; the footer text is drawn last, on top of it.
        Dim rProgram As New Rectangle(rHdrIn.X, EPGUtils.oUFS.epgChannelHeight + (EPGUtils.oUFS.epgChannelPadding * 4), rHdrIn.Width, (picMessage.ClientRectangle.Height - (EPGUtils.oUFS.epgChannelHeight + (EPGUtils.oUFS.epgChannelPadding * 4))))
        Dim rFooter As New Rectangle(rHdrIn.X, picMessage.ClientRectangle.Height - (1 * EPGUtils.oUFS.epgChannelHeight + (EPGUtils.oUFS.epgChannelPadding * 1)), rHdrIn.Width, EPGUtils.oUFS.epgChannelHeight)

        Select Case CurrentDlgMode
            Case DlgMode.dlg_Error
                EPGUtils.oDlgErr_Back.Draw(e.Graphics, picMessage.ClientRectangle)
                EPGUtils.oDlgErr_Hdr.Draw(e.Graphics, rHdr)
            Case DlgMode.dlg_Info
                EPGUtils.oDlgOk_Back.Draw(e.Graphics, picMessage.ClientRectangle)
                EPGUtils.oDlgOk_Hdr.Draw(e.Graphics, rHdr)
            Case DlgMode.dlg_Question
                EPGUtils.oDlgQuestion_Back.Draw(e.Graphics, picMessage.ClientRectangle)
                EPGUtils.oDlgQuestion_Hdr.Draw(e.Graphics, rHdr)
        End Select

        e.Graphics.DrawImageUnscaled(imgDlg.Images(CurrentDlgMode), rHdrIn.X, rHdrIn.Y)
        EPGUtils.oUFS.programme_title.Draw(e.Graphics, strTitle, rHdrIn, True, -1, False)

        EPGUtils.oUFS.results_programme_title.Draw(e.Graphics, strMessage, rProgram, False, -1, False)
        EPGUtils.oUFS.line1.Draw(e.Graphics, strFooter, rFooter, True, -1, False)
    End Sub

    Private Sub frmDlg_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
