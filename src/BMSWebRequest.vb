' Checks whether a web address answers and then saves that server's favicon into a local Icons
' folder, raising an event as each step ends. ValidateSite stores the parsed address in mUri and
' starts an asynchronous read on a WebClient. Its callback raises ValidateComplete, optionally
' shows the response headers, and starts a favicon download on the same client, whose completion
' raises IconDownloadComplete. GetImage also writes mUri, so calling it while a read is pending
' changes the address the callback uses.
Option Explicit On

Imports System.Net
Imports System.IO
Imports System.Web
Imports System.ComponentModel


Public Class BMSWebRequest
    ''' <summary>
    ''' Written by ValidateSite and GetImage; read when the read completes to build the host name
    ''' and the icon URL.
    ''' </summary>
    Private mUri As Uri
    Public Event IconDownloadComplete()
    Public Event ValidateComplete()

    ' Adapted from: http://www.codeproject.com/Articles/9760/Which-headers-do-HTTP-clients-send-and-what-should
    Public Shared Sub GetHeaders(url As String)
        ' Sends the current user's default credentials, then prints the status text and the whole
        ' body to the console.
        Dim request As WebRequest = WebRequest.Create(url)
        request.Credentials = CredentialCache.DefaultCredentials

        Dim response As WebResponse = request.GetResponse()
        ' DirectCast throws if the response is not an HttpWebResponse, as for a file URL.
        Console.WriteLine(DirectCast(response, HttpWebResponse).StatusDescription)

        Dim dataStream As Stream = response.GetResponseStream()
        Dim reader As New StreamReader(dataStream)
        Dim responseFromServer As String = reader.ReadToEnd()
        Console.WriteLine(responseFromServer)

        reader.Close()
        response.Close()
    End Sub

    ''' <summary>
    ''' Determine if the site is valid (i.e. reachable and responsive)
    ''' </summary>
    ''' <param name="url">URL to check</param>
    ''' <param name="showmessage">Boolean - show the success message be shown</param>
    Public Sub ValidateSite(url As String, Optional showmessage As Boolean = False)
        Try
            Dim wc As New WebClient()
            ' The user agent carries the three version globals and the operating system's version
            ' string.
            Dim strUserAgent As String = "PriveTro/" & gintAppMajor.ToString & "." & gintAppMinor.ToString & "." & gintAppRevision.ToString & "(Windows; U; " & Environment.OSVersion.ToString & "; en-US;)"
            Dim strTitle As String = ""
            Dim strURL As String = ""
            Dim strIcon As String = ""

            wc.Headers.Add("Content-Type", "application/x-www-form-urlencoded")
            wc.Headers.Add("user-agent", strUserAgent)
            wc.Proxy = Nothing
            ' A relative or malformed address starts no request, so neither event is raised; mUri
            ' is then left as Nothing.
            If Uri.TryCreate(url, UriKind.Absolute, mUri) Then
                AddHandler wc.OpenReadCompleted, AddressOf ValidateSiteCompleteCallback
                AddHandler wc.DownloadFileCompleted, AddressOf IconDownloadCompleteCallback
                ' The showmessage flag travels as the user state and returns as e.UserState in the
                ' callback.
                wc.OpenReadAsync(mUri, showmessage)
            End If
            ' Only the local reference is dropped; the pending read and its handlers keep running.
            If wc IsNot Nothing Then wc = Nothing

        Catch ex As HttpRequestValidationException
            Return
        Catch ex As WebException
            Return
        Catch ex As Exception
            Return
        End Try
    End Sub

    ''' <summary>
    ''' Raised whatever the outcome, since e is never checked.
    ''' </summary>
    Private Sub IconDownloadCompleteCallback(sender As Object, e As AsyncCompletedEventArgs)
        RaiseEvent IconDownloadComplete()
    End Sub

    Private Sub ValidateSiteCompleteCallback(sender As Object, e As OpenReadCompletedEventArgs)
        Dim strIconURL As String = ""
        Dim strURL As String = ""
        Dim strIcon As String = ""

        Try
            Try
                ' Raised before e.Error is checked, so it also signals a failed read.
                RaiseEvent ValidateComplete()

                If e.Error Is Nothing Then
                    'Only the headers are read: the page's stream goes back at once
                    e.Result.Close()
                    If sender.ResponseHeaders.HasKeys() Then
                        strURL = sender.ResponseHeaders.ToString
                        If CBool(e.UserState) = True Then
                            If (GetServerURL(mUri.AbsoluteUri).IndexOf("://") + 3) < GetServerURL(mUri.AbsoluteUri).Length Then
                                MsgBox(strURL, MsgBoxStyle.Information, My.Resources.Language.ValidWebPage & " - " & GetServerURL(mUri.AbsoluteUri).Substring(GetServerURL(mUri.AbsoluteUri).IndexOf("://") + 3))
                            End If
                        End If
                        If (GetServerURL(mUri.AbsoluteUri).IndexOf("://") + 3) < GetServerURL(mUri.AbsoluteUri).Length Then
                            ' The saved file name is the host plus ".ico", for example
                            ' Icons\a.b.ico under the current directory.
                            strIcon = GetServerURL(mUri.AbsoluteUri).Substring(GetServerURL(mUri.AbsoluteUri).IndexOf("://") + 3) & ".ico"
                            strIconURL = AddTrailing(GetServerURL(mUri.AbsoluteUri), "/"c) & "favicon.ico"
                            strURL = AddTrailing(Environment.CurrentDirectory, "\"c) & "Icons\" & strIcon
                            Dim uriHost As Uri = Nothing
                            If Uri.TryCreate(strIconURL, UriKind.Absolute, uriHost) Then
                                ' The download reuses this client, so the DownloadFileCompleted
                                ' handler added in ValidateSite raises IconDownloadComplete.
                                sender.DownloadFileAsync(uriHost, strURL)
                            End If
                        End If
                    End If
                End If
            Catch exWeb As WebException
            Catch ex As Exception
            End Try
        Finally
            sender.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Downloads target to destination with the same headers, but no handler is attached, so no
    ''' event reports the result.
    ''' </summary>
    Public Sub GetImage(target As String, destination As String)
        Dim wc As New WebClient()
        Dim strUserAgent As String = "PriveTro/" & gintAppMajor.ToString & "." & gintAppMinor.ToString & "." & gintAppRevision.ToString & "(Windows; U; " & Environment.OSVersion.ToString & "; en-US;)"
        Try
            wc.Headers.Add("Content-Type", "application/x-www-form-urlencoded")
            wc.Headers.Add("user-agent", strUserAgent)
            wc.Proxy = Nothing

            Dim uriHost As Uri = Nothing
            If Uri.TryCreate(target, UriKind.Absolute, mUri) Then
                wc.DownloadFileAsync(mUri, destination)
            End If

        Catch exWeb As WebException
            Return
        Catch ex As Exception
            Return
        Finally
            wc.Dispose()
        End Try
    End Sub

End Class
