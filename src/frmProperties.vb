' Shows a bookmark's .url file from the user's Favorites folder in a dialog placed near the mouse
' pointer and kept inside the working area. DisplayInfo builds the file path from the bookmark's
' Path and Name. It then fills the fields from the bookmark and from a BMSFileSystem built on that
' file. SetWorkingMemory is called with the same global limits on load and on dispose.
Imports System.IO
Public Class frmProperties

    Private Sub frmProperties_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Place form at the mouse position, kept inside the working area
        With Me
            ' Puts the form's bottom-right corner at the pointer. The checks below clamp left
            ' before right and top before bottom, so a form wider than the area ends flush with
            ' the right edge.
            .Left = (MousePosition.X - Me.Width)
            .Top = (MousePosition.Y - Me.Height)
        End With

        If Me.Left < SystemInformation.WorkingArea.Left Then
            Me.Left = SystemInformation.WorkingArea.Left
        End If
        If Me.Left + Me.Width > SystemInformation.WorkingArea.Right Then
            Me.Left = SystemInformation.WorkingArea.Right - Me.Width
        End If

        If Me.Top < SystemInformation.WorkingArea.Top Then
            Me.Top = SystemInformation.WorkingArea.Top
        End If

        If Me.Top + Me.Height > SystemInformation.WorkingArea.Bottom Then
            Me.Top = SystemInformation.WorkingArea.Bottom - Me.Height
        End If

        SetWorkingMemory(glngMaxMemory, glngMinMemory)
    End Sub

    Friend Sub DisplayInfo(ByVal bookmark As BMSBookmark)
        Dim _file As String
        ' A Path of "\" means the Favorites root, so no subfolder is inserted; Name "News" gives
        ' Favorites\News.url.
        If bookmark.Path.Equals("\") Then
            _file = AddTrailing(System.Environment.GetFolderPath(Environment.SpecialFolder.Favorites), "\"c) & bookmark.Name & ".url"
        Else
            _file = AddTrailing(System.Environment.GetFolderPath(Environment.SpecialFolder.Favorites), "\"c) & AddTrailing(bookmark.Path, "\"c) & bookmark.Name & ".url"
        End If
        Dim BMSFileInfo As BMSFileSystem
        Try
            ' If the file is missing, nothing is filled in and no message appears. A
            ' FileNotFoundException is also swallowed, while other exceptions show a critical
            ' message box.
            If File.Exists(_file) = True Then
                BMSFileInfo = New BMSFileSystem(_file)
                If BMSFileInfo IsNot Nothing Then
                    txtbLocation.Text = _file
                    txtbURL.Text = bookmark.URL
                    lblCreateDate.Text = BMSFileInfo.Created.ToLongDateString
                    lblAccessDate.Text = BMSFileInfo.Accessed.ToLongDateString
                    txtbName.Text = bookmark.Name
                    txtbName2.Text = bookmark.Name
                    ' Both figures are the same raw Length value.
                    txtbSize.Text = BMSFileInfo.Length.ToString & " bytes" & " (" & BMSFileInfo.Length.ToString & " bytes)"
                End If
            End If
        Catch notfoundEx As FileNotFoundException
        Catch ex As Exception
            MsgBox(ex.Message.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub frmProperties_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        SetWorkingMemory(glngMaxMemory, glngMinMemory)
    End Sub

End Class
