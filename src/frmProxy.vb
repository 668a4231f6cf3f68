Imports System.Threading
Imports System.ComponentModel
Public Class frmProxy

    Public Sub New()
        ' The UI culture is set from the stored language before InitializeComponent, so localized
        ' control text loads in that language.
        Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo(CStr(GetRegistryKey("Language")))
        InitializeComponent()
    End Sub

    Private Sub frmProxy_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        txtbProxyUser.Text = CStr(GetRegistryKey("ProxyUser"))
        txtbProxyPassword.Text = CStr(GetRegistryKey("ProxyPass"))
        txtbProxyServer.Text = CStr(GetRegistryKey("HTTPProxy"))
        ' The realm is always filled from the current Windows domain name and is never read from
        ' or written to the registry.
        txtbProxyRealm.Text = Environment.UserDomainName.ToString
        SetWorkingMemory(glngMaxMemory, glngMinMemory)
        Dim strTemp As String = ""

        strTemp = CStr(GetRegistryKey("ProxyAutoSync"))
        ' Only the exact, case-sensitive text "True" checks the box; an empty or any other stored
        ' value leaves it unchecked.
        If String.Compare(strTemp, "True") = 0 Then
            ' Setting Checked here can raise CheckedChanged, which writes the same value back to
            ' the registry.
            chkContinueAutomaticSync.Checked = True
        Else
            chkContinueAutomaticSync.Checked = False
        End If
        strTemp = CStr(GetRegistryKey("ProxyPass"))
        ' A non-empty stored password is taken to mean the user chose to save it.
        If strTemp.Length > 0 Then
            ckbSavePassword.Checked = True
        Else
            ckbSavePassword.Checked = False
        End If
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.Close()
    End Sub

    Private Sub txtbProxyPassword_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtbProxyPassword.Validated
        ' The password is passed on whenever the box loses focus after validation, whether or not
        ' saving is chosen.
        SetProxyPassword(txtbProxyPassword.Text)
    End Sub

    Private Sub txtbProxyUser_Validating(ByVal sender As Object, ByVal e As CancelEventArgs) Handles txtbProxyUser.Validating
        ' The user name is stored during Validating; e.Cancel is never set, so the input is always
        ' accepted.
        SetRegistryKey("ProxyUser", txtbProxyUser.Text)
    End Sub

    Private Sub chkContinueAutomaticSync_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkContinueAutomaticSync.CheckedChanged
        'If the user wants to continue automatic synchronization this is enabled with true,
        'Otherwise false will be set. 
        If chkContinueAutomaticSync.Checked Then
            SetRegistryKey("ProxyAutoSync", "True")
        Else
            SetRegistryKey("ProxyAutoSync", "False")
        End If
    End Sub

    Private Sub ckbSavePassword_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckbSavePassword.CheckedChanged
        If ckbSavePassword.Checked Then
            ' Only the password text present at the moment of checking is stored.
            SetRegistryKey("ProxyPass", txtbProxyPassword.Text)
        Else
            ' Storing an empty password makes the box start unchecked on the next load.
            SetRegistryKey("ProxyPass", "")
        End If
    End Sub

    Private Sub frmProxy_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        SetWorkingMemory(glngMaxMemory, glngMinMemory)
    End Sub

    Private Sub txtbProxyServer_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtbProxyServer.Validated
        If Not txtbProxyServer.Text Is Nothing Then
            SetRegistryKey("HTTPProxy", txtbProxyServer.Text)
        End If
    End Sub
End Class
