' Reports local and server bookmark counts and, on OK, saves the user's default merge action. The
' constructor applies the registry language first, and load and disposal both call
' SetWorkingMemory with the same global limits.
Imports PriveTro.modTools
Imports PriveTro.modMain

Public Class frmIntroMerge

    Public Sub New()

        ' Set before InitializeComponent so that controls pick up localized resources when they
        ' are created.
        System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo(CStr(GetRegistryKey("Language")))

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Private Sub frmIntroMerge_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblBookmarks.Text = My.Resources.Language.IntroMerge1 & " " & mobBookmarks.Count.ToString() & " " & My.Resources.Language.IntroMerge2 & " " & mobServerBookmarks.Count.ToString() & " " & My.Resources.Language.IntroMerge3
        SetWorkingMemory(glngMaxMemory, glngMinMemory)
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If ckbDoNotAsk.Checked Then
            ' Overwriting local bookmarks means preferring the server copy, and overwriting the
            ' server means preferring local ones. If no option is checked, no flag is saved.
            If rbMerge.Checked Then
                SetIntroMergeFlag(DefaultMergeAction.AlwaysMergeBookmarks)
            ElseIf rbOverwriteLocal.Checked Then
                SetIntroMergeFlag(DefaultMergeAction.PreferServerBookmarks)
            ElseIf rbOverwriteServer.Checked Then
                SetIntroMergeFlag(DefaultMergeAction.PreferLocalBookmarks)
            End If
        Else
            SetIntroMergeFlag(DefaultMergeAction.AlwaysAsk)
        End If
        Close()
    End Sub

    Private Sub frmIntroMerge_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        SetWorkingMemory(glngMaxMemory, glngMinMemory)
    End Sub
End Class
