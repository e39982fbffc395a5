''' <summary>
''' Plain data holder for a channel: string keys and titles, two integers defaulting to -1.
''' </summary>
Public Class TVChannel
    Public Key As String = ""
    Public Title As String = ""
    Public LongTitle As String = ""
    Public MapChannel As Integer = -1
    Public Index As Integer = -1
    Public PreviousChannel As String = ""
    Public NextChannel As String = ""
End Class
