Imports System.Net
''' <summary>
''' Extracts text between marker strings in downloaded HTML. IndexOf(String) here is a
''' culture-sensitive search.
''' </summary>
Public Class SiteScraper
    ''' <summary>
    ''' Indicates if the token that represents the beginning or the end of section should be included or not.
    ''' </summary>
    ''' <remarks></remarks>
    Public IncludeTokens As Boolean = False
    ''' <summary>
    ''' Indicates if the starting token for the whole section should be included with the other tokens or not.
    ''' </summary>
    ''' <remarks></remarks>
    Public IncludeOuterMarkers As Boolean = False


    ''' <summary>
    ''' Returns the text after the first istrStartT up to the next istrEndT, or an empty string when
    ''' the start is absent. Without an end marker, the rest of the text is returned.
    ''' </summary>
    Public Function GetStringBetweenSimple(ByRef istrData As String, ByVal istrStartT As String, ByVal istrEndT As String) As String
        Dim _ipos As Integer
        Dim _iposEnd As Integer
        Dim _temp As String
        Dim _result As String = ""
        _temp = istrData
        _ipos = _temp.IndexOf(istrStartT)
        If _ipos > -1 Then
            _temp = _temp.Remove(0, _ipos + istrStartT.Length)
            _iposEnd = _temp.IndexOf(istrEndT)
            If _iposEnd > -1 Then
                _temp = _temp.Remove(_iposEnd, _temp.Length - _iposEnd)
            End If
            _result = _temp
        End If
        Return _result

    End Function

    ''' <summary>
    ''' Skips past the first istrStart, then extracts as GetStringBetweenSimple does. If istrStart
    ''' is absent, the search starts at the beginning.
    ''' </summary>
    Public Function GetStringBetween(ByRef istrData As String, ByVal istrStart As String, ByVal istrStartT As String, ByVal istrEndT As String) As String
        Dim _ipos As Integer
        Dim _temp As String
        Dim _result As String = ""
        _temp = istrData
        _ipos = _temp.IndexOf(istrStart)
        If _ipos > -1 Then
            _temp = _temp.Remove(0, _ipos + istrStart.Length)
        End If
        Return GetStringBetweenSimple(_temp, istrStartT, istrEndT)
    End Function

    ''' <summary>
    ''' Returns each piece between istrStartT and istrEndT inside the first istrStart section.
    ''' Element 0 is always empty and results start at index 1, so no matches gives a one-element
    ''' array.
    ''' </summary>
    Public Function GetStringsBetween(ByRef istrData As String, ByVal istrStart As String, ByVal istrEnd As String, ByVal istrStartT As String, ByVal istrEndT As String) As String()
        Dim _ipos As Integer
        Dim _iposToken As Integer
        Dim _iposEnd As Integer
        Dim _iposEndToken As Integer
        Dim _temp As String
        Dim _result(0) As String
        Dim _sTemp As String = ""
        _temp = istrData
        _ipos = _temp.IndexOf(istrStart)
        Dim _count As Integer = 0
        If _ipos > -1 Then
            _temp = _temp.Remove(0, _ipos + istrStart.Length)
            _iposEnd = _temp.IndexOf(istrEnd)
            ' Without istrEnd, the section runs to the end of the text.
            If _iposEnd > -1 Then
                _temp = _temp.Remove(_iposEnd, _temp.Length - _iposEnd)
            End If
            _iposToken = _temp.IndexOf(istrStartT)
            Do Until _iposToken = -1
                _temp = _temp.Remove(0, _iposToken + istrStartT.Length) 'remove starting token
                _iposEndToken = _temp.IndexOf(istrEndT)
                If _iposEndToken > -1 Then 'if end token found
                    _sTemp = _temp.Substring(0, _iposEndToken) 'get token text
                    _count += 1
                    'resize array to accept the next found item
                    ReDim Preserve _result(_count)
                    _result(_count) = _sTemp
                    _temp = _temp.Remove(0, _iposEndToken + istrEndT.Length) 'remove token text plus end token
                Else
                    'try the start token again
                    _iposEndToken = _temp.IndexOf(istrStartT)
                    ' An item with no end token ends at the next start token, or else takes the
                    ' rest. For example, "<li>a<li>b" with end "</li>" yields "a" then "b".
                    If _iposEndToken > -1 Then
                        _sTemp = _temp.Substring(0, _iposEndToken) 'get string
                        _count += 1
                        ReDim Preserve _result(_count)
                        _result(_count) = _sTemp
                        ' The next start token is kept so the following pass finds it.
                        _temp = _temp.Remove(0, _iposEndToken)
                    Else
                        _count += 1
                        ReDim Preserve _result(_count)
                        _result(_count) = _temp
                        _temp = ""
                    End If
                End If

                _iposToken = _temp.IndexOf(istrStartT)
            Loop

        End If
        Return _result

    End Function

    ''' <summary>
    ''' Retrieves the HTML from the specified URL.
    ''' </summary>
    ''' <param name="istrURL">URL to retrieve</param>
    ''' <param name="istrData">Retrieved HTML</param>
    ''' <returns>True if content was found.</returns>
    ''' <remarks></remarks>
    Public Function RetrieveURL(ByVal istrURL As String, ByRef istrData As String) As Boolean
        ' Only http and https URLs produce an HttpWebRequest here; other schemes fail the
        ' conversion. HTTP errors throw rather than returning False.
        Dim req As HttpWebRequest = WebRequest.Create(istrURL)
        Using resp As HttpWebResponse = req.GetResponse
            Dim _iStream As IO.Stream = resp.GetResponseStream()
            istrData = ""
            ' ASCII decoding turns every non-ASCII byte into "?".
            Using _sr As New IO.StreamReader(_iStream, System.Text.Encoding.ASCII)
                istrData = _sr.ReadToEnd() & ""
            End Using
        End Using
        ' False only when the body is empty.
        Return istrData <> ""
    End Function
End Class
