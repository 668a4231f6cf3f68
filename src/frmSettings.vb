' Runs the settings window. Settings_Load reads each stored preference into the controls and only
' then sets blnFormLoaded. The change handlers write edits back to the registry straight away, but
' only after that flag is set, so filling the form never echoes values back. Several handlers also
' update shared globals used elsewhere in the client, such as glngAutoSyncInterval,
' gintAutoHideDelay, mobTimer and gblnSettingsShowing. Changes whose effect is deferred are
' recorded in flags for browsers, proxy and language, and frmSettings_Closing acts on them once
' when the window shuts.
Imports PriveTro.modMain
Imports PriveTro.modTools
Imports System.Threading
Imports System.Globalization
Imports System.ComponentModel

Partial Public Class frmSettings

    ''' <summary>
    ''' The values are compared with cboLanguage.SelectedIndex, so their order must match the order
    ''' of the items in that combo box. Chinese (8) and Japanese (9) have indexes here but no
    ''' culture name in either the load mapping or cboLanguage_SelectedIndexChanged.
    ''' </summary>
    Private Enum Language
        English = 0
        Danish = 1
        German = 2
        Dutch = 3
        French = 4
        Czech = 5
        Spanish = 6
        Italian = 7
        Chinese = 8
        Japanese = 9
        Portuguese = 10
        Russian = 11
    End Enum

    ''' <summary>
    ''' Set when a browser check box changes its stored flag. frmSettings_Closing then rebuilds the
    ''' browser flags and file watchers once, rather than on every click.
    ''' </summary>
    Private blnBrowsersChanged As Boolean = False
    ''' <summary>
    ''' Set by the proxy combo and the address and port boxes. It is read on closing to show a
    ''' single notice that the proxy settings were updated.
    ''' </summary>
    Private blnProxySettingsChanged As Boolean = False
    ''' <summary>
    ''' Stays False while Settings_Load fills the controls. The change handlers it guards therefore
    ''' ignore the events that filling raises: they neither write values back nor show prompts. It
    ''' is set True only as the last load step before SetWorkingMemory.
    ''' </summary>
    Private blnFormLoaded As Boolean = False

    ''' <summary>
    ''' These are the indexes of the cboProxySettings items. The load step and the selection handler
    ''' compare SelectedIndex with them, and the stored "ProxySettings" value is the same index, so
    ''' the item order must not change.
    ''' </summary>
    Private Enum Proxy
        Automatic = 0
        HTTP = 1
        Socks = 2
        InternetExplorer = 3
        Firefox = 4
        Netscape = 5
        Opera = 6
    End Enum

    ''' <summary>
    ''' Set by any language selection made after load. On closing it triggers the prompt to restart
    ''' the client.
    ''' </summary>
    Private blnLanguageChanged As Boolean = False
    Private blnSyncIntervalChanged As Boolean = False
    ''' <summary>
    ''' Each invite flag lets its notice appear at most once while this form instance lives. The
    ''' handler clears the flag the first time it shows the notice.
    ''' </summary>
    Private blnDisplaySubInvite As Boolean = True
    Private blnDisplaySSLInvite As Boolean = True

    ''' <summary>
    ''' Fills every control from stored settings in a fixed order: browser versions, subscription
    ''' and licence, browser flags, display and merge options, proxy, language, warnings, auto-hide
    ''' delay, server and sync interval. Any exception is rethrown, so a bad stored value stops the
    ''' load before blnFormLoaded is set. One example is a subscription string that CDate cannot
    ''' parse.
    ''' </summary>
    Private Sub Settings_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            ' Marks the window as open for the rest of the client; frmSettings_Disposed clears it
            ' again.
            gblnSettingsShowing = True
            Dim intDefaultBrowser As Integer
            Dim strSubscription As String
            Dim datSubscriptionExpires As Date
            Dim strLicense As String

            ' Runs before the browser flags are read and while blnFormLoaded is still False.
            ' Unchecking a missing browser here therefore does not reach the confirmation logic in
            ' its CheckedChanged handler.
            ConfigBrowserVersions()

            intDefaultBrowser = GetDefaultBrowserType()
            strSubscription = GetSubscription()

            ' VB compares Nothing as equal to "", so a missing subscription value takes the Else
            ' branch. That branch keeps the server tab usable but locks the server choice and
            ' shows the trial text.
            If strSubscription <> "" Then
                tabServer.Enabled = True
                cboServer.Enabled = True
                ' The subscription value is parsed as the expiry date and shown as a long date
                ' followed by a short time.
                datSubscriptionExpires = CDate(GetSubscription())
                txtbSubscriptionExpires.Text = datSubscriptionExpires.ToLongDateString() & ", " & datSubscriptionExpires.ToShortTimeString()

                llSubscribe.Visible = False
            Else
                tabServer.Enabled = True
                cboServer.Enabled = False
                txtbSubscriptionExpires.Text = My.Resources.Language.TrialPeriod
                llSubscribe.Visible = True

            End If

            ' Set before blnFormLoaded, so ckbUseSSL_CheckedChanged does not rewrite Root during
            ' load.
            ckbUseSSL.CheckState = GetCheckState("EnableSSL")

            ' The licence check runs after the subscription check and sets llSubscribe.Visible
            ' again, so its result wins. With a subscription but no licence, the subscribe link
            ' ends up visible.
            strLicense = GetLicense()

            If strLicense <> "" Then
                txtbLicense.Text = GetLicense()
                llSubscribe.Visible = False
                btnClean.Visible = False

            Else
                txtbLicense.Text = "Unlicensed"
                llSubscribe.Visible = True
                btnClean.Visible = False

            End If

            txtbEmailAddress.Text = GetLastEmail()

            ' The master bookmark count is shown only when it is above zero; zero leaves the box
            ' blank rather than showing "0".
            If BookmarkCount(BrowserType.MasterSet) > 0 Then
                txtbIEBookmarksCount.Text = BookmarkCount(BrowserType.MasterSet).ToString()
            Else
                txtbIEBookmarksCount.Text = ""

            End If

            ' Each browser box takes the CheckState kept for that browser. Boxes disabled by
            ' ConfigBrowserVersions still receive the stored state.
            ckbInternetExplorer.CheckState = GetBrowserFlag(BrowserType.IE)
            ckbMozilla.CheckState = GetBrowserFlag(BrowserType.Mozilla)
            ckbNetscape.CheckState = GetBrowserFlag(BrowserType.Netscape)
            ckbOpera.CheckState = GetBrowserFlag(BrowserType.Opera)
            ckbFirefox.CheckState = GetBrowserFlag(BrowserType.Firefox)

            ' The choose-file and view-folder icons are made visible only for browsers whose sync
            ' flag is checked. For the other browsers this code leaves their visibility as
            ' designed.
            If GetBrowserFlag(BrowserType.IE) = CheckState.Checked Then
                pbViewIEDir.Visible = True
                pbViewIE.Visible = True
            End If
            If GetBrowserFlag(BrowserType.Firefox) = CheckState.Checked Then
                pbViewFFDir.Visible = True
                pbViewFF.Visible = True
            End If
            If GetBrowserFlag(BrowserType.Mozilla) = CheckState.Checked Then
                pbViewMZDir.Visible = True
                pbViewMZ.Visible = True
            End If
            If GetBrowserFlag(BrowserType.Netscape) = CheckState.Checked Then
                pbViewNSDir.Visible = True
                pbViewNS.Visible = True
            End If
            If GetBrowserFlag(BrowserType.Opera) = CheckState.Checked Then
                pbViewOPDir.Visible = True
                pbViewOP.Visible = True
            End If



            ckbAutoHideSearch.CheckState = GetCheckState("AutoHideSearch")

            Dim strIllegalChars As String


            ' A missing key selects the IllegalChars.Ignore item. Otherwise Val turns the stored
            ' index text into a number, so "2" selects item 2.
            If GetRegistryKey("IllegalCharacterAction") Is Nothing Then

                cboIllegalCharacters.SelectedIndex = IllegalChars.Ignore

            Else

                strIllegalChars = GetRegistryKey("IllegalCharacterAction")
                cboIllegalCharacters.SelectedIndex = Val(strIllegalChars)

            End If


            ' A missing key defaults to preferring server bookmarks; a stored index text is read
            ' back with Val.
            If GetRegistryKey("DefaultMergeAction") Is Nothing Then
                cboDefaultMergeAction.SelectedIndex = DefaultMergeAction.PreferServerBookmarks
            Else
                cboDefaultMergeAction.SelectedIndex = Val(GetRegistryKey("DefaultMergeAction"))
            End If

            ' The stored proxy value is the combo index written by
            ' cboProxySettings_SelectedIndexChanged. Setting SelectedIndex here raises that
            ' handler, which returns at once because the form is not yet loaded.
            If GetRegistryKey("ProxySettings") Is Nothing Then

                cboProxySettings.SelectedIndex = Proxy.Automatic

            Else

                cboProxySettings.SelectedIndex = Val(GetRegistryKey("ProxySettings"))

                ' The address and port boxes are shown only for HTTP and SOCKS, the two modes
                ' where the user types them in.
                If (cboProxySettings.SelectedIndex = Proxy.HTTP) Or (cboProxySettings.SelectedIndex = Proxy.Socks) Then
                    txtbAddress.Visible = True
                    lblAddress.Visible = True
                    txtbPort.Visible = True
                    lblPort.Visible = True
                Else
                    txtbAddress.Visible = False
                    lblAddress.Visible = False
                    txtbPort.Visible = False
                    lblPort.Visible = False
                End If

            End If

            ' The HTTP host and port are loaded whatever mode is selected, because every proxy
            ' mode in the selection handler fills the boxes from these two keys.
            If GetRegistryKey("HTTPProxy") IsNot Nothing Then
                txtbAddress.Text = GetRegistryKey("HTTPProxy")
            End If

            If GetRegistryKey("HTTPProxyPort") IsNot Nothing Then
                txtbPort.Text = GetRegistryKey("HTTPProxyPort")
            End If

            ckbShowColumns.CheckState = GetCheckState("ShowColumns")

            ' Maps the stored culture name back to the translated combo text. A name not listed
            ' here leaves the combo as designed. Setting Text saves nothing, because the change
            ' handler waits for blnFormLoaded.
            If GetRegistryKey("Language") IsNot Nothing Then
                Dim strLanguage As String

                strLanguage = GetRegistryKey("Language")

                Select Case strLanguage
                    Case "en-US"
                        cboLanguage.Text = My.Resources.Language.English
                    Case "de-DE"
                        cboLanguage.Text = My.Resources.Language.German
                    Case "fr-FR"
                        cboLanguage.Text = My.Resources.Language.French
                    Case "it-IT"
                        cboLanguage.Text = My.Resources.Language.Italian
                    Case "ru-RU"
                        cboLanguage.Text = My.Resources.Language.Russian
                    Case "pt-BR"
                        cboLanguage.Text = My.Resources.Language.Portuguese
                    Case "da-DK"
                        cboLanguage.Text = My.Resources.Language.Danish
                    Case "nl-NL"
                        cboLanguage.Text = My.Resources.Language.Dutch
                    Case "cs-CZ"
                        cboLanguage.Text = My.Resources.Language.Czech
                    Case "es-ES"
                        cboLanguage.Text = My.Resources.Language.Spanish
                End Select
            End If

            Dim strIllegalIEChars As String

            ' Only the exact text "Ignore" unchecks the warning box; a missing key or any other
            ' value leaves it checked. The same variable is then reused for the error-report
            ' value.
            strIllegalIEChars = GetRegistryKey("IllegalIECharacterWarning")

            If String.Compare(strIllegalIEChars, "Ignore") = 0 Then
                ckbIllegalChars.Checked = False
            Else
                ckbIllegalChars.Checked = True
            End If

            strIllegalIEChars = GetRegistryKey("SendErrorReports")

            ' String.Compare is case-sensitive here, so only "True" turns reporting on. A missing
            ' key, or "true" in lower case, leaves it off.
            If String.Compare(strIllegalIEChars, "True") = 0 Then
                ckbErrorReporting.Checked = True
            Else
                ckbErrorReporting.Checked = False
            End If

            Dim strDelayTime As String

            ' The delay is stored in seconds and held globally in milliseconds, so "30" gives
            ' 30000. An empty value leaves the up-down at its designed value and sets the global
            ' delay to 60000.
            strDelayTime = GetRegistryKey("AutoHideDelay")

            If String.Compare(strDelayTime, "") <> 0 Then
                nudDelayTime.Value = CInt(strDelayTime)
                gintAutoHideDelay = nudDelayTime.Value * 1000
            Else
                gintAutoHideDelay = 60000
            End If

            Dim strServer As String

            ' A Root containing the first fixed server name selects item 0, and one containing the
            ' second selects item 1. Anything else is treated as a custom server (item 2), and the
            ' full stored Root is shown in the URI box.
            strServer = GetRegistryKey("Root")

            If strServer.Contains("www.mainsite.example") Then
                cboServer.SelectedIndex = 0
                txtbURI.Visible = False
                lblURI.Visible = False
            ElseIf strServer.Contains("www.altsite.example") Then
                cboServer.SelectedIndex = 1
                txtbURI.Visible = False
                lblURI.Visible = False
            Else
                cboServer.SelectedIndex = 2
                txtbURI.Visible = True
                lblURI.Visible = True
                txtbURI.Text = strServer
            End If

            Dim strIdleTime As String

            ' UIdleTime holds the interval in milliseconds, while the up-down shows minutes, so
            ' 5400000 / 60000 = 90. With no value the default is 60 minutes, and 1 * 1000 * 3600 =
            ' 3600000 ms matches it.
            strIdleTime = GetRegistryKey("UIdleTime")

            If String.Compare(strIdleTime, "") <> 0 Then
                glngAutoSyncInterval = CLng(strIdleTime)
                nudSyncInterval.Value = CInt(glngAutoSyncInterval / 60000)

            Else
                nudSyncInterval.Value = 60
                glngAutoSyncInterval = 1 * 1000 * 3600

            End If

            ' From this point the change handlers persist edits, so every control assignment above
            ' must stay before this line.
            blnFormLoaded = True

            SetWorkingMemory(glngMaxMemory, glngMinMemory)

        Catch ex As Exception
            Throw ex

        End Try

    End Sub



    ''' <summary>
    ''' Handles each of the five browsers the same way. A detected version string or a stored folder
    ''' key makes the check box usable and labels it with the version. With neither, the box is
    ''' unchecked, greyed and disabled, and its sync key is stored as "False". Choosing a file with
    ''' the matching pbView icon re-enables the box later.
    ''' </summary>
    Private Sub ConfigBrowserVersions()
        Dim DisabledForeColor As System.Drawing.Color = System.Drawing.Color.Gainsboro
        Dim strVersion As String

        strVersion = GetBrowserVersionString(BrowserType.IE)
        ' The folder key counts as well as the version. A browser the user pointed at by hand
        ' therefore stays available even when no version is detected, and its label then ends with
        ' an empty version.
        If strVersion.Length > 0 Or CStr(GetRegistryKey("IEDir")).Length > 0 Then
            ckbInternetExplorer.Text = "Internet Explorer - Version " + strVersion
        Else
            ckbInternetExplorer.Checked = False
            SetRegistryKey("SyncIE", "False")
            ckbInternetExplorer.Enabled = False
            ckbInternetExplorer.ForeColor = DisabledForeColor
        End If

        strVersion = GetBrowserVersionString(BrowserType.Firefox)
        If strVersion.Length > 0 Or CStr(GetRegistryKey("FirefoxDir")).Length > 0 Then
            ckbFirefox.Text = "FireFox - Version " & strVersion
        Else
            ckbFirefox.Checked = False
            SetRegistryKey("SyncFirefox", "False")
            ckbFirefox.Enabled = False
            ckbFirefox.ForeColor = DisabledForeColor
        End If

        strVersion = GetBrowserVersionString(BrowserType.Mozilla)
        If strVersion.Length > 0 Or CStr(GetRegistryKey("MozillaDir")).Length > 0 Then
            ckbMozilla.Text = "Mozilla - Version " & strVersion
        Else
            ckbMozilla.Checked = False
            SetRegistryKey("SyncMozilla", "False")
            ckbMozilla.Enabled = False
            ckbMozilla.ForeColor = DisabledForeColor
        End If

        strVersion = GetBrowserVersionString(BrowserType.Netscape)
        If strVersion.Length > 0 Or CStr(GetRegistryKey("NetscapeDir")).Length > 0 Then
            ckbNetscape.Text = "Netscape - Version " & strVersion
        Else
            ckbNetscape.Checked = False
            SetRegistryKey("SyncNetscape", "False")
            ckbNetscape.Enabled = False
            ckbNetscape.ForeColor = DisabledForeColor
        End If

        strVersion = GetBrowserVersionString(BrowserType.Opera)
        If strVersion.Length > 0 Or CStr(GetRegistryKey("OperaDir")).Length > 0 Then
            ckbOpera.Text = "Opera - Version " & strVersion
        Else
            ckbOpera.Checked = False
            SetRegistryKey("SyncOpera", "False")
            ckbOpera.Enabled = False
            ckbOpera.ForeColor = DisabledForeColor
        End If

    End Sub

    ''' <summary>
    ''' Closing raises frmSettings_Closing, which applies any pending browser, proxy or language
    ''' changes.
    ''' </summary>
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click

        Me.Close()

    End Sub

    Private Sub lklUpdateProfile_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lklUpdateProfile.LinkClicked

        Try
            ' The link's Tag holds the path that is appended to the server address returned by
            ' GetServerURI.
            OpenDocument(GetServerURI() & CStr(lklUpdateProfile.Tag))

        Catch ex As Exception
            Throw ex

        End Try

    End Sub

    ''' <summary>
    ''' Opens the login step and sets the global state to LOGIN before this window closes.
    ''' </summary>
    Private Sub lklChangeAccount_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lklChangeAccount.LinkClicked

        Wizard.ShowLogin()
        gintState = State.LOGIN
        Me.Close()

    End Sub


    ''' <summary>
    ''' IE's ProxyServer value is "host:port" for every protocol, or one "protocol=host:port" for
    ''' each, joined by ";". GetIEProxy gives the "host:port" that Protocol uses, with IE's port 80
    ''' where the value names none, or ":" when the value names other protocols only.
    ''' </summary>
    Private Function GetIEProxy(ByVal strProxy As String, ByVal Protocol As String) As String
        Dim strServer As String = strProxy
        ' With no "=" in the value, the whole value serves every protocol. Otherwise each
        ' ";"-separated entry is checked, and the last one that starts with the protocol and "="
        ' wins. For example, "http=h:8080;ftp=g" with "ftp" yields "g", which then gets ":80"
        ' appended.
        If strProxy.Contains("=") Then
            strServer = ""
            For Each strEntry As String In strProxy.Split(";"c)
                If strEntry.StartsWith(Protocol & "=") Then strServer = strEntry.Substring(Protocol.Length + 1)
            Next
        End If
        ' An empty result becomes ":", which the caller splits into an empty host and an empty
        ' port.
        If Not strServer.Contains(":") Then strServer = strServer & IIf(strServer = "", ":", ":80")
        Return strServer
    End Function

    ''' <summary>
    ''' Opens the separate proxy dialog modally, so this form waits until that dialog closes.
    ''' </summary>
    Private Sub btnConfigProxy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConfigProxy.Click

        Dim frmProxy As New frmProxy
        frmProxy.ShowDialog()

    End Sub

    ''' <summary>
    ''' Each choice rewrites the proxy keys at once rather than on closing. The manual HTTP and
    ''' SOCKS choices clear all eight protocol host and port keys and then store the text boxes as
    ''' the HTTP pair. The Internet Explorer choice copies that browser's proxy into the keys, and
    ''' the other browser choices only refill the boxes.
    ''' </summary>
    Private Sub cboProxySettings_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboProxySettings.SelectedIndexChanged

        If blnFormLoaded Then

            Select Case cboProxySettings.SelectedIndex

                Case Proxy.Automatic

                    lblAddress.Visible = False
                    txtbAddress.Visible = False
                    lblPort.Visible = False
                    txtbPort.Visible = False
                    btnConfigProxy.Visible = False
                    ' Automatic turns proxy use off and removes every stored host and port, so a
                    ' later manual choice starts from empty keys.
                    SetRegistryKey("ProxyEnable", 0)
                    RegistryDeleteKey("HTTPProxy")
                    RegistryDeleteKey("HTTPProxyPort")
                    RegistryDeleteKey("FTPProxy")
                    RegistryDeleteKey("FTPProxyPort")
                    RegistryDeleteKey("SOCKSProxy")
                    RegistryDeleteKey("SOCKSProxyPort")
                    RegistryDeleteKey("SSLProxy")
                    RegistryDeleteKey("SSLProxyPort")


                Case Proxy.HTTP

                    lblAddress.Visible = True
                    txtbAddress.Visible = True
                    lblPort.Visible = True
                    txtbPort.Visible = True
                    txtbPort.Enabled = True
                    txtbAddress.Enabled = True
                    btnConfigProxy.Visible = True
                    SetRegistryKey("ProxyEnable", 1)

                    ' Deleting and then writing leaves only the HTTP pair set. The read-back
                    ' afterwards fills the boxes with exactly what was stored.
                    RegistryDeleteKey("HTTPProxy")
                    RegistryDeleteKey("HTTPProxyPort")
                    RegistryDeleteKey("FTPProxy")
                    RegistryDeleteKey("FTPProxyPort")
                    RegistryDeleteKey("SOCKSProxy")
                    RegistryDeleteKey("SOCKSProxyPort")
                    RegistryDeleteKey("SSLProxy")
                    RegistryDeleteKey("SSLProxyPort")

                    SetRegistryKey("HTTPProxy", txtbAddress.Text)
                    SetRegistryKey("HTTPProxyPort", txtbPort.Text)

                    If GetRegistryKey("HTTPProxy") IsNot Nothing Then
                        txtbAddress.Text = GetRegistryKey("HTTPProxy")
                    End If

                    If GetRegistryKey("HTTPProxyPort") IsNot Nothing Then
                        txtbPort.Text = GetRegistryKey("HTTPProxyPort")
                    End If


                Case Proxy.InternetExplorer

                    lblAddress.Visible = True
                    txtbAddress.Visible = True
                    lblPort.Visible = True
                    txtbPort.Visible = True
                    Dim strProxy As String

                    ' Reads IE's per-user Internet Settings. An empty value leaves the stored keys
                    ' unchanged and only turns proxy use on.
                    strProxy = GetRegistryValue("Software\Microsoft\Windows\CurrentVersion\Internet Settings", "ProxyServer")

                    If strProxy <> "" Then

                        Dim delimStr As String = ":"
                        Dim delimiter() As Char = delimStr.ToCharArray()
                        Dim arrProxy As Array
                        ' Each protocol's "host:port" is split on ":"; for example "proxyhost:8080"
                        ' gives host "proxyhost" and, through Val, port 8080.
                        arrProxy = GetIEProxy(strProxy, "http").Split(delimiter)

                        ' Index 0 is the host, and Val turns the port text into a number. When
                        ' GetIEProxy returned ":", the host is empty and Val("") gives 0.
                        SetRegistryKey("HTTPProxy", arrProxy(0))
                        SetRegistryKey("HTTPProxyPort", Val(arrProxy(1)))

                        arrProxy = GetIEProxy(strProxy, "ftp").Split(delimiter)
                        SetRegistryKey("FTPProxy", arrProxy(0))
                        SetRegistryKey("FTPProxyPort", Val(arrProxy(1)))

                        arrProxy = GetIEProxy(strProxy, "socks").Split(delimiter)
                        SetRegistryKey("SOCKSProxy", arrProxy(0))
                        SetRegistryKey("SOCKSProxyPort", Val(arrProxy(1)))

                        arrProxy = GetIEProxy(strProxy, "https").Split(delimiter)
                        SetRegistryKey("SSLProxy", arrProxy(0))
                        SetRegistryKey("SSLProxyPort", Val(arrProxy(1)))

                    End If

                    SetRegistryKey("ProxyEnable", 1)

                    If GetRegistryKey("HTTPProxy") IsNot Nothing Then
                        txtbAddress.Text = GetRegistryKey("HTTPProxy")
                    End If

                    If GetRegistryKey("HTTPProxyPort") IsNot Nothing Then
                        txtbPort.Text = GetRegistryKey("HTTPProxyPort")
                    End If

                Case Proxy.Netscape

                    ' Browser-based modes work only when that browser is being synchronised;
                    ' otherwise a message explains why. Either way, the selection is still stored
                    ' below as the proxy mode.
                    If garrSyncBrowser(BrowserType.Netscape) = True Then

                        lblAddress.Visible = True
                        txtbAddress.Visible = True
                        lblPort.Visible = True
                        txtbPort.Visible = True

                        SetRegistryKey("ProxyEnable", 1)
                    Else
                        MsgBox(My.Resources.Language.NetscapeProxySettingsUnavailable, _
                        MsgBoxStyle.Exclamation Or MsgBoxStyle.Critical, "Proxy Settings")
                    End If

                    If GetRegistryKey("HTTPProxy") IsNot Nothing Then
                        txtbAddress.Text = GetRegistryKey("HTTPProxy")
                    End If

                    If GetRegistryKey("HTTPProxyPort") IsNot Nothing Then
                        txtbPort.Text = GetRegistryKey("HTTPProxyPort")
                    End If

                Case Proxy.Firefox

                    If garrSyncBrowser(BrowserType.Firefox) = True Then

                        lblAddress.Visible = True
                        txtbAddress.Visible = True
                        lblPort.Visible = True
                        txtbPort.Visible = True

                        ' GetPreferences on the Firefox browser object runs before the boxes are
                        ' refreshed from the HTTP keys.
                        mobFFBrowser.GetPreferences()
                        SetRegistryKey("ProxyEnable", 1)

                    Else

                        MsgBox(My.Resources.Language.FirefoxProxySettingsUnavailable, _
                        MsgBoxStyle.Exclamation Or MsgBoxStyle.Critical, "Proxy Settings")

                    End If

                    If GetRegistryKey("HTTPProxy") IsNot Nothing Then
                        txtbAddress.Text = GetRegistryKey("HTTPProxy")
                    End If

                    If GetRegistryKey("HTTPProxyPort") IsNot Nothing Then
                        txtbPort.Text = GetRegistryKey("HTTPProxyPort")
                    End If


                Case Proxy.Opera

                    If garrSyncBrowser(BrowserType.Opera) = True Then

                        lblAddress.Visible = True
                        txtbAddress.Visible = True
                        lblPort.Visible = True
                        txtbPort.Visible = True

                        SetRegistryKey("ProxyEnable", 1)

                    Else
                        MsgBox(My.Resources.Language.OperaProxySettingsUnavailable, _
                        MsgBoxStyle.Exclamation Or MsgBoxStyle.Critical, "Proxy Settings")

                    End If

                    If GetRegistryKey("HTTPProxy") IsNot Nothing Then
                        txtbAddress.Text = GetRegistryKey("HTTPProxy")
                    End If

                    If GetRegistryKey("HTTPProxyPort") IsNot Nothing Then
                        txtbPort.Text = GetRegistryKey("HTTPProxyPort")
                    End If

                ' SOCKS mode follows the same steps as HTTP. That includes storing the typed host
                ' and port under the HTTP keys, which the load step and the text boxes read.
                Case Proxy.Socks    ' Socks

                    lblAddress.Visible = True
                    txtbAddress.Visible = True
                    lblPort.Visible = True
                    txtbPort.Visible = True
                    btnConfigProxy.Visible = True
                    SetRegistryKey("ProxyEnable", 1)

                    RegistryDeleteKey("HTTPProxy")
                    RegistryDeleteKey("HTTPProxyPort")
                    RegistryDeleteKey("FTPProxy")
                    RegistryDeleteKey("FTPProxyPort")
                    RegistryDeleteKey("SOCKSProxy")
                    RegistryDeleteKey("SOCKSProxyPort")
                    RegistryDeleteKey("SSLProxy")
                    RegistryDeleteKey("SSLProxyPort")

                    SetRegistryKey("HTTPProxy", txtbAddress.Text)
                    SetRegistryKey("HTTPProxyPort", txtbPort.Text)

                    If GetRegistryKey("HTTPProxy") IsNot Nothing Then
                        txtbAddress.Text = GetRegistryKey("HTTPProxy")
                    End If

                    If GetRegistryKey("HTTPProxyPort") IsNot Nothing Then
                        txtbPort.Text = GetRegistryKey("HTTPProxyPort")
                    End If

            End Select

            ' The index is stored rather than the item text, so Settings_Load can restore it with
            ' Val; -1 (no item) stores nothing. Marking the change makes closing show the proxy
            ' notice. The old test result is cleared because it no longer matches the settings.
            If cboProxySettings.SelectedIndex >= 0 Then
                SetRegistryKey("ProxySettings", cboProxySettings.SelectedIndex)
                blnProxySettingsChanged = True
                txtbResponse.Text = ""

            End If
        End If

    End Sub

    ''' <summary>
    ''' Resets the colours, then shows the string returned by Server.TestConnection. The call runs
    ''' on the UI thread, so the form waits for it.
    ''' </summary>
    Private Sub btnTestConnection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTestConnection.Click

        txtbResponse.BackColor = System.Drawing.Color.White
        txtbResponse.ForeColor = System.Drawing.Color.Black
        txtbResponse.Text = Server.TestConnection

    End Sub

    ''' <summary>
    ''' Clears the last test result when focus leaves the connection tab.
    ''' </summary>
    Private Sub tabConnection_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tabConnection.Leave

        txtbResponse.Text = ""

    End Sub


    ''' <summary>
    ''' The dialog is limited to solid colours. Its result is not checked, so SetPopupColor receives
    ''' whatever colour the dialog holds afterwards, which is the previous one when the user
    ''' cancels.
    ''' </summary>
    Private Sub btnColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        cdColorDialog.AnyColor = False
        cdColorDialog.SolidColorOnly = True
        cdColorDialog.ShowDialog()

        SetPopupColor(cdColorDialog.Color)

    End Sub

    ''' <summary>
    ''' As with the colour, the dialog's font is applied whichever button closed the dialog.
    ''' </summary>
    Private Sub btnFont_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        fdFontDialog.ShowDialog()
        SetPopupFont(fdFontDialog.Font)

    End Sub

    ''' <summary>
    ''' Unchecking asks for confirmation, since bookmark editing depends on this browser. No,
    ''' Cancel, or CanBrowserBeShutdown returning False sets the box back to Checked, which raises
    ''' this handler again and records Checked. On No the outer call then records Checked a second
    ''' time; after a refused shutdown it exits first. Checking needs no prompt.
    ''' </summary>
    Private Sub ckbInternetExplorer_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckbInternetExplorer.CheckedChanged

        If blnFormLoaded Then
            If ckbInternetExplorer.CheckState = CheckState.Unchecked Then
                Dim intResult As MsgBoxResult

                intResult = MsgBox(My.Resources.Language.BookmarkEditingFunctionsRequireIE + ControlChars.NewLine + ControlChars.NewLine + _
                "Do you wish to continue disabling Internet Explorer?", _
                MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNoCancel, _
                "Please Confirm Selection")
                If intResult = MsgBoxResult.Yes Then
                    If CanBrowserBeShutdown() = False Then
                        ckbInternetExplorer.CheckState = CheckState.Checked
                        Exit Sub
                    End If
                    blnBrowsersChanged = True
                    ' The box is already unchecked, so this assignment raises no event.
                    ckbInternetExplorer.CheckState = CheckState.Unchecked
                Else
                    ckbInternetExplorer.CheckState = CheckState.Checked
                End If
            End If
            blnBrowsersChanged = True
            SetBrowserFlag(BrowserType.IE, ckbInternetExplorer.CheckState)
        End If

    End Sub

    Private Sub ckbAutoHideSearch_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckbAutoHideSearch.CheckStateChanged

        If blnFormLoaded Then
            SetCheckState("AutoHideSearch", ckbAutoHideSearch.CheckState)

        End If

    End Sub

    ''' <summary>
    ''' Follows the IE rule without the prompt: an uncheck is undone when CanBrowserBeShutdown
    ''' returns False. The re-check raises this handler again, which stores Checked. Any other
    ''' change is stored at once and marks the browsers as changed.
    ''' </summary>
    Private Sub ckbNetscape_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckbNetscape.CheckedChanged

        If blnFormLoaded Then
            If ckbNetscape.CheckState = CheckState.Unchecked AndAlso CanBrowserBeShutdown() = False Then
                ckbNetscape.CheckState = CheckState.Checked

            Else
                blnBrowsersChanged = True
                SetBrowserFlag(BrowserType.Netscape, ckbNetscape.CheckState)

            End If

        End If

    End Sub

    ''' <summary>
    ''' Follows the same pattern as ckbNetscape_CheckedChanged, for Mozilla.
    ''' </summary>
    Private Sub ckbMozilla_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckbMozilla.CheckedChanged

        If blnFormLoaded Then
            If ckbMozilla.CheckState = CheckState.Unchecked AndAlso CanBrowserBeShutdown() = False Then
                ckbMozilla.CheckState = CheckState.Checked

            Else
                blnBrowsersChanged = True
                SetBrowserFlag(BrowserType.Mozilla, ckbMozilla.CheckState)

            End If

        End If

    End Sub

    ''' <summary>
    ''' Follows the same pattern as ckbNetscape_CheckedChanged, for Firefox.
    ''' </summary>
    Private Sub ckbFirefox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckbFirefox.CheckedChanged

        If blnFormLoaded Then
            If ckbFirefox.CheckState = CheckState.Unchecked AndAlso CanBrowserBeShutdown() = False Then
                ckbFirefox.CheckState = CheckState.Checked

            Else
                blnBrowsersChanged = True
                SetBrowserFlag(BrowserType.Firefox, ckbFirefox.CheckState)

            End If

        End If

    End Sub


    ''' <summary>
    ''' Follows the same pattern as ckbNetscape_CheckedChanged, for Opera.
    ''' </summary>
    Private Sub ckbOpera_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckbOpera.CheckedChanged

        If blnFormLoaded Then
            If ckbOpera.CheckState = CheckState.Unchecked AndAlso CanBrowserBeShutdown() = False Then
                ckbOpera.CheckState = CheckState.Checked

            Else
                blnBrowsersChanged = True
                SetBrowserFlag(BrowserType.Opera, ckbOpera.CheckState)

            End If

        End If

    End Sub

    ''' <summary>
    ''' Clears mobServerBookmarks, runs the diff with TokenState.SERVERSTALE, and posts through
    ''' Server.PostBookmarksToServer(True), showing progress in the tray icon. It does nothing when
    ''' mobBookmarks is empty. The Finally block restores the idle icon whether or not the post
    ''' succeeds.
    ''' </summary>
    Private Sub FlushServer()


        If mobBookmarks.Count > 0 Then
            Try

                ' File-system watchers stay stopped during the upload and restart once the post
                ' returns or fails. An exception goes on to the caller.
                Synchronizer.StopFSWatchers()

                mobNotifyIcon.Text = My.Resources.Language.CleaningServerBookmarks

                ' The upload icon follows the stored EnableSSL value, which
                ' ckbUseSSL_CheckedChanged writes as "True" or "False".
                If CBool(GetRegistryKey("EnableSSL")) Then
                    mobNotifyIcon.Icon = GetEmbeddedIcon("PriveTro.SyncUploadSSL.ico")
                Else
                    mobNotifyIcon.Icon = GetEmbeddedIcon("PriveTro.SyncUpload.ico")
                End If

                mobServerBookmarks.Clear()

                Synchronizer.DiffBookmarks(TokenState.SERVERSTALE)

                ' A failed post leaves in gstrStatus why it failed.
                If Server.PostBookmarksToServer(True) Then
                    ' Only a successful post updates the status text and gdtLastSync.
                    gstrStatus = My.Resources.Language.LastSynced + " " + Now.ToString
                    gdtLastSync = Now
                End If
                ' A NotifyIcon's text is limited to 63 characters, so the status is cut to fit.
                mobNotifyIcon.Text = Strings.Left(gstrStatus, 63)

            Catch ex As Exception
                Throw ex

            Finally
                Synchronizer.StartFSWatchers()
                mobNotifyIcon.Icon = GetEmbeddedIcon("PriveTro.SyncIT.ico")

            End Try

        End If

    End Sub

    ''' <summary>
    ''' Unlike lklUpdateProfile, this handler swallows errors, so a failed open does nothing
    ''' visible.
    ''' </summary>
    Private Sub llSubscribe_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llSubscribe.LinkClicked

        Try

            OpenDocument(GetServerURI() & CStr(llSubscribe.Tag))

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Pairs with Settings_Load: it clears the open-window flag and calls SetWorkingMemory again.
    ''' Errors are ignored so that disposal finishes.
    ''' </summary>
    Private Sub frmSettings_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed

        Try
            gblnSettingsShowing = False

            SetWorkingMemory(glngMaxMemory, glngMinMemory)

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Asks before cleaning. On Yes the form is hidden during the upload and closed afterwards. If
    ''' FlushServer throws, Close is not reached and the form stays hidden.
    ''' </summary>
    Private Sub btnClean_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClean.Click

        Dim intResponse As MsgBoxResult
        Dim strMessage As String

        strMessage = My.Resources.Language.btnCleanClickMsg_Line1 + ControlChars.NewLine + _
                     My.Resources.Language.btnCleanClickMsg_Line2 + ControlChars.NewLine + _
                     My.Resources.Language.btnCleanClickMsg_Line3 + ControlChars.NewLine + _
                     My.Resources.Language.btnCleanClickMsg_Line4 + _
                    ControlChars.NewLine + ControlChars.NewLine + _
                     My.Resources.Language.btnCleanClickMsg_AreYouSure

        intResponse = MsgBox(strMessage, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, My.Resources.Language.FreshenPriveTroServer)

        If intResponse = MsgBoxResult.Yes Then
            Me.Hide()
            FlushServer()
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' Applies deferred work once, when the window closes. Browser changes rebuild the flags and
    ''' then the file watchers, in that order. Proxy changes show a notice linking to the help page
    ''' under Root, and a language change asks for a restart. Errors are swallowed and Cancel is
    ''' never set, so closing always goes ahead.
    ''' </summary>
    Private Sub frmSettings_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        Try

            If blnBrowsersChanged = True Then
                SetupBrowserFlags()
                SetupFileWatchers()

            End If

            If blnProxySettingsChanged = True Then
                ShowNotice(My.Resources.Language.YourProxySettingsHaveBeenUpdated, 12, AddTrailing(CStr(GetRegistryKey("Root")), "/"c) + "help/clientinfo.html#proxychanged", "")
            End If

            If blnLanguageChanged = True Then
                MsgBox(My.Resources.Language.PleaseRestartThePriveTroClient, MsgBoxStyle.Information, "PriveTro")

            End If

        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Stores the index as text, which Settings_Load reads back with Val; -1 (no item) is not
    ''' stored.
    ''' </summary>
    Private Sub cboIllegalCharacters_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboIllegalCharacters.SelectedIndexChanged

        If blnFormLoaded Then
            If cboIllegalCharacters.SelectedIndex >= 0 Then
                SetRegistryKey("IllegalCharacterAction", cboIllegalCharacters.SelectedIndex.ToString)
            End If
        End If

    End Sub


    ''' <summary>
    ''' Stores the merge choice the same way as the illegal-character choice: the index as text,
    ''' skipping -1.
    ''' </summary>
    Private Sub cboDefaultMergeAction_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboDefaultMergeAction.SelectedIndexChanged

        If blnFormLoaded Then
            If cboDefaultMergeAction.SelectedIndex >= 0 Then
                SetRegistryKey("DefaultMergeAction", cboDefaultMergeAction.SelectedIndex.ToString)
            End If
        End If

    End Sub


    ''' <summary>
    ''' Stores the words "Notify" or "Ignore"; Settings_Load only checks for "Ignore".
    ''' </summary>
    Private Sub ckbIllegalChars_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckbIllegalChars.CheckedChanged

        If blnFormLoaded Then
            If ckbIllegalChars.Checked = True Then
                SetRegistryKey("IllegalIECharacterWarning", "Notify")
            Else
                SetRegistryKey("IllegalIECharacterWarning", "Ignore")
            End If

        End If

    End Sub

    ''' <summary>
    ''' The address is saved on every keystroke. An empty address is not saved, so clearing the box
    ''' keeps the last stored host.
    ''' </summary>
    Private Sub txtbAddress_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtbAddress.TextChanged

        If blnFormLoaded Then
            If txtbAddress.Text <> "" Then
                SetRegistryKey("HTTPProxy", txtbAddress.Text)
                blnProxySettingsChanged = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' The port is saved on every keystroke. Clearing the box keeps the old stored port and shows a
    ''' warning instead.
    ''' </summary>
    Private Sub txtbPort_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtbPort.TextChanged

        If blnFormLoaded Then
            If txtbPort.Text <> "" Then
                SetRegistryKey("HTTPProxyPort", txtbPort.Text)
                blnProxySettingsChanged = True
            Else
                MsgBox(My.Resources.Language.ProxyAddressCannotBeBlank, MsgBoxStyle.Exclamation, My.Resources.Language.ProxySettings)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Stores "True" or "False" as text, the exact form Settings_Load compares against.
    ''' </summary>
    Private Sub ckbErrorReporting_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckbErrorReporting.CheckedChanged

        If blnFormLoaded Then
            If ckbErrorReporting.Checked = True Then
                SetRegistryKey("SendErrorReports", "True")
            Else
                SetRegistryKey("SendErrorReports", "False")
            End If

        End If

    End Sub

    Private Sub llCharacterOptions_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llCharacterOptions.LinkClicked

        OpenDocument(GetServerURI() & CStr(llCharacterOptions.Tag))

    End Sub

    Private Sub llMergeOptions_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llMergeOptions.LinkClicked

        OpenDocument(GetServerURI() & CStr(llMergeOptions.Tag))

    End Sub

    ''' <summary>
    ''' Cancelling validation after the message keeps focus in the visible, empty address box.
    ''' Hidden boxes, as in Automatic mode, are not checked.
    ''' </summary>
    Private Sub txtbAddress_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtbAddress.Validating

        If blnFormLoaded And txtbAddress.Visible Then
            If txtbAddress.Text = "" Then
                MsgBox(My.Resources.Language.ProxyAddressCannotBeBlank, MsgBoxStyle.Exclamation, "Proxy Settings")
                e.Cancel = True
            End If
        End If

    End Sub

    Private Sub ckbUseSSL_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckbUseSSL.CheckStateChanged
        If blnFormLoaded Then
            If SubscriptionValid() = False And blnDisplaySSLInvite = True Then
                blnDisplaySSLInvite = False
                ShowNotice("Sorry, SSL is reserved for subscribers only. Please click the link below to enable SSL and other premium features.", 15, AddTrailing(CStr(GetRegistryKey("Root")), "/"c) + "common/presales.php", "SSL Synchronization?")
            Else
                Dim strServer As String = ""
                strServer = GetRegistryKey("Root")
                strServer = strServer.Substring(strServer.IndexOf(":"c) + 3)
                If ckbUseSSL.Checked = True Then
                    SetRegistryKey("EnableSSL", "True")
                    SetRegistryKey("Root", "https://" & strServer)
                Else
                    SetRegistryKey("EnableSSL", "False")
                    SetRegistryKey("Root", "http://" & strServer)
                End If
            End If
        End If

    End Sub

    Private Sub llMoreInfo_SSL_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llMoreInfo_SSL.LinkClicked

        OpenDocument(GetServerURI() & CStr(llMoreInfo_SSL.Tag))

    End Sub


    ''' <summary>
    ''' Stores the full path of the chosen file as IEDir; unlike the other browsers, no file name is
    ''' cut off. It then enables the IE box and shows its folder icon. The second InitialDirectory
    ''' assignment replaces the first, so the dialog opens in the user's Favorites folder. Cancel
    ''' changes nothing.
    ''' </summary>
    Private Sub pbViewIE_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbViewIE.Click

        Dim objOFD As New OpenFileDialog
        Dim strFileName As String = ""
        Dim strBookmarkDirectory As String = ""

        objOFD.InitialDirectory = System.Environment.CurrentDirectory
        objOFD.Filter = "IE Favorites Directory | *.*"
        objOFD.FilterIndex = 1
        objOFD.RestoreDirectory = True
        objOFD.FileName = strFileName
        objOFD.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Favorites)
        objOFD.Title = "Select Internet Explorer Favorites Directory"
        objOFD.Multiselect = False

        Try

            If objOFD.ShowDialog() = DialogResult.OK Then

                strBookmarkDirectory = objOFD.FileName

                SetRegistryKey("IEDir", strBookmarkDirectory)
                ckbInternetExplorer.Enabled = True
                ckbInternetExplorer.ForeColor = System.Drawing.Color.Black
                pbViewIEDir.Visible = True

            End If

        Catch ex As Exception
            Throw ex

        End Try

    End Sub

    Private Sub pbViewNS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbViewNS.Click

        Dim objOFD As New OpenFileDialog
        Dim chrSeparator As Char
        Dim strFileName As String
        Dim intIndex As Integer
        Dim strBookmarkDirectory As String
        Dim strNetscapeDir As String

        chrSeparator = IO.Path.DirectorySeparatorChar
        strFileName = "bookmarks.html"
        strNetscapeDir = ""

        objOFD.InitialDirectory = System.Environment.CurrentDirectory
        objOFD.Filter = "Netscape bookmarks file (bookmarks.html) | bookmarks.html"
        objOFD.FilterIndex = 1
        objOFD.RestoreDirectory = True
        objOFD.FileName = strFileName
        ' The dialog starts in the folder the Netscape browser object reports. Cancel leaves
        ' NetscapeDir and the check box unchanged.
        objOFD.InitialDirectory = mobNSBrowser.GetNSFavoritesDir
        objOFD.Title = "Select Netscape Bookmarks Storage Directory"
        objOFD.Multiselect = False

        Try

            If objOFD.ShowDialog() = DialogResult.OK Then
                ' Cuts the path at the last path separator to keep the folder; for example
                ' "C:\Profiles\a\bookmarks.html" gives "C:\Profiles\a".
                intIndex = objOFD.FileName.LastIndexOf(chrSeparator)
                strBookmarkDirectory = objOFD.FileName.Remove(intIndex)
                strNetscapeDir = DeleteTrailing(strBookmarkDirectory, chrSeparator)

                ' Saving the folder also re-enables a box that ConfigBrowserVersions disabled, and
                ' shows the view-folder icon.
                SetRegistryKey("NetscapeDir", strNetscapeDir)
                ckbNetscape.Enabled = True
                ckbNetscape.ForeColor = System.Drawing.Color.Black
                pbViewNSDir.Visible = True

            End If

        Catch ex As Exception
            Throw ex

        End Try

    End Sub

    Private Sub pbViewMZ_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbViewMZ.Click

        Dim objOFD As New OpenFileDialog
        Dim chrSeparator As Char
        Dim strFileName As String
        Dim intIndex As Integer
        Dim strBookmarkDirectory As String
        Dim strMozillaDir As String

        chrSeparator = IO.Path.DirectorySeparatorChar
        strFileName = "bookmarks.html"
        strMozillaDir = ""

        objOFD.InitialDirectory = System.Environment.CurrentDirectory
        objOFD.Filter = "Mozilla bookmarks file (bookmarks.html) | bookmarks.html"
        objOFD.FilterIndex = 1
        objOFD.RestoreDirectory = True
        objOFD.FileName = strFileName
        objOFD.InitialDirectory = mobMZBrowser.GetMZFavoritesDir
        objOFD.Title = "Select Mozilla Bookmarks Storage Directory"
        objOFD.Multiselect = False

        Try

            If objOFD.ShowDialog() = DialogResult.OK Then
                ' Cuts the path at the last separator, as the Netscape handler does, and stores
                ' the result as MozillaDir.
                intIndex = objOFD.FileName.LastIndexOf(chrSeparator)
                strBookmarkDirectory = objOFD.FileName.Remove(intIndex)
                strMozillaDir = DeleteTrailing(strBookmarkDirectory, chrSeparator)
                SetRegistryKey("MozillaDir", strMozillaDir)
                ckbMozilla.Enabled = True
                ckbMozilla.ForeColor = System.Drawing.Color.Black
                pbViewMZDir.Visible = True

            End If

        Catch ex As Exception
            Throw ex

        End Try

    End Sub

    Private Sub pbViewFF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbViewFF.Click

        Dim objOFD As New OpenFileDialog
        Dim chrSeparator As Char
        Dim strFileName As String
        Dim intIndex As Integer
        Dim strBookmarkDirectory As String
        Dim strFirefoxDir As String

        chrSeparator = IO.Path.DirectorySeparatorChar
        strFileName = "bookmarks.html"
        strFirefoxDir = ""

        objOFD.InitialDirectory = System.Environment.CurrentDirectory
        objOFD.Filter = "Firefox bookmarks file (bookmarks.html) | bookmarks.html"
        objOFD.FilterIndex = 1
        objOFD.RestoreDirectory = True
        objOFD.FileName = strFileName
        objOFD.InitialDirectory = mobFFBrowser.GetFFFavoritesDir
        objOFD.Title = "Select Firefox Bookmarks Storage Directory"
        objOFD.Multiselect = False

        Try

            If objOFD.ShowDialog() = DialogResult.OK Then
                ' Cuts the path the same way and stores it as FirefoxDir. The dialog starts in the
                ' folder the Firefox browser object reports.
                intIndex = objOFD.FileName.LastIndexOf(chrSeparator)
                strBookmarkDirectory = objOFD.FileName.Remove(intIndex)
                strFirefoxDir = DeleteTrailing(strBookmarkDirectory, chrSeparator)
                SetRegistryKey("FirefoxDir", strFirefoxDir)
                ckbFirefox.Enabled = True
                ckbFirefox.ForeColor = System.Drawing.Color.Black
                pbViewFFDir.Visible = True

            End If

        Catch ex As Exception
            Throw ex

        End Try

    End Sub

    ''' <summary>
    ''' Works like the other browser pickers, except that Opera's file is bookmarks.adr rather than
    ''' bookmarks.html.
    ''' </summary>
    Private Sub pbViewOP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbViewOP.Click

        Dim objOFD As New OpenFileDialog
        Dim chrSeparator As Char
        Dim strFileName As String
        Dim intIndex As Integer
        Dim strBookmarkDirectory As String
        Dim strOperaDir As String

        chrSeparator = IO.Path.DirectorySeparatorChar
        strFileName = "bookmarks.adr"
        strOperaDir = ""

        objOFD.InitialDirectory = System.Environment.CurrentDirectory
        objOFD.Filter = "Opera bookmarks file (bookmarks.adr) | bookmarks.adr"
        objOFD.FilterIndex = 1
        objOFD.RestoreDirectory = True
        objOFD.FileName = strFileName
        objOFD.InitialDirectory = mobOPBrowser.GetOPFavoritesDir
        objOFD.Title = "Select Opera Bookmarks Storage Directory"
        objOFD.Multiselect = False

        Try

            If objOFD.ShowDialog() = DialogResult.OK Then
                intIndex = objOFD.FileName.LastIndexOf(chrSeparator)
                strBookmarkDirectory = objOFD.FileName.Remove(intIndex)
                strOperaDir = DeleteTrailing(strBookmarkDirectory, chrSeparator)
                SetRegistryKey("OperaDir", strOperaDir)
                ckbOpera.Enabled = True
                ckbOpera.ForeColor = System.Drawing.Color.Black
                pbViewOPDir.Visible = True

            End If

        Catch ex As Exception
            Throw ex

        End Try

    End Sub

    ''' <summary>
    ''' The registry keeps the seconds as text, while the global holds milliseconds, so 45 gives
    ''' 45000.
    ''' </summary>
    Private Sub nudDelayTime_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudDelayTime.ValueChanged

        If blnFormLoaded Then
            SetRegistryKey("AutoHideDelay", nudDelayTime.Value.ToString)
            gintAutoHideDelay = nudDelayTime.Value * 1000

        End If

    End Sub

    ''' <summary>
    ''' Sets this thread's UI culture from the stored Language name, such as "de-DE". The
    ''' CultureInfo constructor throws for a name it does not know.
    ''' </summary>
    Friend Sub UpdateUICulture()
        Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo(CStr(GetRegistryKey("Language")))
    End Sub

    ''' <summary>
    ''' Each index maps to one culture name, which is applied at once through SetUICulture and
    ''' stored for the next start; Settings_Load maps the same names back. Indexes with no case,
    ''' such as Chinese and Japanese, change nothing but still set the restart flag.
    ''' </summary>
    Private Sub cboLanguage_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboLanguage.SelectedIndexChanged

        If blnFormLoaded Then
            If cboLanguage.Text IsNot Nothing Then

                Select Case cboLanguage.SelectedIndex
                    Case Language.English
                        SetUICulture("en-US")
                        SetRegistryKey("Language", "en-US")
                    Case Language.French
                        SetUICulture("fr-FR")
                        SetRegistryKey("Language", "fr-FR")
                    Case Language.Italian
                        SetUICulture("it-IT")
                        SetRegistryKey("Language", "it-IT")
                    Case Language.Russian
                        SetUICulture("ru-RU")
                        SetRegistryKey("Language", "ru-RU")
                    Case Language.Portuguese
                        SetUICulture("pt-BR")
                        SetRegistryKey("Language", "pt-BR")
                    Case Language.Dutch
                        SetUICulture("nl-NL")
                        SetRegistryKey("Language", "nl-NL")
                    Case Language.Danish
                        SetUICulture("da-DK")
                        SetRegistryKey("Language", "da-DK")
                    Case Language.German
                        SetUICulture("de-DE")
                        SetRegistryKey("Language", "de-DE")
                    Case Language.Czech
                        SetUICulture("cs-CZ")
                        SetRegistryKey("Language", "cs-CZ")
                    Case Language.Spanish
                        SetUICulture("es-ES")
                        SetRegistryKey("Language", "es-ES")
                End Select

                blnLanguageChanged = True

            End If

        End If

    End Sub

    ''' <summary>
    ''' For either fixed server, Root and Server are written with the scheme ckbUseSSL selects. If a
    ''' connection is available, the credentials are tested, and any answer other than "OK" is shown
    ''' and the previous Root restored. With no connection, the new server is kept untested. The
    ''' previous Root is captured before any write.
    ''' </summary>
    Private Sub cboServer_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboServer.SelectedIndexChanged

        Dim strPreviousServer As String = GetRegistryKey("Root")

        If blnFormLoaded Then

            If String.Compare(cboServer.Text, "www.mainsite.example") = 0 Then

                txtbURI.Visible = False
                lblURI.Visible = False
                If ckbUseSSL.Checked Then
                    SetRegistryKey("Root", "https://www.mainsite.example")
                    SetRegistryKey("Server", "https://www.mainsite.example")
                Else
                    SetRegistryKey("Root", "http://www.mainsite.example")
                    SetRegistryKey("Server", "http://www.mainsite.example")
                End If

                Dim strTestStatus As String = ""

                If Server.IsConnectionAvailable_New = True Then
                    strTestStatus = Server.TestUserCredentials
                    If String.Compare(strTestStatus, "OK") = 0 Then
                        'Nothing to do
                    Else
                        MsgBox(My.Resources.Language.FailedToConnectToBookmarksSyncServer + " - " + strTestStatus, MsgBoxStyle.Critical)
                        If Not strPreviousServer Is Nothing Then
                            SetRegistryKey("Root", strPreviousServer)
                            SetRegistryKey("Server", strPreviousServer)
                        End If
                    End If
                End If


            ElseIf String.Compare(cboServer.Text, "www.altsite.example") = 0 Then

                txtbURI.Visible = False
                lblURI.Visible = False
                If ckbUseSSL.Checked Then
                    SetRegistryKey("Root", "https://www.altsite.example")
                    SetRegistryKey("Server", "https://www.altsite.example")
                Else
                    SetRegistryKey("Root", "http://www.altsite.example")
                    SetRegistryKey("Server", "http://www.altsite.example")
                End If
                Dim strTestStatus As String = ""

                If Server.IsConnectionAvailable_New = True Then
                    strTestStatus = Server.TestUserCredentials
                    If String.Compare(strTestStatus, "OK") = 0 Then
                        'Do nothing
                    Else
                        MsgBox(My.Resources.Language.FailedToConnectToBookmarksSyncServer + " - " + strTestStatus, MsgBoxStyle.Critical)
                        If Not strPreviousServer Is Nothing Then
                            SetRegistryKey("Root", strPreviousServer)
                            SetRegistryKey("Server", strPreviousServer)
                            ' After a failed switch to the second server, the combo returns to
                            ' item 0. That re-enters this handler, which switches to the first
                            ' server and tests it.
                            cboServer.SelectedIndex = 0
                        End If
                    End If
                End If

            Else
                ' The custom choice only shows the URI box; txtbURI_Validated saves the address
                ' once the box loses focus.
                txtbURI.Visible = True
                lblURI.Visible = True

            End If

        End If

    End Sub



    Private Sub txtbURI_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtbURI.Validated


        If blnFormLoaded Then
            If txtbURI.Text <> "" Then
                If Not txtbURI.Text.StartsWith("http") Then
                    If ckbUseSSL.Checked = True Then
                        SetRegistryKey("Root", "https://" + txtbURI.Text)
                        SetRegistryKey("Server", "https://" + txtbURI.Text)
                    Else
                        SetRegistryKey("Root", "http://" + txtbURI.Text)
                        SetRegistryKey("Server", "http://" + txtbURI.Text)
                    End If
                Else
                    SetRegistryKey("Root", txtbURI.Text)
                    SetRegistryKey("Server", txtbURI.Text)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Opens the user's Favorites folder rather than the stored IEDir. Each of the other
    ''' view-folder icons opens the folder its browser object reports.
    ''' </summary>
    Private Sub pbViewIEDir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbViewIEDir.Click

        OpenFolder(Environment.GetFolderPath(Environment.SpecialFolder.Favorites))

    End Sub

    Private Sub pbViewNSDir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbViewNSDir.Click

        OpenFolder(mobNSBrowser.GetNSFavoritesDir)

    End Sub

    Private Sub pbViewMZDir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbViewMZDir.Click

        OpenFolder(mobMZBrowser.GetMZFavoritesDir)

    End Sub

    Private Sub pbViewFFDir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbViewFFDir.Click

        OpenFolder(mobFFBrowser.GetFFFavoritesDir)

    End Sub

    Private Sub pbViewOPDir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbViewOPDir.Click

        OpenFolder(mobOPBrowser.GetOPFavoritesDir)

    End Sub

    Private Sub llServerSyncInfo_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llServerSyncInfo.LinkClicked

        OpenDocument(GetServerURI() & CStr(llServerSyncInfo.Tag))

    End Sub

    Private Sub llBrowserInfo_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llBrowserInfo.LinkClicked

        OpenDocument(GetServerURI() & CStr(llBrowserInfo.Tag))

    End Sub

    ''' <summary>
    ''' Converts minutes to milliseconds: 90 gives 90 * 60000 = 5400000. The value is stored, copied
    ''' into glngAutoSyncInterval and applied to mobTimer at once. gdtLastSync is reset to now, so
    ''' the new interval counts from this change.
    ''' </summary>
    Private Sub nudSyncInterval_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudSyncInterval.ValueChanged

        If blnFormLoaded Then

            If nudSyncInterval IsNot Nothing Then
                Dim lngIdleTime As Long

                gdtLastSync = Now()
                lngIdleTime = CLng(nudSyncInterval.Value * 60000)

                SetRegistryKey("UIdleTime", lngIdleTime.ToString)
                glngAutoSyncInterval = lngIdleTime

                mobTimer.Interval = glngAutoSyncInterval
                blnSyncIntervalChanged = True

            End If

            ' For non-subscribers the minimum is raised to 60. The up-down then lifts any lower
            ' value to 60, which fires this handler again. The upsell notice appears once, and
            ' only when the value is 60.
            If SubscriptionValid() = False Then
                nudSyncInterval.Minimum = 60 'idle time of 60 minutes for free version

                If blnDisplaySubInvite = True And nudSyncInterval.Value = 60 Then
                    blnDisplaySubInvite = False
                    ShowNotice("Do you want to auto-sync more often?  You can sync every few minutes with the premium version, click this link for more info.", 15, AddTrailing(CStr(GetRegistryKey("Root")), "/"c) + "common/presales.php", "")
                End If


            End If


        End If

    End Sub

    ''' <summary>
    ''' For non-subscribers the box is forced off when focus leaves it. Once the invite has been
    ''' shown, this change raises CheckStateChanged, which stores EnableSSL as "False" and an http
    ''' Root.
    ''' </summary>
    Private Sub ckbUseSSL_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckbUseSSL.LostFocus

        If SubscriptionValid() = False Then


            ckbUseSSL.CheckState = CheckState.Unchecked
        End If

    End Sub

    ''' <summary>
    ''' Clicking the tab strip refreshes the bookmark count. For non-subscribers it also reloads the
    ''' interval from "IdleTime", defaulting to 60 * 1000 * 60 = 3600000 ms. When that changes Value
    ''' after load, nudSyncInterval_ValueChanged runs, writes UIdleTime, updates the timer and
    ''' resets gdtLastSync.
    ''' </summary>
    Private Sub tctlSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tctlSettings.Click

        If BookmarkCount(BrowserType.MasterSet) > 0 Then
            txtbIEBookmarksCount.Text = BookmarkCount(BrowserType.MasterSet).ToString()
        Else
            txtbIEBookmarksCount.Text = ""

        End If

        If SubscriptionValid() = False Then
            nudSyncInterval.Minimum = 60 'idle time of 60 minutes for free version
            Dim strIdleTime As String

            strIdleTime = CStr(GetRegistryKey("IdleTime"))

            If String.Compare(strIdleTime, "") <> 0 Then
                glngAutoSyncInterval = CLng(strIdleTime)
                nudSyncInterval.Value = CInt(glngAutoSyncInterval / 60000)
            Else
                nudSyncInterval.Value = 60
                glngAutoSyncInterval = 60 * 1000 * 60

            End If
        End If

    End Sub

    Private Sub pbViewOPDir_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles pbViewOPDir.MouseHover

        pbViewOPDir.Image.Tag = "Test"

    End Sub

    ''' <summary>
    ''' While gblnInCriticalProcess is True, the new state is neither stored nor applied, although
    ''' the box keeps it.
    ''' </summary>
    Private Sub ckbShowColumns_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckbShowColumns.CheckStateChanged

        If blnFormLoaded = True Then
            If gblnInCriticalProcess = True Then

            Else
                lblPUProgress.Text = My.Resources.Language.PopulatingBookmarkTree
                SetCheckState("ShowColumns", ckbShowColumns.CheckState)

                ' RebuildPopup runs on a new single-threaded-apartment thread. Because
                ' IsBackground is False, the process cannot end while that thread is still
                ' running.
                Dim thdReBuildPopup As New Thread(AddressOf RebuildPopup)
                thdReBuildPopup.SetApartmentState(ApartmentState.STA)
                thdReBuildPopup.IsBackground = False
                thdReBuildPopup.Start()

                ' Pumps messages with DoEvents until the rebuild finishes, so the progress label
                ' repaints while this handler waits. Other events, including further clicks on
                ' this form, can run during the loop.
                While thdReBuildPopup.IsAlive = True
                    Application.DoEvents()

                End While

                lblPUProgress.Text = ""
            End If

        End If

    End Sub

    Private Sub tctlSettings_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tctlSettings.SelectedIndexChanged


    End Sub


End Class
