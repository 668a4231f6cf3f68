' Loads link entries from files. IEFavorite.Load takes a name from the file name and a URL from
' the file's first "URL=" line. Open launches that URL through Process.Start, and
' IEFavoritesCollection holds entries as a typed list.
Imports System.Diagnostics.Process
Imports System.IO

#Region " IEFavorite Class "

Public Class IEFavorite

    Public Name As String
    Public Url As String

    Public Sub Load(ByVal fileInfo As FileInfo)
        ' "News.url" gives Name "News".
        Name = fileInfo.Name.Substring(0, fileInfo.Name.Length - fileInfo.Extension.Length)
        Dim fs As FileStream = New FileStream(fileInfo.FullName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
        Dim sr As StreamReader = New StreamReader(fs)
        ' If no line starts with "URL=", Url keeps whatever value it had before the call.
        While True
            Dim s As String = sr.ReadLine
            If s Is Nothing Then
                Exit While
            End If
            If s.StartsWith("URL=") Then
                Url = s.Substring(4)
                Exit While
            End If
        End While
        sr.Close()
        fs.Close()
    End Sub

    Public Sub Open()
        Start(Url)
    End Sub

End Class

#End Region

#Region " IEFavoritesCollection Class "

Public Class IEFavoritesCollection : Inherits CollectionBase

    Public Sub Add(ByVal Favorite As IEFavorite)
        List.Add(Favorite)
    End Sub

    Public Sub Remove(ByVal Index As Integer)
        ' Out-of-range indexes are ignored rather than raising an error.
        If Index >= 0 And Index < Count Then
            List.RemoveAt(Index)
        End If
    End Sub

    Default Public ReadOnly Property Item(ByVal Index As Integer) As IEFavorite
        Get
            Return CType(List(Index), IEFavorite)
        End Get
    End Property

End Class

#End Region

<Serializable()> Public Class IEBookmark : Inherits BMSBookmark

    Public Sub New()

    End Sub

End Class
