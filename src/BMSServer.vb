Imports System.Net
Imports System.IO
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports System.Text
Imports System.Web
Imports System.Threading
Imports System.Threading.Thread
Imports System.Timers
Imports Microsoft.Win32


''' <summary>
''' Talks to the bookmark sync server through HTTP form posts and turns its line-based replies into
''' program state. Most request methods read the server root, email and MD5 from the current user's
''' registry key and build the same form of client details. They append the subscription token
''' fields held in arrSubscriptionIDs and POST the form with a WebClient, through a proxy from
''' SetupProxy when one is enabled. ParseServerResponse reads a reply line by line: bookmark and
''' subscription sections fill the shared server collections, other commands set the token, write
''' registry values or show messages, and a Z line ends the reply. BuildCommands does the reverse,
''' turning the pending add and delete queues into command lines that PostBookmarksToServer uploads.
''' Subscription header lines seen while parsing feed arrSubscriptionIDs, so later requests carry
''' those tokens back to the server.
''' </summary>
Public Class BMSServer


    ''' <summary>
    ''' Holds one WebRequest; IsConnectionAvailable stores its request in an instance of this class.
    ''' </summary>
    Public Class RequestState
        Public request As WebRequest = Nothing
    End Class

    ''' <summary>
    ''' Form fields shaped TokenID=value, one per subscription header parsed in ParseServerResponse.
    ''' TestUserCredentials, FindValidAccount, RequestServerBookmarks and PostBookmarksToServer
    ''' append each entry as its own field. This class only ever adds to the list, so entries
    ''' gathered from one reply stay for all later requests.
    ''' </summary>
    Private arrSubscriptionIDs As New ArrayList
    Private intMaxArguments As Integer = 10


    ''' <summary>
    ''' Posts the standard client form to the client endpoint and reports the outcome as text. It
    ''' returns "OK" when the reply contains *S,Validated and the raw reply otherwise. It returns
    ''' Nothing when no network is available, and an exception message (the inner one when present)
    ''' on failure, so callers receive error text rather than an exception.
    ''' </summary>
    Friend Function TestUserCredentials() As String
        Try
            ' Only checks that a network interface is up; the false branch sends nothing and sets
            ' the retry status and tray icon instead.
            If My.Computer.Network.IsAvailable = True Then
                gstrStatus = My.Resources.Language.RequestingBookmarksFromServer
                Dim RegKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\NorvoVik\PriveTro", True)
                ' DeleteTrailing drops a trailing slash from Root before the endpoint path is
                ' appended, so a Root written with or without a final slash yields the same
                ' single-slash address.
                Dim strServer As String = DeleteTrailing(CType(RegKey.GetValue("Root", 0), String), "/"c)
                strServer = strServer & "/client/client_v2.php"

                Dim strResponse, strPostData As String
                ' Only Email and md5 go through UrlEncode; every other value in the form below is
                ' concatenated as it is.
                Dim EMail As String = HttpUtility.UrlEncode(CType(RegKey.GetValue("LastEmail", ""), String))
                Dim MD5 As String = HttpUtility.UrlEncode(CType(RegKey.GetValue("LastMD5", ""), String))
                Dim uriServer As New Uri(strServer)

                Dim httpPostRequest As New WebClient()
                httpPostRequest.BaseAddress = uriServer.OriginalString

                ' Proxy settings apply only when ProxyEnable is 1; if SetupProxy returns Nothing
                ' the WebClient keeps its default proxy.
                If CType(GetRegistryKey("ProxyEnable"), Integer) = 1 Then
                    Dim Proxy As New WebProxy
                    Proxy = SetupProxy()
                    If Not Proxy Is Nothing Then httpPostRequest.Proxy = Proxy
                End If

                ' Token here is gintSequenceNumber, whereas RequestServerBookmarks and
                ' PostBookmarksToServer send gintToken.
                Dim strToken As String = gintSequenceNumber.ToString

                httpPostRequest.Headers.Add("Content-Type", "application/x-www-form-urlencoded")
                httpPostRequest.Headers.Add("user-agent", gstrAppAgent)

                ' The body ends in Token=...&, so each subscription field appended next gets its
                ' own separator and the empty Contents field closes the form. With two stored
                ' entries it ends like ...&Token=7&Token3=12&Token5=40&Contents=.
                strPostData = "Email=" & EMail & _
                    "&md5=" & MD5 & _
                    "&Version=" & gintAppMajor.ToString & "." & gintAppMinor.ToString & "." & gintAppRevision.ToString & _
                    "&Build=" & gintAppBuild.ToString & _
                    "&PID=" & System.Environment.MachineName & _
                    "&SB=" & gintSelectedBrowsers.ToString & _
                    "&FC=" & mobBookmarks.Count.ToString & _
                    "&IEDir=" & mobIEBrowser.BookmarksFilePath.ToString & _
                    "&FFDir=" & mobFFBrowser.GetFFFavoritesDir.ToString & _
                    "&NSDir=" & mobNSBrowser.GetNSFavoritesDir.ToString & _
                    "&MZDir=" & mobMZBrowser.GetMZFavoritesDir.ToString & _
                    "&OPDir=" & mobOPBrowser.GetOPFavoritesDir.ToString & _
                    "&IEVer=" & GetBrowserVersionString(BrowserType.IE) & _
                    "&FFVer=" & GetBrowserVersionString(BrowserType.Firefox) & _
                    "&NSVer=" & GetBrowserVersionString(BrowserType.Netscape) & _
                    "&MZVer=" & GetBrowserVersionString(BrowserType.Mozilla) & _
                    "&OPVer=" & GetBrowserVersionString(BrowserType.Opera) & _
                    "&DBR=" & gintDefaultBrowser.ToString & _
                    "&VER=" & System.Environment.OSVersion.ToString & _
                    "&CharSet=utf-8" & _
                    "&Token=" & strToken & "&"

                Dim strID As String
                For Each strID In arrSubscriptionIDs
                    strPostData = strPostData & strID & "&"
                Next

                strPostData = strPostData & "Contents="

                Dim PostData As Byte() = Encoding.UTF8.GetBytes(strPostData)
                Dim Response As Byte() = httpPostRequest.UploadData(strServer, "POST", PostData)

                strResponse = Encoding.UTF8.GetString(Response).ToString

                ' Success is detected by substring, so the validated line may sit anywhere in the
                ' reply; any other reply is passed back unchanged for the caller to show.
                If strResponse.Contains("*S,Validated") Then strResponse = "OK"


                httpPostRequest.Dispose()
                Return strResponse
            Else
                gstrStatus = My.Resources.Language.InternetConnectionUnavailableRetrying
                mobNotifyIcon.Icon = GetEmbeddedIcon("PriveTro.SyncRetry.ico")
                Return Nothing
            End If

        Catch z As WebException
            If z.InnerException Is Nothing Then Return z.Message
            Return z.InnerException.Message.ToString()
        Catch x As Exception
            If x.InnerException Is Nothing Then Return x.Message
            Return x.InnerException.Message.ToString()
        End Try
    End Function


    ''' <summary>
    ''' Posts the same client form as TestUserCredentials and reduces the outcome to a Boolean, True
    ''' only when the reply contains *S,Validated. It posts to the server root passed in rather than
    ''' the registry Root, and uses that root as given, without removing a trailing slash. Offline,
    ''' a failed request and any exception all return False; on exceptions gstrStatus stays at the
    ''' requesting message.
    ''' </summary>
    Friend Function FindValidAccount(ByVal Server As String) As Boolean
        Try
            If My.Computer.Network.IsAvailable = True Then
                gstrStatus = My.Resources.Language.RequestingBookmarksFromServer
                Dim RegKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\NorvoVik\PriveTro", True)
                Dim strServer As String = Server & "/client/client_v2.php"

                Dim strResponse, strPostData As String
                Dim EMail As String = HttpUtility.UrlEncode(CType(RegKey.GetValue("LastEmail", ""), String))
                Dim MD5 As String = HttpUtility.UrlEncode(CType(RegKey.GetValue("LastMD5", ""), String))
                Dim uriServer As New Uri(strServer)


                Dim httpPostRequest As New WebClient()

                httpPostRequest.BaseAddress = uriServer.OriginalString

                If CType(GetRegistryKey("ProxyEnable"), Integer) = 1 Then
                    Dim Proxy As New WebProxy
                    Proxy = SetupProxy()
                    If Not Proxy Is Nothing Then httpPostRequest.Proxy = Proxy
                End If

                Dim strToken As String = gintSequenceNumber.ToString

                httpPostRequest.Headers.Add("Content-Type", "application/x-www-form-urlencoded")
                httpPostRequest.Headers.Add("user-agent", gstrAppAgent)

                strPostData = "Email=" & EMail & _
                    "&md5=" & MD5 & _
                    "&Version=" & gintAppMajor.ToString & "." & gintAppMinor.ToString & "." & gintAppRevision.ToString & _
                    "&Build=" & gintAppBuild.ToString & _
                    "&PID=" & System.Environment.MachineName & _
                    "&SB=" & gintSelectedBrowsers.ToString & _
                    "&FC=" & mobBookmarks.Count.ToString & _
                    "&IEDir=" & mobIEBrowser.BookmarksFilePath.ToString & _
                    "&FFDir=" & mobFFBrowser.GetFFFavoritesDir.ToString & _
                    "&NSDir=" & mobNSBrowser.GetNSFavoritesDir.ToString & _
                    "&MZDir=" & mobMZBrowser.GetMZFavoritesDir.ToString & _
                    "&OPDir=" & mobOPBrowser.GetOPFavoritesDir.ToString & _
                    "&IEVer=" & GetBrowserVersionString(BrowserType.IE) & _
                    "&FFVer=" & GetBrowserVersionString(BrowserType.Firefox) & _
                    "&NSVer=" & GetBrowserVersionString(BrowserType.Netscape) & _
                    "&MZVer=" & GetBrowserVersionString(BrowserType.Mozilla) & _
                    "&OPVer=" & GetBrowserVersionString(BrowserType.Opera) & _
                    "&DBR=" & gintDefaultBrowser.ToString & _
                    "&VER=" & System.Environment.OSVersion.ToString & _
                    "&CharSet=utf-8" & _
                    "&Token=" & strToken & "&"

                Dim strID As String
                For Each strID In arrSubscriptionIDs
                    strPostData = strPostData & strID & "&"
                Next

                strPostData = strPostData & "Contents="

                Dim PostData As Byte() = Encoding.UTF8.GetBytes(strPostData)
                Dim Response As Byte() = httpPostRequest.UploadData(strServer, "POST", PostData)

                strResponse = Encoding.UTF8.GetString(Response).ToString

                httpPostRequest.Dispose()

                If strResponse.Contains("*S,Validated") = True Then
                    Return True
                Else
                    Return False
                End If
            Else
                gstrStatus = My.Resources.Language.InternetConnectionUnavailableRetrying
                mobNotifyIcon.Icon = GetEmbeddedIcon("PriveTro.SyncRetry.ico")
                Return False
            End If

        Catch z As WebException
            ' A transport failure returns the same False as a rejected account, so callers cannot
            ' tell the two apart.
            Return False
        Catch x As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Requests the server's bookmark data and returns the reply text exactly as received, without
    ''' parsing it. Nothing is returned both when the network is down and when the request throws,
    ''' with the retry status set in either case.
    ''' </summary>
    Friend Function RequestServerBookmarks(Optional ByVal RequestAll As Boolean = False) As String
        Try
            If My.Computer.Network.IsAvailable = True Then
                gstrStatus = My.Resources.Language.RequestingBookmarksFromServer
                Dim RegKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\NorvoVik\PriveTro", True)
                Dim strServer As String = DeleteTrailing(CType(RegKey.GetValue("Root", 0), String), "/"c)
                strServer = strServer & "/client/client_v2.php"

                Dim strResponse, strPostData As String
                Dim EMail As String = HttpUtility.UrlEncode(CType(RegKey.GetValue("LastEmail", ""), String))
                Dim MD5 As String = HttpUtility.UrlEncode(CType(RegKey.GetValue("LastMD5", ""), String))
                Dim uriServer As New Uri(strServer)

                Dim httpPostRequest As New WebClient()

                httpPostRequest.BaseAddress = uriServer.OriginalString

                If CType(GetRegistryKey("ProxyEnable"), Integer) = 1 Then
                    Dim Proxy As New WebProxy
                    Proxy = SetupProxy()
                    If Not Proxy Is Nothing Then httpPostRequest.Proxy = Proxy
                Else
                    ' Unlike the other request methods, a disabled proxy setting clears the
                    ' WebClient proxy, so the request goes direct instead of through the default
                    ' proxy.
                    httpPostRequest.Proxy = Nothing
                End If

                Dim strToken As String
                ' RequestAll replaces the token with -1; otherwise the value last set by a T
                ' command in ParseServerResponse is sent.
                If RequestAll = True Then
                    strToken = "-1"
                Else
                    strToken = gintToken.ToString
                End If


                httpPostRequest.Headers.Add("Content-Type", "application/x-www-form-urlencoded")
                httpPostRequest.Headers.Add("user-agent", gstrAppAgent)

                ' This form adds LNG from the Language registry value, which TestUserCredentials
                ' and FindValidAccount do not send.
                strPostData = "Email=" & EMail & _
                    "&md5=" & MD5 & _
                    "&Version=" & gintAppMajor.ToString & "." & gintAppMinor.ToString & "." & gintAppRevision.ToString & _
                    "&Build=" & gintAppBuild.ToString & _
                    "&PID=" & System.Environment.MachineName & _
                    "&SB=" & gintSelectedBrowsers.ToString & _
                    "&FC=" & mobBookmarks.Count.ToString & _
                    "&IEDir=" & mobIEBrowser.BookmarksFilePath.ToString & _
                    "&FFDir=" & mobFFBrowser.GetFFFavoritesDir.ToString & _
                    "&NSDir=" & mobNSBrowser.GetNSFavoritesDir.ToString & _
                    "&MZDir=" & mobMZBrowser.GetMZFavoritesDir.ToString & _
                    "&OPDir=" & mobOPBrowser.GetOPFavoritesDir.ToString & _
                    "&IEVer=" & GetBrowserVersionString(BrowserType.IE) & _
                    "&FFVer=" & GetBrowserVersionString(BrowserType.Firefox) & _
                    "&NSVer=" & GetBrowserVersionString(BrowserType.Netscape) & _
                    "&MZVer=" & GetBrowserVersionString(BrowserType.Mozilla) & _
                    "&OPVer=" & GetBrowserVersionString(BrowserType.Opera) & _
                    "&DBR=" & gintDefaultBrowser.ToString & _
                    "&VER=" & System.Environment.OSVersion.ToString & _
                    "&LNG=" & GetRegistryKey("Language").ToString & _
                    "&CharSet=utf-8" & _
                    "&Token=" & strToken & "&"


                Dim strID As String
                For Each strID In arrSubscriptionIDs
                    strPostData = strPostData & strID & "&"
                Next

                strPostData = strPostData & "Contents="

                Dim PostData As Byte() = Encoding.UTF8.GetBytes(strPostData)
                Dim Response As Byte() = httpPostRequest.UploadData(strServer, "POST", PostData)

                strResponse = Encoding.UTF8.GetString(Response).ToString

                httpPostRequest.Dispose()
                Return strResponse
            Else
                gstrStatus = My.Resources.Language.InternetConnectionUnavailableRetrying
                mobNotifyIcon.Icon = GetEmbeddedIcon("PriveTro.SyncRetry.ico")
                Return Nothing
            End If

        Catch z As WebException
            gstrStatus = My.Resources.Language.InternetConnectionUnavailableRetrying
            Return Nothing
        Catch x As Exception
            gstrStatus = My.Resources.Language.InternetConnectionUnavailableRetrying
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Sends an error report to the errorlog endpoint with version, serial, times, browser folders
    ''' and the error type and text. It then decodes the reply, passes it to
    ''' Server.ParseServerResponse (ignoring that call's result) and returns the decoded text.
    ''' Unlike the client requests, it makes no network check, sets up no proxy and sends no
    ''' subscription tokens. Any failure returns Nothing with the retry status set.
    ''' </summary>
    Friend Function PostErrorLog(ByVal ErrorType As String, Optional ByVal ErrorText As String = "") As String
        Try
            Dim strResponse As String
            Dim strPostData As String

            Dim RegKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\NorvoVik\PriveTro", True)
            Dim strServer As String = DeleteTrailing(CType(RegKey.GetValue("Root", 0), String), "/"c)
            strServer = strServer & "/client/errorlog_v2.php"

            Dim EMail As String = HttpUtility.UrlEncode(CType(RegKey.GetValue("LastEmail", ""), String))
            Dim MD5 As String = HttpUtility.UrlEncode(CType(RegKey.GetValue("LastMD5", ""), String))

            Dim httpPostRequest As New WebClient()

            httpPostRequest.Headers.Add("Content-Type", "application/x-www-form-urlencoded")
            httpPostRequest.Headers.Add("user-agent", gstrAppAgent)

            ' Keeps the part after the last backslash of the default browser path, so
            ' C:\Apps\web.exe gives web.exe. With no backslash, LastIndexOf returns -1 and
            ' Substring(0) keeps the whole string.
            Dim strBrowser As String = GetDefaultBrowser().Substring(GetDefaultBrowser().LastIndexOf("\") + 1)

            ' Version here has four dotted parts, while the client form sends Build separately.
            ' LTU is UTC time and LT local time, with parts not zero-padded: hour 5, minute 9,
            ' second 3 is written 5:9:3. ETYPE and ETEXT are inserted without url-encoding.
            strPostData = "Email=" & EMail & _
                "&md5=" & MD5 & _
                "&Version=" & gintAppMajor.ToString & "." & gintAppMinor.ToString & "." & gintAppRevision.ToString & "." & gintAppBuild.ToString & _
                "&SN=" & CType(GetRegistryKey("SN"), String) & _
                "&LTU=" & Now.ToUniversalTime.Year.ToString & "-" & Now.ToUniversalTime.Month.ToString & "-" & Now.ToUniversalTime.Day.ToString & _
                " " & Now.ToUniversalTime.Hour.ToString & ":" & Now.ToUniversalTime.Minute.ToString & ":" & Now.ToUniversalTime.Second.ToString() & _
                "&LT=" & Now.Year.ToString & "-" & Now.Month.ToString & "-" & Now.Day.ToString & _
                " " & Now.Hour.ToString & ":" & Now.Minute.ToString & ":" & Now.Second.ToString & _
                "&SB=" & gintSelectedBrowsers.ToString & _
                "&DB=" & strBrowser & _
                "&IEDir=" & mobIEBrowser.BookmarksFilePath.ToString & _
                "&NSDir=" & mobNSBrowser.GetNSFavoritesDir.ToString & _
                "&FFDir=" & mobFFBrowser.GetFFFavoritesDir.ToString & _
                "&MZDir=" & mobMZBrowser.GetMZFavoritesDir.ToString & _
                "&OPDir=" & mobOPBrowser.GetOPFavoritesDir.ToString & _
                "&LNG=" & "" & _
                "&ETYPE=" & ErrorType & _
                "&ETEXT=" & ErrorText & _
                "&PID=" & System.Environment.MachineName & _
                "&OSVersion=" & System.Environment.OSVersion.ToString & _
                "&CharSet=utf-8"



            Dim PostData As Byte() = Encoding.UTF8.GetBytes(strPostData)
            Dim Response As Byte() = httpPostRequest.UploadData(strServer, "POST", PostData)

            ' The bytes are read as UTF-8 and then url-decoded, so percent escapes in the reply
            ' become characters before parsing.
            strResponse = HttpUtility.UrlDecode(Encoding.UTF8.GetString(Response).ToString, System.Text.Encoding.UTF8)
            Server.ParseServerResponse(strResponse)

            Return strResponse

        Catch z As WebException
            gstrStatus = My.Resources.Language.InternetConnectionUnavailableRetrying
            Return Nothing
        Catch x As Exception
            gstrStatus = My.Resources.Language.InternetConnectionUnavailableRetrying
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Splits one reply line on Delimiter while honouring Qualifier quoting. boolQualifierOn is
    ''' True outside quotes; each Qualifier character flips it and is dropped, and a Delimiter
    ''' splits only outside quotes. For example, *S,"Root","a,b" gives the fields *S, Root and a,b.
    ''' Each field loses its line feeds, since ParseServerResponse splits on CR only, and then goes
    ''' through RemoveQuotes.
    ''' </summary>
    Private Function SplitDelimited(ByVal CurrentLine As String, ByVal Delimiter As String, ByVal Qualifier As String) As ArrayList
        Dim arrReturn As New ArrayList
        Dim boolQualifierOn As Boolean = True
        Dim charLetter As Char
        Dim intIndex As Integer = 0
        Dim arg As String = ""

        ' Mid is 1-based, so X runs from 1 to the length; an empty line skips the loop entirely.
        For X As Integer = 1 To Len(CurrentLine)
            charLetter = Mid(CurrentLine, X, 1)
            Select Case charLetter
                Case CType(Qualifier, Char)
                    If boolQualifierOn Then
                        boolQualifierOn = False
                    Else
                        boolQualifierOn = True
                    End If
                Case CType(Delimiter, Char)
                    If boolQualifierOn Then
                        arrReturn.Add(RemoveQuotes(arg.Replace(vbLf, "")))
                        arg = ""
                        intIndex = intIndex + 1
                    Else
                        arg = arg + charLetter
                    End If
                Case Else
                    arg = arg + charLetter
            End Select
        Next

        ' The last field is added only when quotes are balanced, so an unclosed quote drops
        ' everything after the last outside delimiter. An empty line still yields one field, so
        ' arrArguments(0) exists for it.
        If boolQualifierOn Then
            arrReturn.Add(RemoveQuotes(arg.Replace(vbLf, "")))
        End If

        Return arrReturn
    End Function


    ''' <summary>
    ''' Walks the reply line by line as a small state machine. It returns True only on reaching a Z
    ''' command; N or P return False at once, and a reply without Z also ends in False. Outside a
    ''' section, each line is a command with comma-separated arguments. A B line opens the bookmark
    ''' section of path,url rows, which runs until an R or Z line. An R line outside a section is a
    ''' subscription header whose following rows fill mobServerSubscriptions. Exceptions, including
    ''' those from indexing missing arguments, are rethrown.
    ''' </summary>
    Friend Function ParseServerResponse(ByVal strResponse As String) As Boolean
        Try

            ' Splitting on CR alone leaves the LF of each CRLF pair at the start of the next line;
            ' SplitDelimited strips it.
            Dim arrData As Array = strResponse.Split(ControlChars.Cr)
            Dim arrArguments As New ArrayList
            Dim oBookmark As BMSBookmark


            Dim longSubscriptionID As Long
            Dim datLastSeen As Date
            Dim strCurrentPath As String = ""
            Dim strCurrentURL As String = ""
            Dim strCurrentName As String = ""
            Dim strCommand As String = ""

            Dim boolBookmarksParsing As Boolean = False
            Dim boolSubscriptionsParsing As Boolean = False
            Dim strCurrentSubscriptionName As String = ""

            ' Numeric message box style parts used by the A command; they are summed and cast to
            ' MsgBoxStyle.
            Dim OK_MESSAGE As Long = &H0
            Dim OK_CANCEL_MESSAGE As Long = &H1
            Dim ABORT_RETRY_IGNORE_MESSAGE As Long = &H2
            Dim YES_NO_CANCEL_MESSAGE As Long = &H3
            Dim YES_NO_MESSAGE As Long = &H4
            Dim RETRY_CANCEL_MESSAGE As Long = &H5
            Dim EXCLAMATION_ICON As Long = &H30
            Dim WARNING_ICON As Long = &H30
            Dim INFORMATION_ICON As Long = &H40
            Dim QUESTION_ICON As Long = &H20
            Dim ASTERISK_ICON As Long = &H40
            Dim STOP_ICON As Long = &H10
            Dim ERROR_ICON As Long = &H10
            Dim BUTTON_1_DEFAULT As Long = &H0&
            Dim BUTTON_2_DEFAULT As Long = &H100
            Dim BUTTON_3_DEFAULT As Long = &H200
            Dim APPLICATION_MODAL As Long = &H0&
            Dim SYSTEM_MODAL As Long = &H1000
            Dim RIGHT_TO_LEFT_READING As Long = &H100000
            Dim SET_FOREGROUND_WINDOW As Long = &H10000

            ' Both server collections are emptied first, so afterwards they hold only what this
            ' reply lists; arrSubscriptionIDs is not cleared here.
            If Not mobServerBookmarks Is Nothing Then mobServerBookmarks.Clear()
            If Not mobServerSubscriptions Is Nothing Then mobServerSubscriptions.Clear()

            For Each strLine As String In arrData
                ' A line is read as a plain command only outside both sections; the section blocks
                ' below split their own lines.
                If boolBookmarksParsing = False And boolSubscriptionsParsing = False Then
                    ' Set Status Bar
                    gstrStatus = My.Resources.Language.ParsingInitialServerCommands

                    arrArguments = SplitDelimited(strLine, ",", """")
                    strCommand = CType(arrArguments(0), String)
                End If

                ' PARSE BOOKMARKS -- begin
                If boolBookmarksParsing = True Then
                    ' Set Status Bar
                    gstrStatus = My.Resources.Language.ParsingServerBookmarks

                    arrArguments = SplitDelimited(strLine, ",", """")
                    strCommand = CType(arrArguments(0), String)

                    ' An R or Z line closes the bookmark section and then reaches the Select below
                    ' as a command, so R at once starts a subscription header and Z ends parsing.
                    If strCommand = "*R" Or strCommand = "*Z" Then
                        boolBookmarksParsing = False
                    Else
                        ' Data rows are path,url: the path loses its leading backslash, the url is
                        ' url-decoded as UTF-8, and the command is forced to B so the B case
                        ' stores the row.
                        strCurrentPath = DeleteLeading(CType(arrArguments(0), String), "\"c)
                        strCurrentURL = HttpUtility.UrlDecode(CType(arrArguments(1), String), Encoding.UTF8)
                        strCommand = "*B"
                    End If
                End If
                ' PARSE BOOKMARKS -- end

                ' PARSE SUBSCRIPTIONS -- begin
                If boolSubscriptionsParsing = True Then
                    ' Set Status Bar
                    gstrStatus = My.Resources.Language.ParsingServerSubscriptions

                    arrArguments = SplitDelimited(strLine, ",", """")
                    strCommand = CType(arrArguments(0), String)

                    If strCommand = "*R" Or strCommand = "*Z" Then
                        boolSubscriptionsParsing = False
                    Else
                        ' A one-field row keeps its first field as the command, so a blank line
                        ' matches no case and is skipped. A row with a url gets the current
                        ' subscription name as path prefix, with nothing inserted between them,
                        ' and is handled by the R case.
                        If arrArguments.Count > 1 Then
                            strCurrentPath = strCurrentSubscriptionName + CType(arrArguments(0), String)
                            strCurrentURL = HttpUtility.UrlDecode(CType(arrArguments(1), String), Encoding.UTF8)
                            strCommand = "*R"
                        End If
                    End If
                End If
                ' PARSE SUBSCRIPTIONS -- end

                Select Case strCommand

                    ' Server Respones to requesting server status
                    Case "*n"

                    ' Visual Basic Case blocks do not fall through, so lowercase forms such as *n
                    ' match their own empty Case and do nothing; only the uppercase command acts.
                    ' N and P stop parsing with False and leave a fixed code in gstrStatus rather
                    ' than a resource string.
                    Case "*N"
                        gstrStatus = "UnknownEmail"
                        Return False

                        ' Server Respones to requesting validate password
                    Case "*p"

                    Case "*P"
                        gstrStatus = "UnknownPassword"
                        Return False


                        ' Server Respones to requesting token
                    Case "*t"
                    Case "*T"
                        ' The token is the second field, so *T,42 sets gintToken to 42, which
                        ' RequestServerBookmarks and PostBookmarksToServer send back. A
                        ' non-numeric value makes Convert.ToInt32 throw, and the exception is
                        ' rethrown from this method.
                        gintToken = Convert.ToInt32(arrArguments(1))


                        ' Server Respones to a Registration
                    Case "*a"
                    ' A shows a message box. With two fields the title is fixed; with three, the
                    ' third field is the title. Four or more fields read as message, title,
                    ' buttons, icon, default button, modality and document path.
                    Case "*A"
                        ' Display a message

                        If arrArguments.Count = 2 Then
                            MsgBox(arrArguments(1), , "PriveTro")
                        ElseIf arrArguments.Count = 3 Then
                            MsgBox(arrArguments(1), , arrArguments(2))
                        ElseIf arrArguments.Count >= 4 Then
                            'Icon, button, modality and document may be left off: they count as empty
                            While arrArguments.Count < 8
                                arrArguments.Add("")
                            End While
                            ' Names that are unmatched or empty leave each part at 0: an OK
                            ' button, no icon, first button default and application modal.
                            Dim style As Long = OK_MESSAGE
                            Dim iconStyle As Long = CType(0, Long)
                            Dim defaultButtonStyle As Long = CType(0, Long)
                            Dim modalityStyle As Long = CType(0, Long)
                            Dim result As MsgBoxResult

                            ' Each field is compared with every name in turn and the last match
                            ' wins; MB_CANCELTRYCONTINUE gets the same value as MB_RETRYCANCEL.
                            If arrArguments(3) = "MB_OK" Then
                                style = OK_MESSAGE
                            End If
                            If arrArguments(3) = "MB_OKCANCEL" Then
                                style = OK_CANCEL_MESSAGE
                            End If
                            If arrArguments(3) = "MB_RETRYCANCEL" Then
                                style = RETRY_CANCEL_MESSAGE
                            End If
                            If arrArguments(3) = "MB_YESNO" Then
                                style = YES_NO_MESSAGE
                            End If
                            If arrArguments(3) = "MB_YESNOCANCEL" Then
                                style = YES_NO_CANCEL_MESSAGE
                            End If
                            If arrArguments(3) = "MB_CANCELTRYCONTINUE" Then
                                style = RETRY_CANCEL_MESSAGE
                            End If
                            If arrArguments(3) = "MB_ABORTRETRYIGNORE" Then
                                style = ABORT_RETRY_IGNORE_MESSAGE
                            End If

                            ' Icon Styles
                            If arrArguments(4) = "MB_ICONEXCLAMATION" Then
                                iconStyle = EXCLAMATION_ICON
                            End If
                            If arrArguments(4) = "MB_ICONWARNING" Then
                                iconStyle = WARNING_ICON
                            End If
                            If arrArguments(4) = "MB_ICONINFORMATION" Then
                                iconStyle = INFORMATION_ICON
                            End If
                            If arrArguments(4) = "MB_ICONQUESTION" Then
                                iconStyle = QUESTION_ICON
                            End If
                            If arrArguments(4) = "MB_ICONASTERISK" Then
                                iconStyle = ASTERISK_ICON
                            End If
                            If arrArguments(4) = "MB_ICONSTOP" Then
                                iconStyle = STOP_ICON
                            End If
                            If arrArguments(4) = "MB_ICONERROR" Then
                                iconStyle = ERROR_ICON
                            End If

                            ' Default Button Styles
                            If arrArguments(5) = "MB_DEFBUTTON1" Then
                                defaultButtonStyle = BUTTON_1_DEFAULT
                            End If
                            If arrArguments(5) = "MB_DEFBUTTON2" Then
                                defaultButtonStyle = BUTTON_2_DEFAULT
                            End If
                            If arrArguments(5) = "MB_DEFBUTTON3" Then
                                defaultButtonStyle = BUTTON_3_DEFAULT
                            End If

                            ' Modality Styles
                            If arrArguments(6) = "MB_APPLMODAL" Then
                                modalityStyle = APPLICATION_MODAL
                            End If
                            If arrArguments(6) = "MB_SYSTEMMODAL" Then
                                modalityStyle = SYSTEM_MODAL
                            End If
                            If arrArguments(6) = "MB_RTLREADING" Then
                                modalityStyle = RIGHT_TO_LEFT_READING
                            End If
                            If arrArguments(6) = "MB_SETFOREGROUND" Then
                                modalityStyle = SET_FOREGROUND_WINDOW
                            End If

                            ' The parts sit in separate bit ranges, so adding them equals
                            ' combining them. For example, MB_YESNO, MB_ICONQUESTION and
                            ' MB_DEFBUTTON2 give 4 + &H20 + &H100 = &H124.
                            result = MsgBox(arrArguments(1), CType(style + iconStyle + defaultButtonStyle + modalityStyle, MsgBoxStyle), arrArguments(2))

                            ' The document opens only when the box returns OK, so button sets
                            ' without OK, such as yes/no, never open it. The eighth field is
                            ' appended to GetRoot() to form the address.
                            If result = vbOK And arrArguments(7) <> "" Then
                                Dim strDocURL As String = GetRoot() + arrArguments(7)
                                OpenDocument(strDocURL)
                            End If

                        End If


                    Case "*m"
                    Case "*M"
                    Case "*u"
                    Case "*U"
                        ' With exactly two fields, the second names a value under the parent of
                        ' the application's registry key. When that value is absent, the current
                        ' time is stored under the name with quotes removed. When it already
                        ' exists, GetRoot() plus the name is opened as a document. Any exception
                        ' in this block is ignored.
                        If arrArguments.Count = 2 Then
                            Try

                                Dim strTokenID As String = ""

                                Dim RegKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\NorvoVik", True)

                                If RegKey Is Nothing Then
                                    Registry.CurrentUser.CreateSubKey("Software\NorvoVik")
                                End If

                                If RegKey.GetValue(CType(arrArguments(1), String)) Is Nothing Then
                                Else
                                    strTokenID = CType(RegKey.GetValue(CType(arrArguments(1), String)), String)
                                End If

                                If strTokenID = "" Then
                                    Dim strDate As String = CType(arrArguments(1), String)
                                    strDate = strDate.Replace("""", "")
                                    datLastSeen = Now
                                    RegKey.SetValue(strDate, datLastSeen)
                                    Registry.CurrentUser.Close()
                                Else
                                    Dim span As TimeSpan = datLastSeen.Subtract(Now.Date)
                                    Dim strDocURL As String = GetRoot() + arrArguments(1)
                                    OpenDocument(strDocURL)
                                End If


                            Catch x As Exception

                            End Try
                        End If

                    Case "*w"
                    Case "*W"
                    Case "*b"
                    Case "*B"
                        ' Outside the section this is the B header and only sets the flag below;
                        ' inside, it stores the row prepared by the bookmark block.
                        If boolBookmarksParsing = True Then
                            oBookmark = New BMSBookmark
                            ' The name is the text after the last backslash and the path is the
                            ' text up to it, so Work\News\Paper gives name Paper and, after
                            ' trimming, path Work\News. With no backslash InStrRev returns 0, so
                            ' the whole text is the name and the path is empty.
                            strCurrentName = Right(strCurrentPath, strCurrentPath.Length - InStrRev(strCurrentPath, "\"))
                            strCurrentPath = Mid(strCurrentPath, 1, InStrRev(strCurrentPath, "\"))
                            oBookmark.Name = strCurrentName
                            If Right(strCurrentPath, 1) = "\" Then strCurrentPath = strCurrentPath.TrimEnd("\"c)
                            If Left(strCurrentPath, 1) = "\" Then strCurrentPath = strCurrentPath.TrimStart("\"c)
                            oBookmark.Path = strCurrentPath
                            oBookmark.URL = strCurrentURL
                            ' The key joins path, a backslash, the name and the url; a later row
                            ' with the same key is skipped rather than replacing the first.
                            If Not mobServerBookmarks.ContainsKey(strCurrentPath & "\" & strCurrentName & strCurrentURL) Then mobServerBookmarks.Add(strCurrentPath & "\" & strCurrentName & strCurrentURL, oBookmark)
                        End If
                        boolBookmarksParsing = True

                    Case "*q"
                    Case "*Q"
                    Case "*r"
                    Case "*R"
                        ' Inside the subscription section this stores a row. Outside it, the line
                        ' is a subscription header, and the flag set at the end makes the
                        ' following rows belong to that subscription.
                        If boolSubscriptionsParsing = True Then
                            oBookmark = New BMSBookmark
                            strCurrentName = Right(strCurrentPath, strCurrentPath.Length - InStrRev(strCurrentPath, "\"))
                            strCurrentPath = Mid(strCurrentPath, 1, InStrRev(strCurrentPath, "\"))
                            oBookmark.Name = strCurrentName
                            ' Unlike bookmark rows, the path goes through RemoveQuotes and
                            ' RemoveBackSlashes instead of trimming a backslash at each end.
                            strCurrentPath = RemoveQuotes(strCurrentPath)
                            strCurrentPath = RemoveBackSlashes(strCurrentPath)
                            oBookmark.Path = strCurrentPath
                            oBookmark.URL = strCurrentURL
                            If Not mobServerSubscriptions.ContainsKey(strCurrentPath & "\" & strCurrentName & strCurrentURL) Then mobServerSubscriptions.Add(strCurrentPath & "\" & strCurrentName & strCurrentURL, oBookmark)
                        Else
                            ' Header fields are 1 id, 2 name, 3 token value and an optional 4
                            ' banner path. For example, *R,5,"Sports",40 adds Token5=40 to the
                            ' fields sent with later requests.
                            arrSubscriptionIDs.Add(("Token" + arrArguments(1) + "=" + arrArguments(3)))
                            ' If the token value is not numeric, the failure is ignored and
                            ' longSubscriptionID keeps the value from the previous header, or 0
                            ' for the first.
                            Try
                                longSubscriptionID = CType(arrArguments(3), Long)
                            Catch x As Exception
                            End Try
                            strCurrentSubscriptionName = RemoveQuotes(CType(arrArguments(2), String))
                            SetSubscriptionToken(strCurrentSubscriptionName, longSubscriptionID)
                            ' With a fifth field, a subscription record goes into
                            ' garrSubscriptionIDs and its banner is stored as Images\_s<id>.bmp
                            ' under the current directory, for example Images\_s5.bmp. The banner
                            ' is downloaded only when that file does not exist yet; download
                            ' errors are ignored.
                            If arrArguments.Count = 5 Then
                                Dim strImagePath As String = AddTrailing(Environment.CurrentDirectory, "\"c) + "Images\_s" + arrArguments(1) + ".bmp"
                                Dim oSubscription As mSubscription = New mSubscription
                                oSubscription.ID = CType(arrArguments(1), Integer)
                                oSubscription.Name = strCurrentSubscriptionName
                                oSubscription.Banner = strImagePath
                                garrSubscriptionIDs.Add(oSubscription)
                                If Not File.Exists(strImagePath) Then
                                    Dim objWebRequest As New BMSWebRequest
                                    Try
                                        If Not Directory.Exists(AddTrailing(Environment.CurrentDirectory, "\"c) & "Images") Then Directory.CreateDirectory(AddTrailing(Environment.CurrentDirectory, "\"c) & "Images")
                                        objWebRequest.GetImage(GetServerURI() + arrArguments(4), strImagePath)
                                    Catch
                                    End Try
                                End If
                            End If
                        End If
                        boolSubscriptionsParsing = True

                    Case "*s"
                    Case "*S"
                        Dim RegKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\NorvoVik\PriveTro", True)
                        If RegKey Is Nothing Then
                            Registry.CurrentUser.CreateSubKey("Software\NorvoVik\PriveTro")
                        End If

                        ' S,name,value writes value as a string under name in the application's
                        ' registry key. For example, an S line naming Root changes the server root
                        ' that later requests read. Lines with any other field count, such as
                        ' *S,Validated, write nothing.
                        If arrArguments.Count = 3 Then
                            ' Set
                            Dim strName As String = CType(arrArguments(1), String)
                            strName = strName.Replace("""", "")
                            Dim strValue As String = CType(arrArguments(2), String)
                            strValue = strValue.Replace("""", "")
                            RegKey.SetValue(strName, strValue)
                            Registry.CurrentUser.Close()
                        End If

                        ' Version
                    Case "*v"
                    Case "*V"

                        ' Update Version
                        Dim RegKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\NorvoVik\PriveTro", True)
                        If RegKey Is Nothing Then
                            Registry.CurrentUser.CreateSubKey("Software\NorvoVik\PriveTro")
                        End If
                        Dim strServer As String = DeleteTrailing(CType(RegKey.GetValue("Root", 0), String), "/"c)

                        ' V,path,version stores the whole update path and the version as
                        ' UpdatePath and UpdateVersion, with quotes removed from both.
                        If arrArguments.Count = 3 Then
                            ' Set New Version
                            Dim strUpdatePath As String = CType(arrArguments(1), String)
                            strUpdatePath = strUpdatePath.Replace("""", "")
                            Dim arrVersion() As String = strUpdatePath.Split("/"c)
                            Dim strUpdateFile As String = arrVersion(arrVersion.Length - 1)
                            Dim strUpdateVersion As String = CType(arrArguments(2), String)
                            strUpdateVersion = strUpdateVersion.Replace("""", "")
                            RegKey.SetValue("UpdatePath", strUpdatePath)
                            RegKey.SetValue("UpdateVersion", strUpdateVersion)
                            Registry.CurrentUser.Close()

                        End If

                    Case "*e"
                    ' E shows a notice through ShowNotice. Two fields use a display time of 10 and
                    ' the default link; three take the time from the third field, and four also
                    ' take the link from the fourth.
                    Case "*E"
                        ' Display a message
                        If arrArguments.Count = 2 Then
                            ShowNotice(CType(arrArguments(1), String), 10, "http://www.norvovik.com")
                        End If
                        If arrArguments.Count = 3 Then
                            ShowNotice(CType(arrArguments(1), String), CType(arrArguments(2), Integer), "http://www.norvovik.com")
                        End If
                        If arrArguments.Count = 4 Then
                            ShowNotice(CType(arrArguments(1), String), CType(arrArguments(2), Integer), CType(arrArguments(3), String))
                        End If

                    Case "*c"
                    Case "*C"
                    Case "*z"
                    ' Z stops parsing with True at once; any lines after it are never read.
                    Case "*Z"
                        ' Ending command
                        gstrStatus = My.Resources.Language.ServerBookmarksParsed
                        Return True
                End Select
            Next
            ' Reached only when no Z line appeared, including a reply that ended while a section
            ' was still open.
            Return False

        Catch x As Exception
            Throw x
        End Try
    End Function


    ''' <summary>
    ''' Uploads pending changes. BuildCommands turns the add and delete queues, regular and illegal,
    ''' into command lines that are url-encoded into the Contents field of the usual client form.
    ''' Because the reply is not read, True means only that the upload did not throw. Offline
    ''' returns False. A WebException puts its full text in gstrStatus and returns False, and other
    ''' exceptions are rethrown.
    ''' </summary>
    Friend Function PostBookmarksToServer(Optional ByVal FlushServer As Boolean = False) As Boolean
        Try
            If My.Computer.Network.IsAvailable = True Then

                ' load the bookmarks from the registry.
                Dim RegKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\NorvoVik\PriveTro", True)
                Dim strServer As String = DeleteTrailing(CType(RegKey.GetValue("Root", 0), String), "/"c)
                strServer = strServer & "/client/client_v2.php"
                Dim strPostData, strCommands As String
                Dim EMail As String = HttpUtility.UrlEncode(CType(RegKey.GetValue("LastEmail", ""), String))
                Dim MD5 As String = HttpUtility.UrlEncode(CType(RegKey.GetValue("LastMD5", ""), String))
                ' This WebRequest is never sent; it only carries the proxy, default or from
                ' SetupProxy, that is copied to the WebClient below.
                Dim httpPostRequest As WebRequest = WebRequest.Create(strServer)

                If CType(GetRegistryKey("ProxyEnable"), Integer) = 1 Then
                    Dim Proxy As New WebProxy
                    Proxy = SetupProxy()
                    If Not Proxy Is Nothing Then httpPostRequest.Proxy = Proxy
                End If

                Dim client As New WebClient
                client.Proxy = httpPostRequest.Proxy
                client.Headers.Add("Content-Type", "application/x-www-form-urlencoded")
                client.Headers.Add("user-agent", gstrAppAgent)
                ' FlushServer is passed on, so the command list starts with an F line when it is
                ' set.
                strCommands = BuildCommands(FlushServer)
                strPostData = "Email=" & EMail & _
                    "&md5=" & MD5 & _
                    "&Version=" & gintAppMajor.ToString & "." & gintAppMinor.ToString & "." & gintAppRevision.ToString & _
                    "&Build=" & gintAppBuild.ToString & _
                    "&PID=" & System.Environment.MachineName & _
                    "&SB=" & gintSelectedBrowsers.ToString & _
                    "&FC=" & mobBookmarks.Count.ToString & _
                    "&IEDir=" & mobIEBrowser.BookmarksFilePath.ToString & _
                    "&FFDir=" & mobFFBrowser.GetFFFavoritesDir.ToString & _
                    "&NSDir=" & mobNSBrowser.GetNSFavoritesDir.ToString & _
                    "&MZDir=" & mobMZBrowser.GetMZFavoritesDir.ToString & _
                    "&OPDir=" & mobOPBrowser.GetOPFavoritesDir.ToString & _
                    "&IEVer=" & GetBrowserVersionString(BrowserType.IE) & _
                    "&FFVer=" & GetBrowserVersionString(BrowserType.Firefox) & _
                    "&NSVer=" & GetBrowserVersionString(BrowserType.Netscape) & _
                    "&MZVer=" & GetBrowserVersionString(BrowserType.Mozilla) & _
                    "&OPVer=" & GetBrowserVersionString(BrowserType.Opera) & _
                    "&DBR=" & gintDefaultBrowser.ToString & _
                    "&VER=" & System.Environment.OSVersion.ToString & _
                    "&LNG=" & GetRegistryKey("Language").ToString & _
                    "&CharSet=utf-8" & _
                    "&Token=" & gintToken.ToString & "&"
                Dim strID As String
                For Each strID In arrSubscriptionIDs
                    strPostData = strPostData & strID & "&"
                Next

                ' Contents carries data only here, and it is url-encoded because the commands
                ' contain quotes, commas and CRLF breaks that would otherwise split the form.
                strPostData = strPostData & "Contents=" & HttpUtility.UrlEncode(strCommands)

                Dim PostData As Byte() = Encoding.UTF8.GetBytes(strPostData)
                Dim Response As Byte() = client.UploadData(strServer, "POST", PostData)
                'The renamed bookmarks' queues are sent: only now may they go
                mobIllegalAddBookmarks.Clear()
                ' Only the two illegal queues are emptied; mobAddBookmarks and mobDeleteBookmarks
                ' are left as they are by this method.
                mobIllegalDeleteBookmarks.Clear()

                Return True

            Else
                gstrStatus = My.Resources.Language.InternetConnectionUnavailableRetrying
                mobNotifyIcon.Icon = GetEmbeddedIcon("PriveTro.SyncRetry.ico")
                Return False
            End If

        Catch ex As WebException
            gstrStatus = ex.ToString
            Return False
        Catch x As Exception
            Throw x
        End Try
    End Function


    ''' <summary>
    ''' Posts an empty body to the client endpoint and returns the success text whenever the request
    ''' completes; the reply body is never examined. A WebException returns the failure text, and
    ''' when the proxy is enabled it first shows the proxy dialog modally, so the call blocks until
    ''' that dialog closes. Other exceptions are rethrown.
    ''' </summary>
    Friend Function TestConnection() As String
        Try
            Dim RegKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\NorvoVik\PriveTro", True)
            Dim strServer As String = DeleteTrailing(CType(RegKey.GetValue("Root", 0), String), "/"c)
            strServer = strServer & "/client/client_v2.php"
            Dim PostData As Byte()
            Dim uriServer As New Uri(strServer)

            Dim httpPostRequest As New WebClient()

            If CType(GetRegistryKey("ProxyEnable"), Integer) = 1 Then
                Dim Proxy As New WebProxy
                Proxy = SetupProxy()
                If Not Proxy Is Nothing Then httpPostRequest.Proxy = Proxy
            End If

            httpPostRequest.Headers.Add("Content-Type", "application/x-www-form-urlencoded")
            httpPostRequest.Headers.Add("user-agent", gstrAppAgent)

            Dim strPostData As String = ""

            PostData = Encoding.UTF8.GetBytes(strPostData)

            Dim Response As Byte() = httpPostRequest.UploadData(strServer, "POST", PostData)

            Dim strResponse As String

            strResponse = httpPostRequest.ResponseHeaders.ToString

            If strResponse Is Nothing Then Return ""

            Return My.Resources.Language.Success

        Catch ex As WebException
            If CType(GetRegistryKey("ProxyEnable"), Integer) = 1 Then
                Dim oProxyForm As New frmProxy
                oProxyForm.ShowDialog()
            End If
            Return My.Resources.Language.FailedToConnectToBookmarksSyncServer
        Catch x As Exception
            Throw x
        End Try

    End Function


    ''' <summary>
    ''' Builds a WebProxy from the HTTPProxy and HTTPProxyPort registry values, with ProxyUser and
    ''' ProxyPass attached as credentials. Any exception, such as a host the WebProxy constructor
    ''' cannot turn into a URI, returns Nothing, and callers then keep their default proxy.
    ''' </summary>
    Private Function SetupProxy() As WebProxy
        Try
            Dim username As String = CStr(GetRegistryKey("ProxyUser"))
            Dim password As String = CStr(GetRegistryKey("ProxyPass"))
            Dim server As String = CStr(GetRegistryKey("HTTPProxy"))
            Dim sport As String = CStr(GetRegistryKey("HTTPProxyPort"))
            Dim port As Integer
            If sport <> "" Then
                ' Val reads leading digits, so 8080 and 8080x both give 8080, and a non-numeric
                ' value gives 0; an empty port is 0 as well.
                port = CType(Val(GetRegistryKey("HTTPProxyPort")), Integer)
            Else
                port = 0
            End If
            Dim PC As New System.Net.NetworkCredential(username, password)
            Dim PX As New System.Net.WebProxy(server, port)
            PX.Credentials = PC
            Return PX
        Catch ex As UriFormatException
            Return Nothing
        Catch ex As Exception
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Only asks whether a network interface is up; unlike IsConnectionAvailable it contacts no
    ''' server.
    ''' </summary>
    Friend Function IsConnectionAvailable_New() As Boolean
        gstrStatus = My.Resources.Language.SearchingForAReliableConnection
        If My.Computer.Network.IsAvailable = True Then
            gstrStatus = My.Resources.Language.InternetConnectionAvailable
            Return True
        Else
            gstrStatus = My.Resources.Language.InternetConnectionUnavailableRetrying
            mobNotifyIcon.Icon = GetEmbeddedIcon("PriveTro.SyncRetry.ico")
            Return False
        End If
    End Function

    ''' <summary>
    ''' Checks reachability by requesting the Root address itself, falling back to a built-in
    ''' address when Root is missing, and returns True when a response arrives. GetResponse throws
    ''' on transport failures and HTTP error statuses, and both catch branches set the retry status
    ''' and tray icon and return False.
    ''' </summary>
    Friend Function IsConnectionAvailable() As Boolean
        Dim RegKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\NorvoVik\PriveTro", True)
        Dim strServer As String = CType(RegKey.GetValue("Root", "http://www.norvovik.com"), String)

        gstrStatus = My.Resources.Language.SearchingForAReliableConnection
        ' Create a request for the URL.
        Dim httpPostRequest As WebRequest = WebRequest.Create(strServer)

        ' Create the state object.

        Dim rs As New RequestState()
        rs.request = httpPostRequest

        ' Put the Webrequest into the state object so it can be passed around.

        httpPostRequest.ContentType = "text/html"

        ' Need to set up the Proxy
        If CType(GetRegistryKey("ProxyEnable"), Integer) = 1 Then
            Dim Proxy As New WebProxy
            Proxy = SetupProxy()
            If Not Proxy Is Nothing Then httpPostRequest.Proxy = Proxy
        End If


        Try
            Dim httpResponse As WebResponse = httpPostRequest.GetResponse

            If Not httpResponse Is Nothing Then

                ' The response is closed at once because only its arrival matters, and an open
                ' response would keep holding the connection.
                httpResponse.Close()
                httpPostRequest = Nothing
                Return True

            Else
                httpResponse.Close()
                httpPostRequest = Nothing
                Return False
            End If

        Catch x As WebException
            gstrStatus = My.Resources.Language.InternetConnectionUnavailableRetrying
            httpPostRequest = Nothing
            mobNotifyIcon.Icon = GetEmbeddedIcon("PriveTro.SyncRetry.ico")
            Return False
        Catch x As Exception
            httpPostRequest = Nothing
            gstrStatus = My.Resources.Language.InternetConnectionUnavailableRetrying
            mobNotifyIcon.Icon = GetEmbeddedIcon("PriveTro.SyncRetry.ico")
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Builds the command list posted as Contents, one CRLF-terminated line per entry, in this
    ''' order: an optional F line, adds, deletes, illegal adds, then illegal deletes. A complete
    ''' bookmark becomes an A or D line with a quoted \path\name and url. A bookmark missing its
    ''' name, path or url becomes an M line carrying only a path. Entries whose value is Nothing are
    ''' skipped.
    ''' </summary>
    Private Function BuildCommands(Optional ByVal FlushServer As Boolean = False) As String
        Dim strCommands As String = ""
        Dim Entry As DictionaryEntry
        Dim oBookmark As BMSBookmark
        Dim strName, strURL, strPath As String
        Try
            If FlushServer = True Then
                ' The flush line has an empty quoted argument and is always placed first, ahead of
                ' every add and delete.
                strCommands = strCommands & "F,""""" & ControlChars.CrLf
            End If
            For Each Entry In mobAddBookmarks
                If Entry.Value Is Nothing Then GoTo NextAdd
                oBookmark = CType(Entry.Value, BMSBookmark)
                ' Or evaluates all three tests. The M line here uses the bookmark's own path,
                ' while the delete and illegal loops take the path from the dictionary key.
                If oBookmark.Name Is Nothing Or oBookmark.Path Is Nothing Or oBookmark.URL Is Nothing Then
                    strName = oBookmark.Name
                    strURL = oBookmark.URL
                    strPath = oBookmark.Path
                    If Not strPath Is Nothing AndAlso strPath.Contains("\\") Then strPath = strPath.Replace("\\", "\")
                    strPath = AddLeading(strPath, "\"c)
                    strCommands = strCommands & "M,""" & strPath & """" & ControlChars.CrLf
                Else
                    strName = oBookmark.Name
                    strURL = oBookmark.URL
                    strPath = oBookmark.Path
                    ' Doubled backslashes are collapsed before AddTrailing and AddLeading put a
                    ' backslash at each end. For example, Work\\News becomes \Work\News\, giving
                    ' the line A,"\Work\News\Paper","url".
                    If strPath.Contains("\\") Then strPath = Replace(strPath, "\\", "\")
                    ' When exactly one add is pending, its URL is also passed to
                    ' BMSWebRequest.ValidateSite before its line is built.
                    If mobAddBookmarks.Count = 1 Then
                        Dim objWebRequest As New BMSWebRequest
                        objWebRequest.ValidateSite(oBookmark.URL, False)
                    End If
                    strPath = AddTrailing(strPath, "\"c)
                    strPath = AddLeading(strPath, "\"c)
                    strCommands = strCommands & "A,""" & strPath & strName & """,""" & oBookmark.URL & """" & ControlChars.CrLf
                End If
NextAdd:
            Next

            ' Did someone delete a bookmark back here waiting to go to the server?
            For Each Entry In mobDeleteBookmarks
                If Entry.Value Is Nothing Then GoTo NextDelete
                oBookmark = CType(Entry.Value, BMSBookmark)
                If oBookmark.Name Is Nothing Or oBookmark.Path Is Nothing Or oBookmark.URL Is Nothing Then
                    ' Unlike the add loop, an incomplete delete takes its M path from the
                    ' dictionary key and doubled backslashes are not collapsed.
                    strPath = CType(Entry.Key, String)
                    strPath = AddLeading(strPath, "\"c)
                    strCommands = strCommands & "M,""" & strPath & """" & ControlChars.CrLf
                Else
                    strName = oBookmark.Name
                    strURL = oBookmark.URL
                    strPath = oBookmark.Path
                    ' Delete lines mirror add lines with D in place of A, for example
                    ' D,"\Work\News\Paper","url".
                    strPath = AddTrailing(strPath, "\"c)
                    strPath = AddLeading(strPath, "\"c)
                    strCommands = strCommands & "D,""" & strPath & strName & """,""" & oBookmark.URL & """" & ControlChars.CrLf
                End If
NextDelete:
            Next


        Catch x As Exception
            Throw x
        End Try
        Try

            ' The illegal queues are written after the regular ones in the same A, D and M forms;
            ' PostBookmarksToServer empties them once its upload returns without an exception.
            For Each Entry In mobIllegalAddBookmarks
                If Entry.Value Is Nothing Then GoTo NextIllegalAdd
                oBookmark = CType(Entry.Value, BMSBookmark)
                If oBookmark.Name Is Nothing Or oBookmark.Path Is Nothing Or oBookmark.URL Is Nothing Then
                    strPath = CType(Entry.Key, String)
                    strPath = AddLeading(strPath, "\"c)
                    strCommands = strCommands & "M,""" & strPath & """" & ControlChars.CrLf
                Else
                    strName = oBookmark.Name
                    strURL = oBookmark.URL
                    strPath = oBookmark.Path
                    strPath = AddTrailing(strPath, "\"c)
                    strPath = AddLeading(strPath, "\"c)
                    strCommands = strCommands & "A,""" & strPath & strName & """,""" & oBookmark.URL & """" & ControlChars.CrLf
                End If
NextIllegalAdd:
            Next

            ' Did someone delete a bookmark back here waiting to go to the server?
            For Each Entry In mobIllegalDeleteBookmarks
                If Entry.Value Is Nothing Then GoTo NextIllegalDelete
                oBookmark = CType(Entry.Value, BMSBookmark)

                If oBookmark.Name Is Nothing Or oBookmark.Path Is Nothing Or oBookmark.URL Is Nothing Then
                    strPath = CType(Entry.Key, String)
                    strPath = AddLeading(strPath, "\"c)
                    strCommands = strCommands & "M,""" & strPath & """" & ControlChars.CrLf
                Else

                    strName = oBookmark.Name
                    strURL = oBookmark.URL
                    strPath = oBookmark.Path
                    strPath = AddTrailing(strPath, "\"c)
                    strPath = AddLeading(strPath, "\"c)
                    strCommands = strCommands & "D,""" & strPath & strName & """,""" & oBookmark.URL & """" & ControlChars.CrLf
                End If
NextIllegalDelete:
            Next

            ' With nothing queued and FlushServer false this is an empty string, which is then
            ' posted as an empty Contents field.
            Return strCommands
        Catch x As Exception
            Throw x
        End Try

    End Function

    ''' <summary>
    ''' Shows a BMSNotification with the given message, display time, link and title, replacing an
    ''' empty Title with the localized notice title. ParseServerResponse calls it for E commands.
    ''' </summary>
    Friend Sub ShowNotice(ByVal Message As String, ByVal DisplayTime As Integer, Optional ByVal URL As String = "http://www.norvovik.com", Optional ByVal Title As String = "")
        Try
            If Title = "" Then Title = My.Resources.Language.PriveTroNotice
            Dim oNotice As New BMSNotification
            oNotice.Message = Message
            oNotice.DisplayTime = DisplayTime
            oNotice.URL = URL
            oNotice.Title = Title
            oNotice.ShowNotice()
        Catch x As Exception
            Throw x
        End Try
    End Sub

End Class
