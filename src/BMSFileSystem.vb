' Wraps one path as either a directory or a file, choosing once in the constructor by whether the
' path has an extension. Exactly one info object is kept alongside a flag, and Delete, Exists,
' FullName and Name dispatch on that flag.
Option Strict On
Option Explicit On 

Imports System.IO
Imports System.Runtime.Serialization.Formatters.Soap.SoapFormatter
Imports Microsoft.Win32


Public Class BMSFileSystem
Inherits FileSystemInfo

    Private mobjFileInfo As FileInfo
    Private mobjDirectoryInfo As DirectoryInfo
    ''' <summary>
    ''' Defaults to True, so a path without an extension stays a directory.
    ''' </summary>
    Private mblnIsDirectory As Boolean = True

    Public Sub New(ByVal xstrFilePath As String)

        Try
            ' Built first only to read the extension: "C:\data\notes.txt" gives ".txt" and becomes
            ' a file, while "C:\data" gives "" and stays a directory.
            mobjDirectoryInfo = New DirectoryInfo(xstrFilePath)
            'if directory is '.ext' then is a file
            If mobjDirectoryInfo.Extension.Length > 0 Then
                mblnIsDirectory = False
                mobjDirectoryInfo = Nothing
                mobjFileInfo = New FileInfo(xstrFilePath)
            End If
        Catch ex As Exception
            ' A bad path is written to the console and swallowed, which can leave neither info
            ' object set.
            Console.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Length, Created and Accessed read the file object, which is set only when the path had an
    ''' extension.
    ''' </summary>
    Public ReadOnly Property Length() As Long
        Get
            Return mobjFileInfo.Length
        End Get
    End Property
    Public ReadOnly Property Created() As DateTime
        Get
            Return mobjFileInfo.CreationTime
        End Get
    End Property
    Public ReadOnly Property Accessed() As DateTime
        Get
            Return mobjFileInfo.LastAccessTime
        End Get
    End Property

    Public Overrides Sub Delete()

        If mblnIsDirectory Then
            ' DirectoryInfo.Delete with no argument removes only an empty directory.
            mobjDirectoryInfo.Delete()
        Else
            mobjFileInfo.Delete()
        End If

    End Sub

    Public Overrides ReadOnly Property Exists() As Boolean
        Get
            If mblnIsDirectory Then Return mobjDirectoryInfo.Exists
            Return mobjFileInfo.Exists
        End Get
    End Property


    Public Overrides ReadOnly Property FullName() As String
        Get
            If mblnIsDirectory Then
                Return mobjDirectoryInfo.FullName
            Else
                Return mobjFileInfo.FullName
            End If
        End Get
    End Property


    Public Overrides ReadOnly Property Name() As String
        Get
            If mblnIsDirectory Then
                Return mobjDirectoryInfo.Name
            Else
                Return mobjFileInfo.Name
            End If
        End Get
    End Property

    Public ReadOnly Property IsDirectory() As Boolean
        Get
            Return mblnIsDirectory
        End Get
    End Property

    Public ReadOnly Property IsFile() As Boolean
        Get
            Return (mblnIsDirectory = False)
        End Get
    End Property

End Class
