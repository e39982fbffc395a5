' Draws a checkbox from its Image and from text passed to oUFS.channel instead of the standard
' glyph, with a text placeholder at design time. Enter and Leave keep IsFocus current, and OnPaint
' reads it to highlight the text and add a two-pixel frame.
Partial Public Class SkCheckBox
    Inherits System.Windows.Forms.CheckBox
    Public IsFocus As Boolean = False
    Protected Overrides Sub OnPaintBackground(ByVal pevent As System.Windows.Forms.PaintEventArgs)

    End Sub
    Protected Overrides Sub OnPaint(ByVal pevent As System.Windows.Forms.PaintEventArgs)
        If MyBase.DesignMode Then
            pevent.Graphics.DrawString("[] - " & Me.Text, Me.Font, New SolidBrush(Me.ForeColor), 0, 0)
        Else
            pevent.Graphics.DrawImage(MyBase.Image, 0, 0)
            ' The text is centred vertically: a 30-pixel control with a 14-pixel font starts it at
            ' y 8, and the width loses the padding on both sides.
            oUFS.channel.Draw(pevent.Graphics, Me.Text, oUFS.epgChannelPadding, (((Me.Height - oUFS.channel.CoreFont.Height) / 2)), Me.Width - 2 * oUFS.epgChannelPadding, True, , IsFocus)
            If IsFocus Then
                Using oFrame As New Pen(oUFS.channel.SelectedColor, 2)
                    pevent.Graphics.DrawRectangle(oFrame, New Rectangle(0, 0, Me.Width - 1, Me.Height - 1))
                End Using
            End If
        End If
    End Sub

    Private Sub SkCheckBox_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Enter
        IsFocus = True
    End Sub
    Private Sub SkCheckBox_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave
        IsFocus = False
    End Sub

End Class
