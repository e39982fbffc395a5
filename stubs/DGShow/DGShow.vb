' STAND-IN: the DGShow scheduler, a host program these machines lack. The guide runs it with a
' V02 request or a /DR= removal (ssControl.ExecDGShowCommandLine and ExecDGShowRemoveRecording);
' it hands the request to the ShowShifter stand-in, whose events the guide reads back.
' Exit codes: 1 scheduled or removed; 2 that channel and start already held (request) or not held
' (removal); 4 ShowShifter refused it (no such channel); 0 a request it cannot read.
Imports System.Globalization

Module DGShow
    Function Main(ByVal args() As String) As Integer
        ' The arguments arrive split at spaces; the request is the whole line.
        Dim sRequest As String = Join(args, " ")
        Dim oSS As New HMNVSVBLib.VideoServerVBClass
        Try
            If sRequest.StartsWith("/DR=") Then
                ' /DR=channel::yyyy/MM/dd HHmm
                Dim sRemove() As String = Split(sRequest.Substring(4), "::")
                Return If(oSS.RemoveDATE(sRemove(0), "", Date.ParseExact(sRemove(1), "yyyy/MM/dd HHmm", CultureInfo.InvariantCulture)), 1, 2)
            End If
            ' V02::channel::programme::description::ss/mm/HH/dd/MM/yyyy::duration::channel number::priority::compression
            Dim sField() As String = Split(sRequest, "::")
            If sField.Length <> 9 OrElse sField(0) <> "V02" Then Return 0
            Dim dStart As Date = Date.ParseExact(sField(4), "ss/mm/HH/dd/MM/yyyy", CultureInfo.InvariantCulture)
            oSS.RequestTimedRecordingDATE(sField(1), "", dStart, CInt(sField(5)), sField(2), "", sField(3))
            Return 1
        Catch ex As InvalidOperationException
            Return 2
        Catch ex As ArgumentException
            Return 4
        Catch
            Return 0
        End Try
    End Function
End Module
