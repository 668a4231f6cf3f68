Imports System.IO

''' <summary>
''' Watches a browser's bookmark folder and raises one event per kind of change, with the path of
''' the file as the folder to monitor and its name joined by "\", as the browsers build theirs.
''' StopWatch is safe when the watch never started.
''' </summary>
Public Class clsFSW
    Public Event FileChanged(ByVal FullPath As String)
    Public Event FileCreated(ByVal FullPath As String)
    Public Event FileDeleted(ByVal FilePath As String)
    Public Event FileRenamed(ByVal OldFileName As String, ByVal newFileName As String)
    Public Event FileWatchError(ByVal ErrMsg As String)

    Public FolderToMonitor As String = ""
    Public IncludeSubfolders As Boolean
    Private WithEvents mobWatcher As FileSystemWatcher

    Public Sub New()
    End Sub

    Public Sub StartWatch()
        StopWatch()
        If FolderToMonitor = "" OrElse Not Directory.Exists(FolderToMonitor) Then Exit Sub
        mobWatcher = New FileSystemWatcher(FolderToMonitor)
        mobWatcher.IncludeSubdirectories = IncludeSubfolders
        'The browsers' handlers change the tray icon and the state: they run on the UI thread
        mobWatcher.SynchronizingObject = PopupControl
        mobWatcher.NotifyFilter = NotifyFilters.FileName Or NotifyFilters.DirectoryName Or NotifyFilters.LastWrite Or NotifyFilters.Size
        mobWatcher.EnableRaisingEvents = True
    End Sub

    Public Sub StopWatch()
        If mobWatcher Is Nothing Then Exit Sub
        mobWatcher.EnableRaisingEvents = False
        mobWatcher.Dispose()
        mobWatcher = Nothing
    End Sub

    Private Sub mobWatcher_Changed(ByVal sender As Object, ByVal e As FileSystemEventArgs) Handles mobWatcher.Changed
        RaiseEvent FileChanged(AddTrailing(FolderToMonitor, "\"c) & e.Name)
    End Sub

    Private Sub mobWatcher_Created(ByVal sender As Object, ByVal e As FileSystemEventArgs) Handles mobWatcher.Created
        RaiseEvent FileCreated(AddTrailing(FolderToMonitor, "\"c) & e.Name)
    End Sub

    Private Sub mobWatcher_Deleted(ByVal sender As Object, ByVal e As FileSystemEventArgs) Handles mobWatcher.Deleted
        RaiseEvent FileDeleted(AddTrailing(FolderToMonitor, "\"c) & e.Name)
    End Sub

    Private Sub mobWatcher_Renamed(ByVal sender As Object, ByVal e As RenamedEventArgs) Handles mobWatcher.Renamed
        RaiseEvent FileRenamed(AddTrailing(FolderToMonitor, "\"c) & e.OldName, AddTrailing(FolderToMonitor, "\"c) & e.Name)
    End Sub

    Private Sub mobWatcher_Error(ByVal sender As Object, ByVal e As ErrorEventArgs) Handles mobWatcher.Error
        RaiseEvent FileWatchError(e.GetException().Message)
    End Sub
End Class
