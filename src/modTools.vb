Imports System.Security.Cryptography
Imports Microsoft.Win32
Imports System.Text
Imports System.Reflection

Module modTools
    ''' <summary>
    ''' Launches the program named by GetDefaultBrowser with the trimmed DocName as its command-line
    ''' argument. The HKLM HTTP shell key only decides whether anything is launched at all. The
    ''' Boolean result is never assigned, so callers always get False. Failures reach the caller
    ''' only as rethrown exceptions.
    ''' </summary>
    Friend Function OpenDocument(ByVal DocName As String) As Boolean

        Dim proc As New Process
        Dim psi As New ProcessStartInfo

        Dim regKey As RegistryKey
        Dim strDefault As String

        'Pass it the registry key for HTTP shell
        regKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Classes\HTTP\shell\open", False)
        Try
            ' When the HTTP shell key is absent the method does nothing and returns. The "command"
            ' value read below is only tested for being non-empty, and its text is never used. If
            ' the value is missing, the "iexplore.exe" default passes that test.
            If Not regKey Is Nothing Then
                strDefault = regKey.GetValue("command", "iexplore.exe")
                If strDefault <> "" Then

                    psi.CreateNoWindow = True
                    psi.UseShellExecute = True
                    ' An empty string from GetDefaultBrowser leaves Process.Start without a file
                    ' name. Start then throws, and the Catch below rethrows that exception.
                    psi.FileName = GetDefaultBrowser()
                    psi.Arguments = Trim(DocName)
                    proc.StartInfo = psi
                    proc.Start()
                End If
            End If
        Catch ex As Exception
            ' Rethrowing with Throw ex passes every launch failure (missing file, access denied)
            ' straight to the caller.
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Starts explorer.exe with the trimmed DocName as its argument, so explorer opens that path.
    ''' As in OpenDocument, the Boolean result is never set and is always False. Errors are
    ''' rethrown.
    ''' </summary>
    Public Function OpenFolder(ByVal DocName As String) As Boolean

        Dim proc As New Process
        Dim psi As New ProcessStartInfo

        Try
            psi.CreateNoWindow = True
            psi.UseShellExecute = True
            psi.FileName = "explorer.exe"

            psi.Arguments = Trim(DocName)
            proc.StartInfo = psi
            proc.Start()
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Finds the executable path of the registered HTTP handler and records its kind in the global
    ''' gintDefaultBrowser as a side effect. It returns that path in lower case, or "" when no
    ''' association is found or any step throws. Initialization calls it only for the side effect,
    ''' and OpenDocument uses the returned path.
    ''' </summary>
    Friend Function GetDefaultBrowser() As String
        Try
            Dim reg As RegistryKey
            ' The path string starts with a hive name but is opened under Registry.LocalMachine.
            ' When this lookup yields Nothing, the classes-root open command key below is used
            ' instead.
            reg = Registry.LocalMachine.OpenSubKey("HKEY_CURRENT_USER\Software\Microsoft\Windows\Shell\Associations\UrlAssociations\http", False)
            If reg Is Nothing Then
                reg = Registry.ClassesRoot.OpenSubKey("HTTP\shell\open\command", False)
                If reg Is Nothing Then
                    ' With neither key present, gintDefaultBrowser still gets a value (IE) before
                    ' the empty result is returned, so callers can rely on the global being set.
                    gintDefaultBrowser = BrowserType.IE
                    Return ""
                End If
            End If
            Dim defaultbrowser As String
            ' A missing default value makes GetValue return Nothing, and ToLower then throws. The
            ' Catch turns that into "". Quotes are stripped so that the suffix tests below see a
            ' bare path.
            defaultbrowser = reg.GetValue("").ToLower().Replace("""", "")
            ' Command lines with trailing arguments are cut just after the last ".exe". For
            ' example, "c:\apps\browser.exe -url %1" becomes "c:\apps\browser.exe", because
            ' LastIndexOf finds ".exe" at index 15 and adding 4 keeps 19 characters.
            If Not defaultbrowser.EndsWith("exe") Then
                defaultbrowser = defaultbrowser.Substring(0, defaultbrowser.LastIndexOf(".exe") + 4)
            End If

            If Not defaultbrowser Is Nothing Then
                If defaultbrowser <> "" Then

                    ' Classification works only by file-name suffix on the lower-cased path. Any
                    ' executable not listed, and an empty path, both map to BrowserType.IE.
                    If defaultbrowser.EndsWith("firefox.exe") Then
                        gintDefaultBrowser = BrowserType.Firefox
                    ElseIf defaultbrowser.EndsWith("iexplore.exe") Then
                        gintDefaultBrowser = BrowserType.IE
                    ElseIf defaultbrowser.EndsWith("seamon~1.exe") Then
                        gintDefaultBrowser = BrowserType.Mozilla
                    ElseIf defaultbrowser.EndsWith("netscape.exe") Then
                        gintDefaultBrowser = BrowserType.Netscape
                    ElseIf defaultbrowser.EndsWith("opera.exe") Then
                        gintDefaultBrowser = BrowserType.Opera
                    Else
                        gintDefaultBrowser = BrowserType.IE
                    End If
                Else
                    gintDefaultBrowser = BrowserType.IE
                End If
            Else
                gintDefaultBrowser = BrowserType.IE
            End If

            If Not defaultbrowser Is Nothing Then
                Return defaultbrowser
            End If

            Return ""
        Catch ex As Exception
            ' Any failure while reading or trimming returns "". In that case gintDefaultBrowser
            ' keeps whatever value it had before the call.
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Repeats GetDefaultBrowser's lookup and suffix classification, but returns the resulting
    ''' BrowserType as an Integer. It returns -1 when the lookup throws.
    ''' </summary>
    Friend Function GetDefaultBrowserType() As Integer
        Try
            Dim reg As RegistryKey
            reg = Registry.LocalMachine.OpenSubKey("HKEY_CURRENT_USER\Software\Microsoft\Windows\Shell\Associations\UrlAssociations\http", False)
            If reg Is Nothing Then
                reg = Registry.ClassesRoot.OpenSubKey("HTTP\shell\open\command", False)
                If reg Is Nothing Then
                    gintDefaultBrowser = BrowserType.IE
                    ' An empty string cannot be converted to this Integer result. This path
                    ' therefore ends in the Catch below and yields -1, after gintDefaultBrowser
                    ' has already been set to IE.
                    Return ""
                End If
            End If
            Dim defaultbrowser As String
            defaultbrowser = reg.GetValue("").ToLower().Replace("""", "")
            If Not defaultbrowser.EndsWith("exe") Then
                defaultbrowser = defaultbrowser.Substring(0, defaultbrowser.LastIndexOf(".exe") + 4)
            End If

            If Not defaultbrowser Is Nothing Then
                If defaultbrowser <> "" Then

                    If defaultbrowser.EndsWith("firefox.exe") Then
                        gintDefaultBrowser = BrowserType.Firefox
                    ElseIf defaultbrowser.EndsWith("iexplore.exe") Then
                        gintDefaultBrowser = BrowserType.IE
                    ElseIf defaultbrowser.EndsWith("seamon~1.exe") Then
                        gintDefaultBrowser = BrowserType.Mozilla
                    ElseIf defaultbrowser.EndsWith("netscape.exe") Then
                        gintDefaultBrowser = BrowserType.Netscape
                    ElseIf defaultbrowser.EndsWith("opera.exe") Then
                        gintDefaultBrowser = BrowserType.Opera
                    Else
                        gintDefaultBrowser = BrowserType.IE
                    End If
                Else
                    gintDefaultBrowser = BrowserType.IE
                End If
            Else
                gintDefaultBrowser = BrowserType.IE
            End If

            If Not defaultbrowser Is Nothing Then
                ' The result equals the global just assigned, so the return value and
                ' gintDefaultBrowser always agree on the success path.
                Return gintDefaultBrowser
            End If

            Return -1
        Catch ex As Exception
            Return -1
        End Try
    End Function

    Friend Sub Initialization()
        ' Every step below shares one Try. An exception anywhere silently skips all later steps,
        ' including the subscription check and the browser setup at the end. An example is a
        ' non-numeric AutoHideDelay failing its Integer conversion.
        Try
            ' The stored subscription is blanked on every start, before anything else reads it.
            SetRegistryKey("Subscription", "")

            ' A blank Language value is filled from the current culture and saved, so later starts
            ' reuse the saved culture even if the system culture changes.
            If String.Compare(CStr(GetRegistryKey("Language")), "") = 0 Then
                SetUICulture(Globalization.CultureInfo.CurrentCulture.Name)
                SetRegistryKey("Language", Globalization.CultureInfo.CurrentCulture.Name)
            Else
                SetUICulture(CStr(GetRegistryKey("Language")))
            End If

            If String.Compare(GetHelpLocation(), "") = 0 Then
                ' The default help location sits under the process's current directory. For
                ' example, "C:\App" becomes "C:\App\help\default.htm". AddTrailing keeps the
                ' backslash from being doubled when the directory already ends in one.
                SetRegistryKey("HelpURL", AddTrailing(Environment.CurrentDirectory, "\"c) & "help\default.htm")
            End If

            ' A serial number is generated only once. After that, the stored SN value is reused on
            ' every start.
            If String.IsNullOrEmpty(GetSerialNumber()) Then
                SetSerialNumber()
            End If


            ' Each setting below is seeded only when GetRegistryKey returns "", meaning missing or
            ' empty. Values the user has changed are never overwritten. All defaults are stored as
            ' strings.
            If String.Compare(CStr(GetRegistryKey("ErrorLog")), "") = 0 Then
                SetRegistryKey("ErrorLog", "True")
            End If

            If String.Compare(CStr(GetRegistryKey("EnableSSL")), "") = 0 Then
                SetRegistryKey("EnableSSL", "False")
            End If

            If String.Compare(CStr(GetRegistryKey("ProxyEnable")), "") = 0 Then
                SetRegistryKey("ProxyEnable", 0)
            End If

            If String.Compare(CStr(GetRegistryKey("IdleTime")), "") = 0 Then
                SetRegistryKey("IdleTime", "3600000")
            End If

            If String.Compare(CStr(GetRegistryKey("RetryTime")), "") = 0 Then
                SetRegistryKey("RetryTime", "120000")
            End If

            If String.Compare(CStr(GetRegistryKey("SyncTime")), "") = 0 Then
                SetRegistryKey("SyncTime", "10000")
            End If

            If String.Compare(CStr(GetRegistryKey("ReadWriteXBELFiles")), "") = 0 Then
                SetRegistryKey("ReadWriteXBELFiles", "False")
            End If

            ' The stored text "True" or "False" is converted to Boolean. Any other text throws and
            ' ends the initialization run.
            gblnWriteXBELControlFile = CType(GetRegistryKey("ReadWriteXBELFiles"), Boolean)

            If String.Compare(CStr(GetRegistryKey("SendErrorReports")), "") = 0 Then
                SetRegistryKey("SendErrorReports", "True")
            End If

            Dim strAutoHideDelay As String
            ' AutoHideDelay is kept in seconds and converted to milliseconds. For example, "45"
            ' becomes 45000, and a missing value falls back to 60000.
            strAutoHideDelay = CType(GetRegistryKey("AutoHideDelay"), String)
            If Not (String.Compare(strAutoHideDelay, "") = 0) Then
                gintAutoHideDelay = CType(strAutoHideDelay, Integer) * 1000
            Else
                gintAutoHideDelay = 60000 'default to 60 seconds
            End If

            ' Without a valid subscription, SSL is forced off (stored as the text "False") and the
            ' license is cleared on every start.
            If Not SubscriptionValid() Then
                SetRegistryKey("EnableSSL", False)
                SetRegistryKey("License", "")
            End If

            ' Browser flags must be set up before the default browser is detected. Both calls
            ' update globals, and GetDefaultBrowser's returned path is ignored here.
            SetupBrowserFlags()
            GetDefaultBrowser()
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Refreshes the per-browser sync globals from the stored "Sync&lt;name&gt;" flags.
    ''' garrSyncBrowser receives one Boolean per browser. gintSelectedBrowsers receives a bit mask
    ''' of the enabled browsers: IE 1, Firefox 2, Netscape 4, Mozilla 8, Opera 16. For example, IE
    ''' plus Opera gives 17. Errors are swallowed.
    ''' </summary>
    Friend Sub SetupBrowserFlags()
        Try
            ' Runs first so that any browser with no detected version is stored as "False" before
            ' its flag is read. An uninstalled browser therefore always reads as Unchecked.
            VerifyBrowserInstalled()

            ' The mask is rebuilt from zero on every call. Entries of garrSyncBrowser are only
            ' overwritten, never cleared first.
            gintSelectedBrowsers = 0

            ' A flag never set yet (Indeterminate) gets a default stored instead: checked for IE,
            ' unchecked for the others. The array and mask are not updated for that browser on
            ' this call, so the default only takes effect on the next call.
            If GetBrowserFlag(BrowserType.IE) = CheckState.Indeterminate Then
                SetBrowserFlag(BrowserType.IE, CheckState.Checked)
            Else
                ' The CheckState is cast to Boolean, so Unchecked (0) gives False and Checked
                ' gives True. Indeterminate never reaches this line.
                garrSyncBrowser(BrowserType.IE) = CType(GetBrowserFlag(BrowserType.IE), Boolean)
                If garrSyncBrowser(BrowserType.IE) = True Then gintSelectedBrowsers = gintSelectedBrowsers Or 1
            End If

            If GetBrowserFlag(BrowserType.Opera) = CheckState.Indeterminate Then
                SetBrowserFlag(BrowserType.Opera, CheckState.Unchecked)
            Else
                garrSyncBrowser(BrowserType.Opera) = CType(GetBrowserFlag(BrowserType.Opera), Boolean)
                If garrSyncBrowser(BrowserType.Opera) = True Then gintSelectedBrowsers = gintSelectedBrowsers Or 16
            End If

            If GetBrowserFlag(BrowserType.Netscape) = CheckState.Indeterminate Then
                SetBrowserFlag(BrowserType.Netscape, CheckState.Unchecked)
            Else
                garrSyncBrowser(BrowserType.Netscape) = CType(GetBrowserFlag(BrowserType.Netscape), Boolean)
                If garrSyncBrowser(BrowserType.Netscape) = True Then gintSelectedBrowsers = gintSelectedBrowsers Or 4
            End If

            If GetBrowserFlag(BrowserType.Firefox) = CheckState.Indeterminate Then
                SetBrowserFlag(BrowserType.Firefox, CheckState.Unchecked)
            Else
                garrSyncBrowser(BrowserType.Firefox) = CType(GetBrowserFlag(BrowserType.Firefox), Boolean)
                If garrSyncBrowser(BrowserType.Firefox) = True Then gintSelectedBrowsers = gintSelectedBrowsers Or 2
            End If

            If GetBrowserFlag(BrowserType.Mozilla) = CheckState.Indeterminate Then
                SetBrowserFlag(BrowserType.Mozilla, CheckState.Unchecked)
            Else
                garrSyncBrowser(BrowserType.Mozilla) = CType(GetBrowserFlag(BrowserType.Mozilla), Boolean)
                If garrSyncBrowser(BrowserType.Mozilla) = True Then gintSelectedBrowsers = gintSelectedBrowsers Or 8
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Probes each browser's installed version. A browser with no version has its sync flag turned
    ''' off. A found browser has its bookmark or favorites location saved under "&lt;name&gt;Dir",
    ''' taken from that browser's object. Exceptions stop the remaining probes silently.
    ''' </summary>
    Private Sub VerifyBrowserInstalled()
        Try
            Dim strBrowserVersion As String
            strBrowserVersion = GetBrowserVersionString(BrowserType.IE)
            ' GetBrowserVersionString returns "" rather than Nothing on every path, so testing
            ' Length here is enough.
            If strBrowserVersion.Length <= 0 Then
                SetRegistryKey("SyncIE", "False")
            Else
                SetRegistryKey("IEDir", mobIEBrowser.BookmarksFilePath())
            End If

            strBrowserVersion = GetBrowserVersionString(BrowserType.Opera)
            If strBrowserVersion.Length <= 0 Then
                SetRegistryKey("SyncOpera", "False")
            Else
                SetRegistryKey("OperaDir", mobOPBrowser.GetOPFavoritesDir())
            End If

            strBrowserVersion = GetBrowserVersionString(BrowserType.Firefox)
            If strBrowserVersion.Length <= 0 Then
                SetRegistryKey("SyncFirefox", "False")
            Else
                SetRegistryKey("FirefoxDir", mobFFBrowser.GetFFFavoritesDir())
            End If

            strBrowserVersion = GetBrowserVersionString(BrowserType.Mozilla)
            If strBrowserVersion.Length <= 0 Then
                SetRegistryKey("SyncMozilla", "False")
            Else
                SetRegistryKey("MozillaDir", mobMZBrowser.GetMZFavoritesDir())
            End If

            strBrowserVersion = GetBrowserVersionString(BrowserType.Netscape)
            If strBrowserVersion.Length <= 0 Then
                SetRegistryKey("SyncNetscape", "False")
            Else
                SetRegistryKey("NetscapeDir", mobNSBrowser.GetNSFavoritesDir())
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Reports whether more than one browser is selected for sync. It refreshes the flags first, so
    ''' the stored settings decide. With two or more selected it returns True. With one or none it
    ''' shows a message and returns False, so the last remaining browser cannot be dropped.
    ''' </summary>
    Friend Function CanBrowserBeShutdown() As Boolean
        Dim i As Integer = Nothing
        Dim j As Integer = Nothing
        j = 0
        ' Refreshing first ensures the count reflects the registry, not stale array entries.
        SetupBrowserFlags()
        For i = 0 To UBound(garrSyncBrowser)
            If garrSyncBrowser(i) = True Then
                j = j + 1
            End If
        Next
        ' The check is strictly greater than 1. For example, j = 1 leads to the error message even
        ' though one browser is still selected.
        If j > 1 Then
            Return True
        Else
            MsgBox(My.Resources.Language.YouMustSelectALeastOneBrowser, MsgBoxStyle.OkOnly, "Browser Select Error")
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns the lowest-indexed browser that is selected for sync after the flags are refreshed.
    ''' The BrowserType enum order decides which browser wins.
    ''' </summary>
    Friend Function GetFirstSelectedBrowser() As BrowserType
        Dim i As Integer = Nothing

        SetupBrowserFlags()
        For i = 0 To UBound(garrSyncBrowser)
            If garrSyncBrowser(i) = True Then
                Return CType(i, BrowserType)
            End If
        Next

        ' With no browser selected, -1 is returned as a BrowserType value, so callers must check
        ' for it before using the result as an array index.
        Return -1
    End Function

    ''' <summary>
    ''' Starts or stops each browser's bookmark watcher according to its stored sync flag, working
    ''' through the browsers in a fixed order and updating gstrStatus for progress display. A
    ''' successful watch marks that browser as both synced and current. A failed watch is only
    ''' logged. Other exceptions are rethrown and stop the remaining browsers.
    ''' </summary>
    Friend Sub SetupFileWatchers()
        Try
            ' This reads the registry through GetBrowserFlag, not garrSyncBrowser. Only a stored
            ' "True" starts a watcher, and Indeterminate is treated like Unchecked.
            If GetBrowserFlag(BrowserType.IE) = CheckState.Checked Then
                gstrStatus = "Setting up IE favorites monitoring"
                If Not mobIEBrowser.CreateWatch() Then
                    LogIT("Unable to create IE Watcher", EventLogEntryType.Error)
                Else
                    garrSyncBrowser(BrowserType.IE) = True
                    garrIsBrowserCurrent(BrowserType.IE) = True
                End If
            Else
                ' Clearing FolderToMonitor before StopWatch leaves the watcher with no target,
                ' even if a later step restarts it.
                mobIEBrowser.objIEWatcher.FolderToMonitor = ""
                mobIEBrowser.objIEWatcher.StopWatch()
            End If

            If GetBrowserFlag(BrowserType.Firefox) = CheckState.Checked Then
                gstrStatus = "Setting up Firefox bookmarks monitoring"
                If Not mobFFBrowser.CreateWatch() Then
                    LogIT("Unable to create Firefox Watcher", EventLogEntryType.Error)
                Else
                    ' Only the Firefox branch flushes internal files after its watch is created,
                    ' and it does so before the browser is marked as current.
                    mobFFBrowser.FlushInternalFiles()
                    garrSyncBrowser(BrowserType.Firefox) = True
                    garrIsBrowserCurrent(BrowserType.Firefox) = True
                End If
            Else
                mobFFBrowser.objFFWatcher.FolderToMonitor = ""
                mobFFBrowser.objFFWatcher.StopWatch()
            End If

            If GetBrowserFlag(BrowserType.Netscape) = CheckState.Checked Then
                gstrStatus = "Setting up Netscape bookmarks monitoring"
                If Not mobNSBrowser.CreateWatch() Then
                    LogIT("Unable to create Netscape Watcher", EventLogEntryType.Error)
                Else
                    garrSyncBrowser(BrowserType.Netscape) = True
                    garrIsBrowserCurrent(BrowserType.Netscape) = True
                End If
            Else
                mobNSBrowser.objNSWatcher.FolderToMonitor = ""
                mobNSBrowser.objNSWatcher.StopWatch()
            End If

            If GetBrowserFlag(BrowserType.Mozilla) = CheckState.Checked Then
                gstrStatus = "Setting up Mozilla bookmarks monitoring"
                If Not mobMZBrowser.CreateWatch() Then
                    LogIT("Unable to create Mozilla Watcher", EventLogEntryType.Error)
                Else
                    garrSyncBrowser(BrowserType.Mozilla) = True
                    garrIsBrowserCurrent(BrowserType.Mozilla) = True
                End If
            Else
                mobMZBrowser.objMZWatcher.FolderToMonitor = ""
                mobMZBrowser.objMZWatcher.StopWatch()
            End If

            If GetBrowserFlag(BrowserType.Opera) = CheckState.Checked Then
                gstrStatus = "Setting up Opera bookmarks monitoring"
                If Not mobOPBrowser.CreateWatch() Then
                    LogIT("Unable to create Opera Watcher", EventLogEntryType.Error)
                Else
                    garrSyncBrowser(BrowserType.Opera) = True
                    garrIsBrowserCurrent(BrowserType.Opera) = True
                End If
            Else
                mobOPBrowser.objOPWatcher.FolderToMonitor = ""
                mobOPBrowser.objOPWatcher.StopWatch()
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Hashes the UTF-8 bytes of the text with MD5 and returns them as Base64. The 16 hash bytes
    ''' always give a 24-character string ending in "==". The same input therefore always yields the
    ''' same string, which is usable for comparisons.
    ''' </summary>
    Friend Function GenerateHash(ByVal SourceText As String) As String
        'Create a UTF8Encoding object to ensure we support international characters
        Dim ue As New System.Text.UTF8Encoding()
        Dim ByteSourceText() As Byte = ue.GetBytes(SourceText)

        'Instantiate an MD5 Provider object
        Dim md5 As New MD5CryptoServiceProvider()

        'Compute the hash value from the source
        Dim ByteHash() As Byte = md5.ComputeHash(ByteSourceText)

        'And convert it to String format for return
        Return System.Convert.ToBase64String(ByteHash)
    End Function

    ''' <summary>
    ''' Creates a new BMSEncrypt for each call and returns its result unchanged. Exceptions are
    ''' rethrown to the caller.
    ''' </summary>
    Friend Function Encrypt(ByVal SourceText As String) As Array
        Try
            Dim crypto As BMSEncrypt = New BMSEncrypt
            Encrypt = crypto.Encrypt(SourceText)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' The counterpart of Encrypt: it takes the byte array Encrypt produced and returns the
    ''' decrypted text from a fresh BMSEncrypt instance.
    ''' </summary>
    Friend Function Decrypt(ByVal SourceText As Byte()) As String
        Try
            Dim crypto As BMSEncrypt = New BMSEncrypt
            Decrypt = crypto.Decrypt(SourceText)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reports whether both a last email and a last MD5 value are stored. As a side effect it
    ''' enables gblnDebug when the "Debug" value is "True".
    ''' </summary>
    Friend Function CheckCredentials() As Boolean
        Dim reg, regSN As RegistryKey, strLastMD5, strLastEmail As String


        ' The settings key is opened writable and created if missing. This open-or-create pattern
        ' recurs throughout the module, so reads below never operate on a Nothing key.
        reg = Registry.CurrentUser.OpenSubKey("Software\NorvoVik\PriveTro", True)
        If (reg Is Nothing) Then
            reg = Registry.CurrentUser.CreateSubKey("Software\NorvoVik\PriveTro")
        End If

        strLastMD5 = CType(reg.GetValue("LastMD5"), String)
        strLastEmail = CType(reg.GetValue("LastEmail"), String)

        ' Debug can only be switched on here. A value other than "True" leaves gblnDebug unchanged
        ' rather than resetting it.
        If Not (reg.GetValue("Debug") Is Nothing) Then
            If (reg.GetValue("Debug") = "True") Then gblnDebug = True
        End If

        ' Comparing a string with Nothing in VB also matches "". An empty stored value therefore
        ' counts as missing, just like an absent one.
        If (strLastMD5 = Nothing Or strLastEmail = Nothing) Then Return False

        Return True


    End Function

    ''' <summary>
    ''' Returns the stored "Root" value with a trailing "/". A missing value comes back as "/"
    ''' alone, because Right and the concatenation both treat Nothing as an empty string.
    ''' </summary>
    Friend Function GetRoot() As String
        Dim reg, regSN As RegistryKey

        reg = Registry.CurrentUser.OpenSubKey("Software\NorvoVik\PriveTro", True)
        If (reg Is Nothing) Then
            reg = Registry.CurrentUser.CreateSubKey("Software\NorvoVik\PriveTro")
        End If

        Return AddTrailing(CType(reg.GetValue("Root"), String), "/"c)

    End Function

    Friend Function GetServerURI() As String
        Dim reg, regSN As RegistryKey, strUSN As String

        reg = Registry.CurrentUser.OpenSubKey("Software\NorvoVik\PriveTro", True)
        If (reg Is Nothing) Then
            reg = Registry.CurrentUser.CreateSubKey("Software\NorvoVik\PriveTro")
        End If
        ' Replace https with http (if necessary)
        strUSN = Replace(CType(reg.GetValue("Root"), String), "https:", "http:")
        If Not strUSN Is Nothing Then
            Return AddTrailing(strUSN, "/"c)
        Else
            Return "http://www.norvovik.com/"
        End If

    End Function

    ''' <summary>
    ''' Stores the server root exactly as given, with no trailing-slash normalisation. GetRoot and
    ''' GetServerURI add the slash when reading.
    ''' </summary>
    Friend Function SetRoot(ByVal Server As String) As Boolean


        Dim reg, regSN As RegistryKey, strSN As String


        Try
            reg = Registry.CurrentUser.OpenSubKey("Software\NorvoVik\PriveTro", True)
            If (reg Is Nothing) Then
                reg = Registry.CurrentUser.CreateSubKey("Software\NorvoVik\PriveTro")
            End If
            reg.SetValue("Root", Server)
            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the stored "SN" value, or Nothing when none exists. Initialization relies on that
    ''' Nothing to decide whether SetSerialNumber must run.
    ''' </summary>
    Friend Function GetSerialNumber() As String
        Dim reg, regSN As RegistryKey, intUSN As String, strUSN As String

        reg = Registry.CurrentUser.OpenSubKey("Software\NorvoVik\PriveTro", True)
        If (reg Is Nothing) Then
            reg = Registry.CurrentUser.CreateSubKey("Software\NorvoVik\PriveTro")
        End If
        strUSN = CType(reg.GetValue("SN"), String)
        Return strUSN

    End Function

    ''' <summary>
    ''' Generates a new random key with GetUniqueKey and stores it as "SN", replacing any earlier
    ''' value. Registry errors are rethrown.
    ''' </summary>
    Friend Function SetSerialNumber() As Boolean

        Dim reg, regSN As RegistryKey, intSN As String, strSN As String

        strSN = GetUniqueKey()
        intSN = strSN
        Try
            reg = Registry.CurrentUser.OpenSubKey("Software\NorvoVik\PriveTro", True)
            If (reg Is Nothing) Then
                reg = Registry.CurrentUser.CreateSubKey("Software\NorvoVik\PriveTro")
            End If
            reg.SetValue("SN", intSN)
            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Appends ochar only when it is not already the last character. For example, "abc" becomes
    ''' "abc/" while "abc/" is returned unchanged. The function never adds a second copy.
    ''' </summary>
    Friend Function AddTrailing(ByVal ostring As String, ByVal ochar As Char) As String

        If (Not Microsoft.VisualBasic.Right(ostring, 1) = ochar) Then
            ostring = ostring + ochar
        End If
        Return ostring
    End Function

    ''' <summary>
    ''' Prepends ochar only when it is not already the first character, so "x" becomes "/x" and "/x"
    ''' stays "/x".
    ''' </summary>
    Friend Function AddLeading(ByVal ostring As String, ByVal ochar As Char) As String
        If (Not Microsoft.VisualBasic.Left(ostring, 1) = ochar) Then
            ostring = ochar + ostring
        End If
        Return ostring
    End Function

    ''' <summary>
    ''' Removes at most one leading ochar. For example, "//a" becomes "/a". A Nothing input is
    ''' returned as Nothing.
    ''' </summary>
    Friend Function DeleteLeading(ByVal ostring As String, ByVal ochar As Char) As String
        If Microsoft.VisualBasic.Left(ostring, 1) = ochar Then
            ostring = Mid(ostring, 2)
        End If
        Return ostring
    End Function

    ''' <summary>
    ''' Removes at most one trailing ochar by keeping Length - 1 characters. For example, "a\\"
    ''' becomes "a\".
    ''' </summary>
    Friend Function DeleteTrailing(ByVal ostring As String, ByVal ochar As Char) As String
        If Microsoft.VisualBasic.Right(ostring, 1) = ochar Then
            ostring = Left(ostring, ostring.Length - 1)
        End If
        Return ostring
    End Function

    ''' <summary>
    ''' Strips a single surrounding double quote from each end independently. An unbalanced string
    ''' such as "abc (quote at the start only) loses just that one quote.
    ''' </summary>
    Friend Function RemoveQuotes(ByVal ostring As String) As String
        ostring = DeleteLeading(ostring, ControlChars.Quote)
        ostring = DeleteTrailing(ostring, ControlChars.Quote)
        Return ostring
    End Function

    ''' <summary>
    ''' Strips one backslash from each end. For example, "\dir\sub\" becomes "dir\sub".
    ''' </summary>
    Friend Function RemoveBackSlashes(ByVal ostring As String) As String
        ostring = DeleteLeading(ostring, "\"c)
        ostring = DeleteTrailing(ostring, "\"c)
        Return ostring
    End Function

    ''' <summary>
    ''' Returns the stored "LastEmail" value, or Nothing when none is stored.
    ''' </summary>
    Friend Function GetLastEmail() As String
        Dim reg, regSN As RegistryKey, intUSN As String, strUSN As String

        reg = Registry.CurrentUser.OpenSubKey("Software\NorvoVik\PriveTro", True)
        If (reg Is Nothing) Then
            reg = Registry.CurrentUser.CreateSubKey("Software\NorvoVik\PriveTro")
        End If
        strUSN = CType(reg.GetValue("LastEmail"), String)
        Return strUSN

    End Function

    ''' <summary>
    ''' Unlike the neighbouring getters, this one maps a missing value to "". Initialization blanks
    ''' this value on every start.
    ''' </summary>
    Friend Function GetSubscription() As String
        Dim reg, regSN As RegistryKey, intUSN As String, strUSN As String

        reg = Registry.CurrentUser.OpenSubKey("Software\NorvoVik\PriveTro", True)
        If (reg Is Nothing) Then
            reg = Registry.CurrentUser.CreateSubKey("Software\NorvoVik\PriveTro")
        End If
        strUSN = CType(reg.GetValue("Subscription"), String)
        If Not (strUSN Is Nothing) Then
            Return strUSN
        Else
            Return ""
        End If

    End Function

    ''' <summary>
    ''' Treats only a stored "Validated" value of 1 as valid. A missing value converts to 0 and
    ''' gives False. A value that cannot convert to Integer throws, and because the Catch is empty,
    ''' the function then returns its default, False.
    ''' </summary>
    Friend Function SubscriptionValid() As Boolean
        Try
            Dim reg, regSN As RegistryKey, intUSN As Integer, strUSN As String

            reg = Registry.CurrentUser.OpenSubKey("Software\NorvoVik\PriveTro", True)
            If (reg Is Nothing) Then
                reg = Registry.CurrentUser.CreateSubKey("Software\NorvoVik\PriveTro")
            End If
            ' A missing value arrives as Nothing, and CType turns it into 0.
            intUSN = CType(reg.GetValue("Validated"), Integer)

            Select Case intUSN
                Case 1
                    Return True
                Case 0
                    Return False
                Case Else
                    Return False
            End Select
        Catch
        End Try
    End Function

    ''' <summary>
    ''' Returns the stored "License" value, or Nothing when it is missing. Initialization clears it
    ''' when the subscription is not valid.
    ''' </summary>
    Friend Function GetLicense() As String
        Dim reg, regSN As RegistryKey, intUSN As String, strUSN As String

        reg = Registry.CurrentUser.OpenSubKey("Software\NorvoVik\PriveTro", True)
        If (reg Is Nothing) Then
            reg = Registry.CurrentUser.CreateSubKey("Software\NorvoVik\PriveTro")
        End If
        strUSN = CType(reg.GetValue("License"), String)
        Return strUSN

    End Function

    ''' <summary>
    ''' Returns the stored "Sequence" value, or -1 when none is set. If reading or converting fails,
    ''' the empty Catch makes the function return 0.
    ''' </summary>
    Friend Function GetSequenceNumber() As Long
        Try
            Dim reg, regSN As RegistryKey, intUSN As Long, strUSN As String

            reg = Registry.CurrentUser.OpenSubKey("Software\NorvoVik\PriveTro", True)
            If (reg Is Nothing) Then
                reg = Registry.CurrentUser.CreateSubKey("Software\NorvoVik\PriveTro")
            End If
            intUSN = CType(reg.GetValue("Sequence"), Long)
            ' For a Long, "= Nothing" means "= 0". A stored 0 therefore reads back as -1, the same
            ' as a missing value.
            If (intUSN = Nothing) Then
                Return -1
            Else
                Return intUSN
            End If

        Catch
        End Try
    End Function

    ''' <summary>
    ''' Stores the sequence number and also updates the in-memory gintSequenceNumber, keeping the
    ''' two in step. The result is True on success and False if an exception is swallowed.
    ''' </summary>
    Friend Function SetSequenceNumber(ByVal Token As Long) As Boolean
        Try
            Dim reg, regSN As RegistryKey, strSN As String

            reg = Registry.CurrentUser.OpenSubKey("Software\NorvoVik\PriveTro", True)
            If (reg Is Nothing) Then
                reg = Registry.CurrentUser.CreateSubKey("Software\NorvoVik\PriveTro")
            End If
            reg.SetValue("Sequence", Token)
            ' The global is updated only after the registry write succeeds. A failed write leaves
            ' both the registry and the global at their old values.
            gintSequenceNumber = Token
            Return True
        Catch
        End Try
    End Function

    ''' <summary>
    ''' Reads a per-subscription number from a separate "Subscriptions" key, using the subscription
    ''' text as the value name. It returns -1 when the value is missing, or when it is 0.
    ''' </summary>
    Friend Function GetSubscriptionToken(ByVal subscription As String) As Long
        Try
            Dim reg, regSN As RegistryKey, intUSN As Long, strUSN As String

            reg = Registry.CurrentUser.OpenSubKey("Software\NorvoVik\Subscriptions", True)
            If (reg Is Nothing) Then
                reg = Registry.CurrentUser.CreateSubKey("Software\NorvoVik\Subscriptions")
            End If
            intUSN = CType(reg.GetValue(subscription), Long)
            ' As in GetSequenceNumber, a Long compared with Nothing matches 0, so 0 is
            ' indistinguishable from missing.
            If (intUSN = Nothing) Then
                Return -1
            Else
                Return intUSN
            End If

        Catch
        End Try
    End Function

    ''' <summary>
    ''' Writes the token under the subscription's own value name. Calling it again with the same
    ''' name overwrites the earlier token.
    ''' </summary>
    Friend Function SetSubscriptionToken(ByVal Subscription As String, ByVal Token As Long) As Boolean
        Try
            Dim reg, regSN As RegistryKey, strSN As String

            reg = Registry.CurrentUser.OpenSubKey("Software\NorvoVik\Subscriptions", True)
            If (reg Is Nothing) Then
                reg = Registry.CurrentUser.CreateSubKey("Software\NorvoVik\Subscriptions")
            End If
            reg.SetValue(Subscription, Token)
            Return True
        Catch
        End Try
    End Function

    ''' <summary>
    ''' Saves the popup text colour by its Color.Name, which GetPopupForeColor turns back into a
    ''' Color through Color.FromName.
    ''' </summary>
    Friend Function SetPopupColor(ByVal Color As System.Drawing.Color) As Boolean
        Dim reg, regSN As RegistryKey, strColor, strSN As String

        strColor = Color.Name
        Try
            reg = Registry.CurrentUser.OpenSubKey("Software\NorvoVik\PriveTro", True)
            If (reg Is Nothing) Then
                reg = Registry.CurrentUser.CreateSubKey("Software\NorvoVik\PriveTro")
            End If

            reg.SetValue("Popup ForeColor", strColor)
            Return True
        Catch
        End Try
    End Function

    ''' <summary>
    ''' Saves the popup font's family name and point size as separate string values. Style and other
    ''' font properties are not stored.
    ''' </summary>
    Friend Function SetPopupFont(ByVal Font As System.Drawing.Font) As Boolean
        Dim reg, regSN As RegistryKey, strSize, strSN, strFont As String

        Dim intSN As Integer
        ' Size is a Single, so its text follows Single.ToString. For example, 8.25 is stored as
        ' "8.25" under a culture that uses "." as its decimal separator.
        strSize = Font.Size.ToString
        strFont = Font.Name
        Try
            reg = Registry.CurrentUser.OpenSubKey("Software\NorvoVik\PriveTro", True)
            If (reg Is Nothing) Then
                reg = Registry.CurrentUser.CreateSubKey("Software\NorvoVik\PriveTro")
            End If
            reg.SetValue("Popup Font", strFont)
            reg.SetValue("Popup Font Size", strSize)
            Return True
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Returns the stored "HelpURL", or "" when none is stored. Initialization relies on that "" to
    ''' decide whether to write a default.
    ''' </summary>
    Friend Function GetHelpLocation() As String
        Try
            Dim reg As RegistryKey, regSN As String
            reg = Registry.CurrentUser.OpenSubKey("Software\NorvoVik\PriveTro", True)
            If (reg Is Nothing) Then
                reg = Registry.CurrentUser.CreateSubKey("Software\NorvoVik\PriveTro")
            End If
            regSN = CType(reg.GetValue("HelpURL"), String)
            If regSN Is Nothing Then Return "" Else Return regSN

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads the stored popup colour name, falling back to "WindowText" when none is stored. If
    ''' anything throws, the empty Catch returns the default Color value.
    ''' </summary>
    Friend Function GetPopupForeColor() As System.Drawing.Color
        Dim reg, regSN As RegistryKey, strSN As String
        strSN = ""

        Try
            reg = Registry.CurrentUser.OpenSubKey("Software\NorvoVik\PriveTro", True)
            If (reg Is Nothing) Then
                reg = Registry.CurrentUser.CreateSubKey("Software\NorvoVik\PriveTro")
            End If
            strSN = CType(reg.GetValue("Popup ForeColor"), String)
            If strSN Is Nothing Then strSN = "WindowText"

            ' FromName resolves known colour names such as "WindowText" or "Red".
            Return Drawing.Color.FromName(strSN)
        Catch

        End Try
    End Function

    ''' <summary>
    ''' Writes a message to the application's own event source and log, creating them on first use.
    ''' Error and Warning messages may also be posted to the server through Server.PostErrorLog.
    ''' Both steps depend on the stored reporting settings.
    ''' </summary>
    Friend Sub LogIT(ByVal strErrMsg As String, ByVal logtype As EventLogEntryType)
        Dim mobLoG As New EventLog
        Try
            ' Creating an event source needs rights the process may lack, and any failure there is
            ' handled by the Catch below.
            If Not EventLog.SourceExists("SyncIT") Then
                ' Create the event source if it does not exist
                EventLog.CreateEventSource("SyncIT", "PriveTro")
            End If
            ' Tell the log object what we want to log to
            mobLoG.Source = "SyncIT"
            ' The local event-log entry is written only when SendErrorReports is "True". With that
            ' setting off, nothing is recorded at all.
            If String.Compare(CType(GetRegistryKey("SendErrorReports"), String), "True") = 0 Then
                mobLoG.WriteEntry(strErrMsg & "  Time:" & TimeOfDay(), logtype)
            End If

            ' Posting to the server requires ErrorLog and SendErrorReports both to be "True", and
            ' the entry type to be Error or Warning. Information entries are never posted.
            If String.Compare(CType(GetRegistryKey("ErrorLog"), String), "True") = 0 AndAlso String.Compare(CType(GetRegistryKey("SendErrorReports"), String), "True") = 0 AndAlso (logtype = EventLogEntryType.Error Or logtype = EventLogEntryType.Warning) Then
                Server.PostErrorLog(logtype.ToString, strErrMsg)
            End If
        Catch ex As Exception
            Dim w32ex As System.ComponentModel.Win32Exception = TryCast(ex, System.ComponentModel.Win32Exception)
            ' A Win32Exception with this specific ErrorCode only shows the log-full message and is
            ' swallowed. Every other exception is shown in full and rethrown to the caller.
            If Not w32ex Is Nothing AndAlso w32ex.ErrorCode = -2147467259 Then
                MsgBox(My.Resources.Language.ApplicationEventLogFull, vbCritical, "Warning!")
            Else
                MsgBox(ex.ToString, vbCritical)
                Throw ex
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Loads an icon from a resource embedded in the running assembly. strName must be the full
    ''' manifest resource name as listed by GetListOfEmbeddedResources. An unknown name yields no
    ''' stream, and the Icon constructor then fails.
    ''' </summary>
    Public Function GetEmbeddedIcon(ByVal strName As String) As System.Drawing.Icon
        Dim mobAsm As [Assembly] = [Assembly].GetExecutingAssembly()
        Return (New System.Drawing.Icon(mobAsm.GetManifestResourceStream(strName)))
    End Function

    ''' <summary>
    ''' Same lookup as GetEmbeddedIcon, but decodes the stream with Image.FromStream, so any image
    ''' format that GDI+ reads is accepted.
    ''' </summary>
    Public Function GetEmbeddedImage(ByVal strName As String) As System.Drawing.Image
        Dim mobAsm As [Assembly] = [Assembly].GetExecutingAssembly()
        Return (System.Drawing.Image.FromStream(mobAsm.GetManifestResourceStream(strName)))
    End Function

    ''' <summary>
    ''' Lists the full manifest names that GetEmbeddedIcon and GetEmbeddedImage expect.
    ''' </summary>
    Public Function GetListOfEmbeddedResources() As Array
        Dim mobAsm As [Assembly] = [Assembly].GetExecutingAssembly()
        Return mobAsm.GetManifestResourceNames()
    End Function

    ''' <summary>
    ''' Returns the number of bookmarks held for the given set. Only MasterSet, IE and Firefox have
    ''' their own collections, and any other value not listed returns 0.
    ''' </summary>
    Friend Function BookmarkCount(ByVal CountType As BrowserType) As Integer
        Dim mintValueCount As Integer
        Try
            If CountType = BrowserType.MasterSet Then mintValueCount = mobBookmarks.Count
            If CountType = BrowserType.IE Then mintValueCount = mobIEBrowser.Bookmarks.Count
            If CountType = BrowserType.Firefox Then mintValueCount = mobFFBrowser.Bookmarks.Count
            ' Mozilla, Netscape and Opera report the master collection's count, not a
            ' browser-specific one.
            If CountType = BrowserType.Mozilla Then mintValueCount = mobBookmarks.Count
            If CountType = BrowserType.Netscape Then mintValueCount = mobBookmarks.Count
            If CountType = BrowserType.Opera Then mintValueCount = mobBookmarks.Count
            Return mintValueCount
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Maps a BrowserType to its stored "Sync&lt;name&gt;" value. For example, BrowserType.Opera
    ''' reads "SyncOpera". The text "True" becomes Checked, "False" becomes Unchecked, and anything
    ''' else, including a missing value, becomes Indeterminate.
    ''' </summary>
    Friend Function GetBrowserFlag(ByVal Browser As Integer) As CheckState
        Dim reg As RegistryKey, strBrowser As String
        strBrowser = ""

        Select Case Browser
            Case BrowserType.IE
                strBrowser = "IE"
            Case BrowserType.Firefox
                strBrowser = "Firefox"
            Case BrowserType.AOL
                strBrowser = "AOL"
            Case BrowserType.Mozilla
                strBrowser = "Mozilla"
            Case BrowserType.Netscape
                strBrowser = "Netscape"
            Case BrowserType.Opera
                strBrowser = "Opera"
        End Select

        Try
            reg = Registry.CurrentUser.OpenSubKey("Software\NorvoVik\PriveTro", True)
            If (reg Is Nothing) Then
                reg = Registry.CurrentUser.CreateSubKey("Software\NorvoVik\PriveTro")
            End If
            Dim strSN As String
            ' An unmapped Browser value leaves strBrowser as "", so the bare value name "Sync" is
            ' read.
            strSN = CType(reg.GetValue("Sync" & strBrowser), String)
            ' SetupBrowserFlags relies on Indeterminate to detect browsers that have never been
            ' configured. On an exception, the empty Catch returns the default value, Unchecked.
            If strSN = "True" Then Return CheckState.Checked
            If strSN = "False" Then Return CheckState.Unchecked
            Return CheckState.Indeterminate
        Catch

        End Try
    End Function

    ''' <summary>
    ''' Generic form of GetBrowserFlag for any value name under the settings key, using the same
    ''' "True"/"False"/other mapping. Unlike GetBrowserFlag, it rethrows errors.
    ''' </summary>
    Friend Function GetCheckState(ByVal key As String) As CheckState
        Try
            Dim reg, regSN As RegistryKey, strValue As String
            reg = Registry.CurrentUser.OpenSubKey("Software\NorvoVik\PriveTro", True)

            If (reg Is Nothing) Then
                reg = Registry.CurrentUser.CreateSubKey("Software\NorvoVik\PriveTro")
            End If

            strValue = CType(reg.GetValue(key), String)
            If strValue = "True" Then Return CheckState.Checked
            If strValue = "False" Then Return CheckState.Unchecked
            Return CheckState.Indeterminate
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Stores "True" or "False" under "Sync&lt;name&gt;" for the given browser. An Indeterminate
    ''' state writes nothing, yet the function still returns True.
    ''' </summary>
    Friend Function SetBrowserFlag(ByVal Browser As Integer, ByVal State As CheckState) As Boolean
        Dim reg, regSN As RegistryKey, strBrowser As String
        strBrowser = ""

        Select Case Browser
            Case BrowserType.IE
                strBrowser = "IE"
            Case BrowserType.Firefox
                strBrowser = "Firefox"
            Case BrowserType.AOL
                strBrowser = "AOL"
            Case BrowserType.Mozilla
                strBrowser = "Mozilla"
            Case BrowserType.Netscape
                strBrowser = "Netscape"
            Case BrowserType.Opera
                strBrowser = "Opera"
        End Select

        Try
            reg = Registry.CurrentUser.OpenSubKey("Software\NorvoVik\PriveTro", True)

            If (reg Is Nothing) Then
                reg = Registry.CurrentUser.CreateSubKey("Software\NorvoVik\PriveTro")
            End If

            ' Values are written as text, matching what GetBrowserFlag and SetupBrowserFlags
            ' compare against.
            If State = CheckState.Checked Then reg.SetValue("Sync" & strBrowser, "True")
            If State = CheckState.Unchecked Then reg.SetValue("Sync" & strBrowser, "False")
            Return True
        Catch

        End Try
    End Function

    ''' <summary>
    ''' Generic counterpart of GetCheckState. Only Checked and Unchecked are stored, and
    ''' Indeterminate leaves the existing value untouched.
    ''' </summary>
    Friend Function SetCheckState(ByVal key As String, ByVal State As CheckState) As Boolean
        Try
            Dim reg, regSN As RegistryKey, strX As String
            reg = Registry.CurrentUser.OpenSubKey("Software\NorvoVik\PriveTro", True)

            If (reg Is Nothing) Then
                reg = Registry.CurrentUser.CreateSubKey("Software\NorvoVik\PriveTro")
            End If

            If State = CheckState.Checked Then reg.SetValue(key, "True")
            If State = CheckState.Unchecked Then reg.SetValue(key, "False")
            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Stores the merge-action code as given. Errors are reported as False rather than thrown.
    ''' </summary>
    Friend Function SetIntroMergeFlag(ByVal Action As Integer) As Boolean
        Try
            Dim reg, regSN As RegistryKey, strX As String
            reg = Registry.CurrentUser.OpenSubKey("Software\NorvoVik\PriveTro", True)

            If (reg Is Nothing) Then
                reg = Registry.CurrentUser.CreateSubKey("Software\NorvoVik\PriveTro")
            End If

            ' An Integer passed to SetValue is stored as a DWORD, and GetIntroMergeFlag reads it
            ' back into a Long.
            reg.SetValue("DefaultMergeAction", Action)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Translates the stored DefaultMergeAction code into the short merge-mode keyword used
    ''' elsewhere. "Merge" means always merge. PreferServerBookmarks gives "OWLocal" and
    ''' PreferLocalBookmarks gives "OWServer". AlwaysAsk, unknown codes and errors give "".
    ''' </summary>
    Friend Function GetIntroMergeFlag() As String
        Try
            Dim reg, regSN As RegistryKey, strX As String
            Dim Action As Long

            reg = Registry.CurrentUser.OpenSubKey("Software\NorvoVik\PriveTro", True)

            If (reg Is Nothing) Then
                reg = Registry.CurrentUser.CreateSubKey("Software\NorvoVik\PriveTro")
            End If

            ' A missing value comes back as Nothing, which converts to 0. It then matches
            ' whichever case has the code 0.
            Action = reg.GetValue("DefaultMergeAction")
            Select Case Action
                Case DefaultMergeAction.AlwaysAsk
                    Return ""
                Case DefaultMergeAction.AlwaysMergeBookmarks
                    Return "Merge"
                Case DefaultMergeAction.PreferServerBookmarks
                    Return "OWLocal"
                Case DefaultMergeAction.PreferLocalBookmarks
                    Return "OWServer"
                Case Else
                    Return ""
            End Select
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Detects whether a browser is installed by reading version-related values from HKLM. It
    ''' returns the version text, a fixed label, or "" when the browser is not found.
    ''' VerifyBrowserInstalled treats "" as not installed.
    ''' </summary>
    Friend Function GetBrowserVersionString(ByVal Browser As Integer) As String
        Dim reg As RegistryKey, strBrowserRegKey As String, strBrowserVersionRegValue As String
        Dim strBrowserVersion As String

        strBrowserRegKey = ""
        strBrowserVersionRegValue = ""
        strBrowserVersion = ""


        Try
            Select Case Browser
                Case BrowserType.IE
                    strBrowserRegKey = "Software\Microsoft\Internet Explorer"
                    strBrowserVersionRegValue = "Version"
                    reg = Registry.LocalMachine.OpenSubKey(strBrowserRegKey, False)

                    ' A missing key leaves the initial "", and a missing value gives Nothing,
                    ' which the next line turns back into "".
                    If Not reg Is Nothing Then strBrowserVersion = CType(reg.GetValue(strBrowserVersionRegValue), String)

                    If strBrowserVersion Is Nothing Then
                        strBrowserVersion = ""
                    End If
                Case BrowserType.Firefox
                    Dim FFInstallLocation(1) As String
                    FFInstallLocation(0) = "Software\Mozilla\Mozilla Firefox"
                    FFInstallLocation(1) = "Software\Mozilla\Mozilla Firefox 1.5"
                    Dim FFInstallVersion(1) As String
                    FFInstallVersion(0) = "CurrentVersion"
                    FFInstallVersion(1) = "GeckoVer"
                    ' Both locations are tried in order, and the first non-Nothing value wins.
                    ' strBrowserVersion starts as "" rather than Nothing, so a missing first key
                    ' ends the loop at once. The second location is read only when the first key
                    ' exists but lacks its value.
                    For i As Integer = 0 To UBound(FFInstallLocation)
                        strBrowserRegKey = FFInstallLocation(i)
                        strBrowserVersionRegValue = FFInstallVersion(i)
                        reg = Registry.LocalMachine.OpenSubKey(strBrowserRegKey, False)

                        If Not reg Is Nothing Then strBrowserVersion = CType(reg.GetValue(strBrowserVersionRegValue), String)
                        If Not strBrowserVersion Is Nothing Then
                            Exit For
                        Else
                            strBrowserVersion = ""
                        End If
                    Next

                ' Nothing is read for BrowserType.AOL, so it always reports "" and counts as not
                ' installed.
                Case BrowserType.AOL
                    strBrowserRegKey = ""
                    strBrowserVersionRegValue = "Version"
                Case BrowserType.Mozilla
                    Dim MZInstallLocation(1) As String
                    MZInstallLocation(0) = "Software\Mozilla\SeaMonkey 1.0.5"
                    MZInstallLocation(1) = "Software\Mozilla\SeaMonkey 1.1.2"
                    Dim MZInstallVersion(1) As String
                    MZInstallVersion(0) = "GeckoVer"
                    MZInstallVersion(1) = "GeckoVer"
                    Dim MZInstall(1) As String
                    MZInstall(0) = "1.0.5 (SeaMonkey)"
                    MZInstall(1) = "1.1.2 (SeaMonkey)"
                    ' The loop does not exit early. A later location whose key exists overwrites
                    ' the earlier result, even with "", while a later missing key keeps it.
                    For i As Integer = 0 To UBound(MZInstallLocation)
                        strBrowserRegKey = MZInstallLocation(i)
                        strBrowserVersionRegValue = MZInstallVersion(i)
                        reg = Registry.LocalMachine.OpenSubKey(strBrowserRegKey, False)

                        If Not reg Is Nothing Then
                            strBrowserVersion = CType(reg.GetValue(strBrowserVersionRegValue), String)
                            ' Only the exact placeholder text counts as installed, and it is
                            ' replaced by this location's fixed label. Any real version number
                            ' stored there yields "".
                            If String.Compare(strBrowserVersion, "$GreVersion$") = 0 And Browser = BrowserType.Mozilla Then
                                strBrowserVersion = MZInstall(i)
                            Else
                                strBrowserVersion = ""
                            End If
                        End If
                    Next

                Case BrowserType.Netscape
                    strBrowserRegKey = "Software\Netscape\Netscape"
                    strBrowserVersionRegValue = "CurrentVersion"
                    reg = Registry.LocalMachine.OpenSubKey(strBrowserRegKey, False)

                    If Not reg Is Nothing Then strBrowserVersion = CType(reg.GetValue(strBrowserVersionRegValue), String)

                    If strBrowserVersion Is Nothing Then
                        strBrowserVersion = ""
                    End If
                Case BrowserType.Opera
                    ' HKEY_LOCAL_MACHINE\SOFTWARE\Opera\Opera\7\CurrentDir
                    reg = Nothing
                    'Opera 7.54    HKEY_LOCAL_MACHINE\SOFTWARE\Classes\Opera.Extension\shell\DisplayName\ApplicationName    Opera Web browser
                    strBrowserRegKey = "Software\Opera\Opera Browser\Capabilities"
                    strBrowserVersionRegValue = "ApplicationName"
                    reg = Registry.LocalMachine.OpenSubKey(strBrowserRegKey, False)
                    ' When the capabilities key is absent, the mere presence of the fallback key
                    ' is enough. A fixed version string is then returned without reading any
                    ' value.
                    If reg Is Nothing Then
                        strBrowserRegKey = "Software\Opera Software"
                        strBrowserVersionRegValue = "Last Directory3"
                        reg = Registry.LocalMachine.OpenSubKey(strBrowserRegKey, False)
                        If Not reg Is Nothing Then strBrowserVersion = "10.54"
                    Else
                        If Not reg Is Nothing Then strBrowserVersion = CType(reg.GetValue(strBrowserVersionRegValue), String)

                        ' When the capabilities key exists, only an exact match on the application
                        ' name counts. It is reported as a fixed version string.
                        If strBrowserVersion = "Opera Web browser" And Browser = BrowserType.Opera Then
                            strBrowserVersion = "9.0.2"
                        Else
                            strBrowserVersion = ""
                        End If
                    End If

            End Select

            If Not strBrowserVersion Is Nothing Then
                Return strBrowserVersion
            End If

            Return ""
        Catch ex As Exception
            ' Lookup failures are logged as warnings and reported as "not installed". LogIT can
            ' itself rethrow, so a logging failure may still escape.
            LogIT("modTools.GetBrowserVersionString (Exception) - " & ex.ToString(), EventLogEntryType.Warning)
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Reports whether any process with the browser's executable base name (no ".exe") is running.
    ''' An unmapped Browser value searches for the empty name.
    ''' </summary>
    Friend Function IsRunning(ByVal browser As Integer) As Boolean
        Dim strBrowserFile As String
        strBrowserFile = ""

        Select Case browser
            Case BrowserType.IE
                strBrowserFile = "iexplore"
            Case BrowserType.Firefox
                strBrowserFile = "firefox"
            Case BrowserType.AOL
                strBrowserFile = "aol"
            Case BrowserType.Mozilla
                strBrowserFile = "seamonkey"
            Case BrowserType.Netscape
                strBrowserFile = "netscape"
            Case BrowserType.Opera
                strBrowserFile = "opera"
        End Select

        ' GetProcessesByName matches the process name without its extension, which is why the
        ' names above omit ".exe".
        Dim myProcesses() As Process = Process.GetProcessesByName(strBrowserFile)
        Try
            If myProcesses.Length > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Builds a random key of five dash-separated groups of four characters, 24 characters in all.
    ''' The characters come from the chars alphabet, and the random bytes come from the
    ''' cryptographic generator.
    ''' </summary>
    Friend Function GetUniqueKey() As String
        Dim maxSize As Integer = 16
        Dim minSize As Integer = 5
        Dim chars As String = "ABCDEFGHJKLMNPQRSTUVWXYZ12345678901234567890123456678901234567890"
        Dim data As Byte()
        Dim result As String
        Dim chars1 As Char() = chars.ToCharArray()
        Dim ldata As Integer = maxSize

        ' Encoding the alphabet only sizes the buffer at 65 bytes. The bytes are overwritten next,
        ' so their values never matter.
        data = System.Text.Encoding.ASCII.GetBytes(chars1)
        Dim crypto As New System.Security.Cryptography.RNGCryptoServiceProvider()
        ' GetNonZeroBytes refills the entire buffer. The second call replaces the first call's
        ' bytes, so only the last fill is used.
        crypto.GetNonZeroBytes(data)
        ldata = maxSize
        crypto.GetNonZeroBytes(data)
        Dim result1 As New StringBuilder(ldata)
        Dim b As Byte
        For Each b In data
            ' Each byte picks a character by its remainder modulo 64. For example, byte 200 gives
            ' 200 Mod 64 = 8, which selects chars1(8) = "J". All 65 bytes are appended.
            result1.Append(chars1(b Mod (chars1.Length - 1)))
        Next
        ' Only the first 20 of the 65 characters are used, split by Left and 1-based Mid into
        ' groups starting at 1, 5, 9, 13 and 17.
        result = Left(result1.ToString, 4) & "-" & Mid(result1.ToString, 5, 4) & "-" & Mid(result1.ToString, 9, 4) & "-" & Mid(result1.ToString, 13, 4) & "-" & Mid(result1.ToString, 17, 4)

        Return result
    End Function

    ''' <summary>
    ''' Reads the stored "AutoSync" setting and mirrors it into gblnAutoSyncSelected. A missing or
    ''' unrecognised value counts as enabled.
    ''' </summary>
    Friend Function GetAutoSync() As CheckState
        Dim reg As RegistryKey
        Try
            reg = Registry.CurrentUser.OpenSubKey("Software\NorvoVik\PriveTro", True)
            If (reg Is Nothing) Then
                reg = Registry.CurrentUser.CreateSubKey("Software\NorvoVik\PriveTro")
            End If
            Dim strSN As String
            strSN = CType(reg.GetValue("AutoSync"), String)
            If strSN = "True" Then
                GetAutoSync = CheckState.Checked
                gblnAutoSyncSelected = True
            ElseIf strSN = "False" Then
                GetAutoSync = CheckState.Unchecked
                gblnAutoSyncSelected = False
            Else
                ' Defaulting to Checked means auto-sync is on for a fresh install until the user
                ' explicitly stores "False".
                GetAutoSync = CheckState.Checked
                gblnAutoSyncSelected = True
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Stores the auto-sync setting and updates gblnAutoSyncSelected to match. Indeterminate
    ''' changes neither, yet the function still returns True.
    ''' </summary>
    Friend Function SetAutoSync(ByVal State As CheckState) As Boolean
        Try
            Dim reg As RegistryKey
            reg = Registry.CurrentUser.OpenSubKey("Software\NorvoVik\PriveTro", True)
            If (reg Is Nothing) Then
                reg = Registry.CurrentUser.CreateSubKey("Software\NorvoVik\PriveTro")
            End If
            ' Registry and global are written together, so GetAutoSync and the in-memory flag stay
            ' consistent.
            If State = CheckState.Checked Then
                reg.SetValue("AutoSync", "True")
                gblnAutoSyncSelected = True
            ElseIf State = CheckState.Unchecked Then
                reg.SetValue("AutoSync", "False")
                gblnAutoSyncSelected = False
            End If
            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Stores any value under the settings key as its ToString text. For example, 0 becomes "0" and
    ''' False becomes "False". Errors, including a Nothing value, are swallowed and reported as
    ''' False.
    ''' </summary>
    Friend Function SetRegistryKey(ByVal Key As String, ByVal Value As Object) As Boolean
        Dim reg As RegistryKey
        Try
            reg = Registry.CurrentUser.OpenSubKey("Software\NorvoVik\PriveTro", True)
            If (reg Is Nothing) Then
                reg = Registry.CurrentUser.CreateSubKey("Software\NorvoVik\PriveTro")
            End If
            ' Storing everything as text is what lets GetRegistryKey and the "" comparisons in
            ' Initialization treat every setting uniformly.
            reg.SetValue(Key, Value.ToString())
            Return True
        Catch
        End Try
    End Function

    ''' <summary>
    ''' Deletes a single value, not a key, from the settings key, and only when that value exists.
    ''' This open does not create the key, so a missing key throws and the function returns False.
    ''' </summary>
    Friend Function RegistryDeleteKey(ByVal Key As String) As Boolean
        Try
            Dim reg As RegistryKey
            reg = Registry.CurrentUser.OpenSubKey("Software\NorvoVik\PriveTro", True)
            ' Checking first avoids DeleteValue failing on a missing name, so deleting an absent
            ' value still returns True.
            If reg.GetValue(Key) Is Nothing Then
            Else
                reg.DeleteValue(Key)
            End If
            Return True
        Catch
        End Try
    End Function

    ''' <summary>
    ''' Returns the named setting as text, or "" when it is missing, creating the settings key if
    ''' needed. The "" result is what the Initialization defaults test for. Exceptions are rethrown.
    ''' </summary>
    Friend Function GetRegistryKey(ByVal Key As String) As Object
        Dim reg As RegistryKey, regSN As String
        regSN = ""
        Try
            reg = Registry.CurrentUser.OpenSubKey("Software\NorvoVik\PriveTro", True)
            If (reg Is Nothing) Then
                reg = Registry.CurrentUser.CreateSubKey("Software\NorvoVik\PriveTro")
            End If

            If Not (reg Is Nothing) Then
                ' The CType to String lets non-string values convert too. For example, a DWORD 1
                ' comes back as "1".
                regSN = CType(reg.GetValue(Key), String)
            End If

            If regSN Is Nothing Then
                Return ""
            Else
                Return regSN
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads a value from any HKCU subkey path passed in Hive. A missing subkey or value gives "",
    ''' and the subkey is never created.
    ''' </summary>
    Friend Function GetRegistryValue(ByVal Hive As String, ByVal Key As String) As Object
        Try
            Dim reg As RegistryKey, regSN As String
            ' The subkey is opened with write access even though it is only read.
            reg = Registry.CurrentUser.OpenSubKey(Hive, True)
            If reg Is Nothing Then
                Return ""
            End If

            regSN = CType(reg.GetValue(Key), String)
            If regSN Is Nothing Then
                Return ""
            Else
                Return regSN
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Stores the proxy password exactly as given under "ProxyPass". No transformation is applied
    ''' before storing.
    ''' </summary>
    Friend Function SetProxyPassword(ByVal Value As String) As Boolean
        Try
            Dim reg, regSN As RegistryKey

            reg = Registry.CurrentUser.OpenSubKey("Software\NorvoVik\PriveTro", True)
            If (reg Is Nothing) Then
                reg = Registry.CurrentUser.CreateSubKey("Software\NorvoVik\PriveTro")
            End If
            reg.SetValue("ProxyPass", Value)
            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function GetProxyPassword() As String
        Try
            Dim reg, regSN As RegistryKey, strPassword As String

            reg = Registry.CurrentUser.OpenSubKey("Software\NorvoVik\PriveTro", True)
            If (reg Is Nothing) Then
                reg = Registry.CurrentUser.CreateSubKey("Software\NorvoVik\PriveTro")
            End If
            ' The GetValue default makes a missing value come back as "". The Nothing check below
            ' is kept as a second guard.
            strPassword = reg.GetValue("ProxyPass", "")
            If strPassword Is Nothing Then Return "" Else Return strPassword

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function GetServerURL(ByVal url As String) As String
        Dim strReturn As String

        strReturn = ""
        If url.StartsWith("http://") Then
            strReturn = url.Substring(0, url.IndexOf("/", 7))
        ElseIf url.StartsWith("https://") Then
            strReturn = url.Substring(0, url.IndexOf("/", 8))
        ElseIf url.StartsWith("ftp://") Then
            strReturn = url.Substring(0, url.IndexOf("/", 6))
        End If
        Return strReturn
    End Function

    Friend Function GetServerRoot(ByVal url As String) As String
        Dim strReturn As String

        strReturn = ""
        ' The test "> 0" rather than ">= 0" also leaves the text unchanged when "/" is the very
        ' first character.
        If url.StartsWith("http://") Then
            strReturn = url.Substring(7)
            If strReturn.IndexOf("/") > 0 Then
                strReturn = strReturn.Substring(0, strReturn.IndexOf("/"))
            End If
        ElseIf url.StartsWith("ftp://") Then
            strReturn = url.Substring(6)
            If strReturn.IndexOf("/") > 0 Then
                strReturn = strReturn.Substring(0, strReturn.IndexOf("/"))
            End If
        End If
        Return strReturn
    End Function

    ''' <summary>
    ''' Sets the current process's working-set limits from byte counts. Failures, such as values the
    ''' OS rejects or an IntPtr overflow on a 32-bit process, are silently ignored.
    ''' </summary>
    Friend Sub SetWorkingMemory(ByVal lngMaxSize As Long, ByVal lngMinSize As Long)
        Dim mobThisProc As System.Diagnostics.Process
        Dim mintSetMin As IntPtr
        Dim mintSetMax As IntPtr

        Try
            mintSetMax = New IntPtr(lngMaxSize)
            mintSetMin = New IntPtr(lngMinSize)

            mobThisProc = Process.GetCurrentProcess

            ' The maximum is set before the minimum, so raising both does not momentarily push the
            ' minimum above the old maximum. If the first assignment throws, neither limit
            ' changes.
            mobThisProc.MaxWorkingSet = mintSetMax
            mobThisProc.MinWorkingSet = mintSetMin
        Catch ex As Exception
        End Try
    End Sub
End Module
