Partial Public Class SkCheckBox

    Private Sub InitializeComponent()

    End Sub

End Class
