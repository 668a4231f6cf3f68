''' <summary>
''' Adds no members to BMSBookmark; the attribute makes it serializable.
''' </summary>
<Serializable()> Public Class NSBookmark
    Inherits BMSBookmark
End Class
