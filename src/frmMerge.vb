' Tells the user how many bookmarks are already stored on the server, and closes on OK without
' recording any choice. The registry language is applied before controls are built, and
' SetWorkingMemory is called on both load and disposal.
Imports PriveTro.modTools
Imports PriveTro.modMain

Public Class frmMerge

    Public Sub New()

        System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo(CStr(GetRegistryKey("Language")))

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Private Sub frmMerge_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblBookmarks.Text = My.Resources.Language.YouHave & " " & mobServerBookmarks.Count.ToString() & " " & My.Resources.Language.BookmarksAlreadyStored
        SetWorkingMemory(glngMaxMemory, glngMinMemory)
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Close()
    End Sub

    Private Sub frmMerge_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        SetWorkingMemory(glngMaxMemory, glngMinMemory)
    End Sub
End Class
