' BookmarkServer: a stand-in for the maker's bookmark server, written from the client's calls in
' src/BMSServer.vb (RequestServerBookmarks, PostBookmarksToServer, TestConnection, FindValidAccount,
' PostErrorLog) and from what ParseServerResponse reads back. It is not the maker's server: it keeps
' bookmarks per account in a small file and answers from what it stored. It also stands for the
' subscription seller: every account is unpaid (*S,Validated,0).
'
'   mono BookmarkServer.exe --port 8642 --data /tmp/srv/data.txt --accounts /tmp/srv/accounts.txt
'        [--www /tmp/srv/www] [--lifetime 3600] [--update setup.exe,3.0.0.12.1] [--errorlog FILE]
'
' Accounts file (UTF-8, one entry a line, fields separated by TAB, '#' starts a comment line):
'   account <TAB> e-mail <TAB> password              plain password, hashed here as GenerateHash does
'   account <TAB> e-mail <TAB> md5:<hash>            the hash itself (Base64 of MD5 of the UTF-8 text)
'   channel <TAB> ID <TAB> Name <TAB> token [<TAB> banner path under Root]
'   item <TAB> \Folder\Name <TAB> URL                an item of the channel above it
'
' Requests (the Root may have a path of its own, e.g. http://127.0.0.1:8642/www: ends are matched):
'   POST .../client/client_v2.php    empty body: 200 (TestConnection); else log in, apply Contents, reply
'   POST .../client/errorlog_v2.php  the report is appended to errorlog.txt beside the data file
'   GET  anything else               the file from --www if there, else a small page naming the path
' The server stops by itself after --lifetime seconds (0: never).

Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Web
Imports System.Threading
Imports System.Collections.Specialized
Imports System.Security.Cryptography

Public Module BookmarkServer

    Private Class Account
        Public Email As String
        Public Hash As String                         ' Nothing: only known from the data file
        Public Revision As Long
        Public Bookmarks As New OrderedDictionary     ' "\Path\Name" & TAB & URL -> {path, url}
    End Class

    Private Class Channel
        Public ID, Name, Token, Banner As String
        Public Items As New List(Of String())         ' {"\Folder\Name", URL}
    End Class

    Private ReadOnly Utf8 As New UTF8Encoding(False)
    Private ReadOnly CrLf As String = ControlChars.CrLf
    Private mAccounts As New Dictionary(Of String, Account)(StringComparer.OrdinalIgnoreCase)
    Private mChannels As New List(Of Channel)
    Private mDataFile As String = "data.txt"
    Private mErrorFile, mWwwDir As String
    Private mUpdatePath As String = ""
    Private mUpdateVersion As String = ""
    Private mLock As New Object
    Private mListener As HttpListener
    Private mStopping As Boolean = False

    ' Fields of the client's forms. Only Email, md5 and Contents are URL-encoded; the others go raw and
    ' may hold '&' themselves, so a '&' starts a new field only before one of these names.
    Private ReadOnly ClientKeys() As String = {"Email", "md5", "Version", "Build", "PID", "SB", "FC", "IEDir", "FFDir", "NSDir", "MZDir", "OPDir", "IEVer", "FFVer", "NSVer", "MZVer", "OPVer", "DBR", "VER", "LNG", "CharSet", "Token", "Contents"}
    Private ReadOnly ErrorKeys() As String = {"Email", "md5", "Version", "SN", "LTU", "LT", "SB", "DB", "IEDir", "NSDir", "FFDir", "MZDir", "OPDir", "LNG", "ETYPE", "ETEXT", "PID", "OSVersion", "CharSet"}

    Public Function Main(ByVal args() As String) As Integer
        Dim port As Integer = 8642, lifetime As Integer = 3600, accountsFile As String = Nothing
        For i As Integer = 0 To args.Length - 2 Step 2
            Dim value As String = args(i + 1)
            Select Case args(i)
                Case "--port" : port = CInt(value)
                Case "--data" : mDataFile = value
                Case "--accounts" : accountsFile = value
                Case "--www" : mWwwDir = value
                Case "--lifetime" : lifetime = CInt(value)
                Case "--errorlog" : mErrorFile = value
                Case "--update"
                    Dim comma As Integer = value.LastIndexOf(","c)
                    If comma < 1 OrElse value.Substring(comma + 1).Split("."c).Length < 5 Then
                        Console.Error.WriteLine("--update wants PATH,VERSION with five parts, e.g. setup.exe,3.0.0.12.1")
                        Return 2
                    End If
                    mUpdatePath = value.Substring(0, comma)
                    mUpdateVersion = value.Substring(comma + 1)
                Case Else
                    Console.Error.WriteLine("unknown option " & args(i))
                    Return 2
            End Select
        Next
        If args.Length Mod 2 = 1 Then Console.Error.WriteLine("option " & args(args.Length - 1) & " has no value") : Return 2
        If mErrorFile Is Nothing Then mErrorFile = Path.Combine(Path.GetDirectoryName(Path.GetFullPath(mDataFile)), "errorlog.txt")
        If accountsFile IsNot Nothing Then LoadAccounts(accountsFile)
        LoadData()

        mListener = New HttpListener()
        mListener.Prefixes.Add("http://127.0.0.1:" & port.ToString & "/")
        mListener.Start()
        Console.WriteLine("listening on http://127.0.0.1:" & port.ToString & "/")
        Console.Out.Flush()
        Dim stopTimer As Timer = Nothing
        If lifetime > 0 Then stopTimer = New Timer(AddressOf StopServer, Nothing, lifetime * 1000L, Timeout.Infinite)

        Do
            Dim ctx As HttpListenerContext
            Try
                ctx = mListener.GetContext()
            Catch ex As Exception
                If mStopping Then Exit Do
                Console.Error.WriteLine("listener: " & ex.Message)
                Continue Do
            End Try
            SyncLock mLock
                Try
                    Handle(ctx)
                Catch ex As Exception
                    Console.Error.WriteLine("error: " & ex.ToString)
                    Try
                        Send(ctx, 500, "text/plain; charset=utf-8", Utf8.GetBytes(ex.Message))
                    Catch
                    End Try
                End Try
            End SyncLock
        Loop
        Console.WriteLine("lifetime over, stopped")
        Return 0
    End Function

    Private Sub StopServer(ByVal state As Object)
        SyncLock mLock
            mStopping = True
            mListener.Close()
        End SyncLock
    End Sub

    Private Sub Handle(ByVal ctx As HttpListenerContext)
        Dim req As HttpListenerRequest = ctx.Request
        Dim urlPath As String = req.Url.AbsolutePath
        Dim body As String = ""
        If req.HttpMethod = "POST" AndAlso req.Headers("Content-Length") Is Nothing AndAlso req.Headers("Transfer-Encoding") Is Nothing Then
            ' A POST without a length (curl -X POST with no -d): Mono's listener answers 411 itself.
            Try
                Send(ctx, 411, "text/plain; charset=utf-8", Utf8.GetBytes("Length Required" & CrLf))
            Catch
            End Try
            Return
        End If
        If req.HasEntityBody Then
            Using reader As New StreamReader(req.InputStream, Utf8)
                body = reader.ReadToEnd()
            End Using
        End If

        If req.HttpMethod = "POST" AndAlso urlPath.EndsWith("/client/client_v2.php", StringComparison.OrdinalIgnoreCase) Then
            Dim reply As String = ""
            If body <> "" Then reply = ClientRequest(body)
            Send(ctx, 200, "text/plain; charset=utf-8", Utf8.GetBytes(reply))
        ElseIf req.HttpMethod = "POST" AndAlso urlPath.EndsWith("/client/errorlog_v2.php", StringComparison.OrdinalIgnoreCase) Then
            KeepErrorReport(body, req.RemoteEndPoint.ToString)
            Send(ctx, 200, "text/plain; charset=utf-8", New Byte() {})
        Else
            ServePage(ctx, urlPath)
        End If
    End Sub

    ' The client's client_v2.php call: log in, apply the commands, answer with the whole stored set.
    Private Function ClientRequest(ByVal body As String) As String
        Dim contents As String = ""
        Dim cut As Integer = body.LastIndexOf("&Contents=", StringComparison.Ordinal)
        If cut >= 0 Then
            contents = HttpUtility.UrlDecode(body.Substring(cut + 10), Utf8)
            body = body.Substring(0, cut)
        ElseIf body.StartsWith("Contents=") Then
            contents = HttpUtility.UrlDecode(body.Substring(9), Utf8)
            body = ""
        End If
        Dim form As Dictionary(Of String, String) = SplitForm(body, ClientKeys)
        Dim email As String = HttpUtility.UrlDecode(FormValue(form, "Email"), Utf8)
        Dim md5 As String = HttpUtility.UrlDecode(FormValue(form, "md5"), Utf8).Replace(" ", "+")

        Dim acct As Account = Nothing
        If Not mAccounts.TryGetValue(email, acct) OrElse acct.Hash Is Nothing Then
            Console.WriteLine("client_v2: " & email & " unknown e-mail -> *N")
            Return "*N" & CrLf
        End If
        If acct.Hash <> md5 Then
            Console.WriteLine("client_v2: " & email & " wrong password -> *P")
            Return "*P" & CrLf
        End If

        ' Token is the revision the client last saw (-1: send all), Token<ID> a channel's token. The
        ' client keeps no set of its own from a partial answer (mobServerBookmarks is cleared on each
        ' parse), so the whole set is always sent; the tokens are only logged.
        Dim tokens As New StringBuilder("Token=" & FormValue(form, "Token"))
        For Each key As String In form.Keys
            If key.Length > 5 AndAlso key.StartsWith("Token") Then tokens.Append(" " & key & "=" & form(key))
        Next

        Dim lines() As String = contents.Split(New String() {ControlChars.CrLf, ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
        Dim added, deleted, ignored As Integer
        For Each line As String In lines
            Dim bmPath As String = Nothing, bmUrl As String = Nothing
            Select Case line.Substring(0, 1)
                Case "F"
                    acct.Bookmarks.Clear()
                Case "A"
                    If ParseCommand(line, bmPath, bmUrl) Then
                        If Not acct.Bookmarks.Contains(bmPath & vbTab & bmUrl) Then acct.Bookmarks.Add(bmPath & vbTab & bmUrl, New String() {bmPath, bmUrl})
                        added += 1
                    Else
                        ignored += 1
                    End If
                Case "D"
                    If ParseCommand(line, bmPath, bmUrl) Then
                        If acct.Bookmarks.Contains(bmPath & vbTab & bmUrl) Then deleted += 1
                        acct.Bookmarks.Remove(bmPath & vbTab & bmUrl)
                    Else
                        ignored += 1
                    End If
                Case "M"
                    ' folder marker: folders live only in the bookmarks' paths
                Case Else
                    ignored += 1
            End Select
        Next
        ' The client stores gintToken + 1 after every post it makes (modMain, frmPopup), so each post
        ' that carries commands raises the revision by exactly one, even if it changed nothing here.
        If lines.Length > 0 Then
            acct.Revision += 1
            SaveData()
        End If
        Console.WriteLine("client_v2: " & acct.Email & " " & tokens.ToString & " commands=" & lines.Length.ToString & _
            " added=" & added.ToString & " deleted=" & deleted.ToString & " ignored=" & ignored.ToString & _
            " revision=" & acct.Revision.ToString & " stored=" & acct.Bookmarks.Count.ToString)
        Return BuildReply(acct)
    End Function

    ' A,"\Path\Name","URL" (also D): the client does not escape quotes or commas, so the URL starts
    ' after the last "," between quotes and the name may hold anything before it.
    Private Function ParseCommand(ByVal line As String, ByRef bmPath As String, ByRef bmUrl As String) As Boolean
        If line.Length < 7 OrElse line.Substring(1, 2) <> ",""" OrElse Not line.EndsWith("""") Then Return False
        Dim rest As String = line.Substring(3, line.Length - 4)       ' \Path\Name","URL
        Dim sep As Integer = rest.LastIndexOf(""",""", StringComparison.Ordinal)
        If sep < 0 Then Return False
        bmPath = rest.Substring(0, sep)
        bmUrl = rest.Substring(sep + 3)
        Do While bmPath.Contains("\\")
            bmPath = bmPath.Replace("\\", "\")
        Loop
        If Not bmPath.StartsWith("\") Then bmPath = "\" & bmPath
        Return bmPath.Length > 1
    End Function

    ' What ParseServerResponse reads: lines split on CR (LF dropped), fields on commas outside double
    ' quotes (the quotes themselves dropped), bookmark and item URLs URL-decoded, *V with 3 fields.
    Private Function BuildReply(ByVal acct As Account) As String
        Dim sb As New StringBuilder
        sb.Append("*T," & acct.Revision.ToString & CrLf)
        sb.Append("*S,Validated,0" & CrLf)
        If mUpdatePath <> "" Then sb.Append("*V," & mUpdatePath & "," & mUpdateVersion & CrLf)
        sb.Append("*B" & CrLf)
        For Each entry As DictionaryEntry In acct.Bookmarks
            Dim bm() As String = CType(entry.Value, String())
            sb.Append(Quote(bm(0)) & "," & Quote(HttpUtility.UrlEncode(bm(1), Utf8)) & CrLf)
        Next
        For Each chan As Channel In mChannels
            sb.Append("*R," & chan.ID & "," & Quote(chan.Name) & "," & chan.Token)
            If chan.Banner <> "" Then sb.Append("," & chan.Banner)
            sb.Append(CrLf)
            For Each item() As String In chan.Items
                sb.Append(Quote(item(0)) & "," & Quote(HttpUtility.UrlEncode(item(1), Utf8)) & CrLf)
            Next
        Next
        sb.Append("*Z" & CrLf)
        Return sb.ToString
    End Function

    ' The client cannot read a quote inside a field; a doubled one at least keeps the line's quotes
    ' balanced (the name then arrives without it). CR and LF would split the line.
    Private Function Quote(ByVal text As String) As String
        Return """" & text.Replace(vbCr, " ").Replace(vbLf, " ").Replace("""", """""") & """"
    End Function

    Private Sub KeepErrorReport(ByVal body As String, ByVal fromAddress As String)
        Dim form As Dictionary(Of String, String) = SplitForm(body, ErrorKeys)
        Dim sb As New StringBuilder
        sb.Append("--- " & DateTime.UtcNow.ToString("yyyy-MM-dd HH:mm:ss") & " UTC from " & fromAddress & CrLf)
        For Each key As String In form.Keys
            Dim value As String = form(key)
            If key = "Email" OrElse key = "md5" Then value = HttpUtility.UrlDecode(value, Utf8)
            sb.Append(key & ": " & value.Replace(vbCr, "\r").Replace(vbLf, "\n") & CrLf)
        Next
        File.AppendAllText(mErrorFile, sb.ToString, Utf8)
        Console.WriteLine("errorlog_v2: " & FormValue(form, "ETYPE") & " from " & HttpUtility.UrlDecode(FormValue(form, "Email"), Utf8))
    End Sub

    Private Sub ServePage(ByVal ctx As HttpListenerContext, ByVal urlPath As String)
        ' A Root with a path of its own (http://host/www) comes in front of the file's path, so the
        ' leading parts are tried off one by one: /www/images/b.bmp finds images/b.bmp too.
        Dim parts() As String = Uri.UnescapeDataString(urlPath).Trim("/"c).Split("/"c)
        If mWwwDir IsNot Nothing AndAlso Array.IndexOf(parts, "..") < 0 Then
            For i As Integer = 0 To parts.Length - 1
                Dim candidate As String = Path.Combine(mWwwDir, String.Join(Path.DirectorySeparatorChar, parts, i, parts.Length - i))
                If File.Exists(candidate) Then
                    Send(ctx, 200, ContentType(candidate), File.ReadAllBytes(candidate))
                    Return
                End If
            Next
        End If
        Dim page As String = "<html><head><title>Bookmark server stand-in</title></head><body>" & _
            "<h1>" & HttpUtility.HtmlEncode(urlPath) & "</h1><p>Page of the PriveTro bookmark server stand-in.</p></body></html>"
        Send(ctx, 200, "text/html; charset=utf-8", Utf8.GetBytes(page))
    End Sub

    Private Function ContentType(ByVal fileName As String) As String
        Select Case Path.GetExtension(fileName).ToLowerInvariant
            Case ".htm", ".html" : Return "text/html; charset=utf-8"
            Case ".txt" : Return "text/plain; charset=utf-8"
            Case ".bmp" : Return "image/bmp"
            Case ".png" : Return "image/png"
            Case ".gif" : Return "image/gif"
            Case ".jpg", ".jpeg" : Return "image/jpeg"
            Case Else : Return "application/octet-stream"
        End Select
    End Function

    Private Sub Send(ByVal ctx As HttpListenerContext, ByVal status As Integer, ByVal type As String, ByVal data() As Byte)
        ctx.Response.StatusCode = status
        ctx.Response.ContentType = type
        ctx.Response.ContentLength64 = data.Length
        If ctx.Request.HttpMethod <> "HEAD" AndAlso data.Length > 0 Then ctx.Response.OutputStream.Write(data, 0, data.Length)
        ctx.Response.Close()
    End Sub

    Private Function SplitForm(ByVal body As String, ByVal keys() As String) As Dictionary(Of String, String)
        Dim form As New Dictionary(Of String, String)
        Dim name As String = Nothing
        Dim value As New StringBuilder
        For Each part As String In body.Split("&"c)
            Dim eq As Integer = part.IndexOf("="c)
            Dim partName As String = If(eq > 0, part.Substring(0, eq), "")
            Dim isKey As Boolean = Array.IndexOf(keys, partName) >= 0 OrElse _
                (partName.StartsWith("Token") AndAlso partName.Length > 5 AndAlso IsNumeric(partName.Substring(5)))
            If isKey OrElse name Is Nothing Then
                If name IsNot Nothing AndAlso Not form.ContainsKey(name) Then form(name) = value.ToString
                name = If(eq > 0, partName, part)
                value.Length = 0
                If eq > 0 Then value.Append(part.Substring(eq + 1))
            Else
                value.Append("&" & part)
            End If
        Next
        If name IsNot Nothing AndAlso Not form.ContainsKey(name) Then form(name) = value.ToString
        Return form
    End Function

    Private Function FormValue(ByVal form As Dictionary(Of String, String), ByVal key As String) As String
        If form.ContainsKey(key) Then Return form(key)
        Return ""
    End Function

    ' As modTools.GenerateHash: Base64 of the MD5 of the UTF-8 bytes.
    Private Function GenerateHash(ByVal text As String) As String
        Using md5 As MD5 = MD5.Create()
            Return Convert.ToBase64String(md5.ComputeHash(Utf8.GetBytes(text)))
        End Using
    End Function

    Private Function GetAccount(ByVal email As String) As Account
        Dim acct As Account = Nothing
        If Not mAccounts.TryGetValue(email, acct) Then
            acct = New Account
            acct.Email = email
            mAccounts(email) = acct
        End If
        Return acct
    End Function

    Private Sub LoadAccounts(ByVal fileName As String)
        Dim chan As Channel = Nothing
        For Each line As String In File.ReadAllLines(fileName, Utf8)
            If line.Trim = "" OrElse line.TrimStart.StartsWith("#") Then Continue For
            Dim f() As String = line.Split(ControlChars.Tab)
            If f(0) = "account" AndAlso f.Length >= 3 Then
                Dim acct As Account = GetAccount(f(1))
                acct.Hash = If(f(2).StartsWith("md5:"), f(2).Substring(4), GenerateHash(f(2)))
            ElseIf f(0) = "channel" AndAlso f.Length >= 4 Then
                chan = New Channel With {.ID = f(1), .Name = f(2), .Token = f(3), .Banner = If(f.Length > 4, f(4), "")}
                mChannels.Add(chan)
            ElseIf f(0) = "item" AndAlso f.Length >= 3 AndAlso chan IsNot Nothing Then
                chan.Items.Add(New String() {If(f(1).StartsWith("\"), f(1), "\" & f(1)), f(2)})
            Else
                Console.Error.WriteLine("accounts file: line not understood: " & line)
            End If
        Next
    End Sub

    ' Data file: "account TAB e-mail TAB revision", then that account's bookmarks as
    ' "bookmark TAB path TAB URL", path and URL URL-encoded so that no TAB or line end gets in.
    Private Sub LoadData()
        If Not File.Exists(mDataFile) Then Return
        Dim acct As Account = Nothing
        For Each line As String In File.ReadAllLines(mDataFile, Utf8)
            Dim f() As String = line.Split(ControlChars.Tab)
            If f(0) = "account" AndAlso f.Length >= 3 Then
                acct = GetAccount(f(1))
                acct.Revision = CLng(f(2))
            ElseIf f(0) = "bookmark" AndAlso f.Length >= 3 AndAlso acct IsNot Nothing Then
                Dim bmPath As String = HttpUtility.UrlDecode(f(1), Utf8), bmUrl As String = HttpUtility.UrlDecode(f(2), Utf8)
                If Not acct.Bookmarks.Contains(bmPath & vbTab & bmUrl) Then acct.Bookmarks.Add(bmPath & vbTab & bmUrl, New String() {bmPath, bmUrl})
            End If
        Next
    End Sub

    Private Sub SaveData()
        Dim sb As New StringBuilder
        For Each acct As Account In mAccounts.Values
            sb.Append("account" & vbTab & acct.Email & vbTab & acct.Revision.ToString & vbLf)
            For Each entry As DictionaryEntry In acct.Bookmarks
                Dim bm() As String = CType(entry.Value, String())
                sb.Append("bookmark" & vbTab & HttpUtility.UrlEncode(bm(0), Utf8) & vbTab & HttpUtility.UrlEncode(bm(1), Utf8) & vbLf)
            Next
        Next
        Dim temp As String = mDataFile & ".tmp"
        File.WriteAllText(temp, sb.ToString, Utf8)
        If File.Exists(mDataFile) Then File.Delete(mDataFile)
        File.Move(temp, mDataFile)
    End Sub

End Module
