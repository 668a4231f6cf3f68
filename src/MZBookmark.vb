''' <summary>
''' Serializable bookmark type that adds no members to its BMSBookmark base.
''' </summary>
<System.Serializable()> _
Public Class MZBookmark
    Inherits BMSBookmark

    ''' <summary>
    ''' Takes no arguments and runs only the base class's parameterless constructor.
    ''' </summary>
    Public Sub New()
    End Sub
End Class
