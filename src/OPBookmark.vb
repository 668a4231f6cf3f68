''' <summary>
''' Serializable bookmark type that adds nothing to what BMSBookmark provides.
''' </summary>
<Serializable()> Public Class OPBookmark
    Inherits BMSBookmark
End Class
