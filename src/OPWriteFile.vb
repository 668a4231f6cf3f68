Option Explicit On


Public Class OPWriteFile
    'Provides Methods for getting the Opera 'standard format' for a bookmark file.

    Private Shared mTabDepth As Int32
    Private Shared mTabString As String
    Private sSpacer As String

    Sub New()
        sSpacer = ControlChars.Tab
    End Sub

    'OPERA GENERIC PROPERTIES

    Public Function Name(ByVal value As String) As String
        Return sSpacer & "NAME=" & value & ControlChars.CrLf
    End Function
    Public Function Order(ByVal value As String) As String
        Return sSpacer & "ORDER=" & value & ControlChars.CrLf
    End Function
    Public Function ID(ByVal value As String) As String
        Return sSpacer & "ID=" & value & ControlChars.CrLf
    End Function
    Public Function Created(ByVal value As String) As String
        'When was the bookmark created or time of when it's added in seconds since 1970.01.01 in GMT. No time zone offset.
        Return sSpacer & "CREATED=" & value & ControlChars.CrLf
    End Function
    Public Function Active(ByVal value As String) As String
        'Is the folder or object active? If this is 0 then it is inactive and its sub-entries will be skipped.
        Return sSpacer & "ACTIVE=" & value & ControlChars.CrLf
    End Function
    Public Function Trash(ByVal value As String) As String
        'Is the object the Trash folder?
        Return sSpacer & "TRASH=" & value & ControlChars.CrLf
    End Function

    'FOLDERS
    Public Function OnPersonalBar(ByVal value As String) As String
        Return sSpacer & "ON PERSONALBAR=" & value & ControlChars.CrLf
    End Function
    Public Function PersonalBarPosition(ByVal value As String) As String
        'Postion on personal bar.
        Return sSpacer & "PERSONALBAR_POS=" & value & ControlChars.CrLf
    End Function
    Public Function Expanded(ByVal value As String) As String
        'Is the folder expanded in the bookmark manager (if it has sub-entries)?
        Return sSpacer & "EXPANDED=" & value & ControlChars.CrLf
    End Function
    Public Function TrashFolder(ByVal value As String) As String
        'Shows if this is the trashcan folder.
        Return sSpacer & "TRASH FOLDER=" & value & ControlChars.CrLf
    End Function

    'BOOKMARKS
    Public Function URL(ByVal value As String) As String
        Return sSpacer & "URL=" & value & ControlChars.CrLf
    End Function

    'METHODS
    Public Function CloseFolder() As String
        'Close your folder with this to complete it
        CloseFolder = "-" & ControlChars.CrLf & ControlChars.CrLf
    End Function
    Public Function OpenFolder() As String
        OpenFolder = "#FOLDER" & ControlChars.CrLf
    End Function
    Public Function OpenURL() As String
        OpenURL = "#URL" & ControlChars.CrLf
    End Function


End Class
