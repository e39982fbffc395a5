Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Xml.Serialization

''' <summary>
''' Program start and the single-instance hand-over. It lies in the global namespace because Form1
''' and frmSplash name it as mMain.SingleInstance.
''' </summary>
Namespace Global
    Public Module mMain
        ''' <summary>
        ''' The splash form is the application's main form: its Load reads the listings and creates
        ''' frmMain.
        ''' </summary>
        Public frmMySplash As TVGViewer.frmSplash

        Public Sub Main(ByVal args() As String)
            frmMySplash = New TVGViewer.frmSplash
            ' A second start hands its arguments to the running guide and ends here.
            If SingleInstance.Register(frmMySplash, args) Then Application.Run(frmMySplash)
        End Sub

        ''' <summary>
        ''' The first instance listens on a loopback port; a later start finds the port taken and
        ''' sends its arguments there instead, serialized by SerialHelper.
        ''' </summary>
        Public Class SingleInstance
            Public Interface ISingleInstanceForm
                Delegate Sub _WndProc(ByVal m As Message, ByRef handled As Boolean)
                Event WndProc As _WndProc
                ReadOnly Property Handle() As IntPtr
                Sub HandleCommand(ByVal strCmd As String)
                Sub HandleCommand(ByVal strArgs() As String)
            End Interface

            Public Const Port As Integer = 48513
            Private Shared oListener As TcpListener
            Private Shared oForm As ISingleInstanceForm

            ''' <summary>
            ''' Returns False when another instance already holds the port, after handing it strArgs.
            ''' </summary>
            Public Shared Function Register(ByVal oMainForm As ISingleInstanceForm, ByVal strArgs() As String) As Boolean
                Try
                    oListener = New TcpListener(IPAddress.Loopback, Port)
                    oListener.Start()
                Catch ex As SocketException
                    Send(SerialHelper.SerializeToBase64String(strArgs))
                    Return False
                End Try
                oForm = oMainForm
                Dim oThread As New Threading.Thread(AddressOf Listen)
                oThread.IsBackground = True
                oThread.Start()
                Return True
            End Function

            Public Shared Sub Send(ByVal strCmd As String)
                Using oClient As New TcpClient()
                    oClient.Connect(IPAddress.Loopback, Port)
                    Dim sw As New StreamWriter(oClient.GetStream())
                    sw.Write(strCmd)
                    sw.Flush()
                End Using
            End Sub

            ''' <summary>
            ''' Each connection carries one command, read to its end and run on the form's UI thread.
            ''' </summary>
            Private Shared Sub Listen()
                Do
                    Using oClient As TcpClient = oListener.AcceptTcpClient()
                        Dim strCmd As String = New StreamReader(oClient.GetStream()).ReadToEnd()
                        CType(oForm, Control).BeginInvoke(New Action(Of String)(AddressOf oForm.HandleCommand), strCmd)
                    End Using
                Loop
            End Sub
        End Class

        Public Class SerialHelper
            Private Shared ReadOnly oSerializer As New XmlSerializer(GetType(String()))

            Public Shared Function SerializeToBase64String(ByVal strArgs() As String) As String
                Dim ms As New MemoryStream
                oSerializer.Serialize(ms, strArgs)
                Return Convert.ToBase64String(ms.ToArray())
            End Function

            ''' <summary>
            ''' Throws for text that is not Base64 or does not hold a serialized String().
            ''' </summary>
            Public Shared Function DeserializeFromBase64String(ByVal strData As String) As String()
                Return CType(oSerializer.Deserialize(New MemoryStream(Convert.FromBase64String(strData))), String())
            End Function
        End Class
    End Module
End Namespace
