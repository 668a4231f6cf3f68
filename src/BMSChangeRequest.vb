''' <summary>
''' Exposes five parameterless Boolean functions. Each one returns its own implicit return variable,
''' and nothing assigns that variable, so every call yields the default False.
''' </summary>
Public Class BMSChangeRequest
    Public Function AddBookmark() As Boolean
        Return AddBookmark
    End Function
    Public Function AddFolder() As Boolean
        Return AddFolder
    End Function
    Public Function RemoveFolder() As Boolean
        Return RemoveFolder
    End Function
    Public Function RemoveBookmark() As Boolean
        Return RemoveBookmark
    End Function
    Public Function Execute() As Boolean
        Return Execute
    End Function

End Class
