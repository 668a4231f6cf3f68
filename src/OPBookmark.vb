''' <summary>
''' Adds no members, so it behaves exactly as BMSBookmark.
''' </summary>
Public Class OPBookmark
    Inherits BMSBookmark
End Class
