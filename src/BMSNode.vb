''' <summary>
''' Holds a node's name, path and parent as plain string properties with no checks, so any of them
''' may be Nothing.
''' </summary>
Public Class BMSNode
    Private mstrNodeName As String
    Private mstrNodePath As String
    ''' <summary>
    ''' The parent is stored as a string, not as a reference to another BMSNode.
    ''' </summary>
    Private mstrNodeParent As String

    Public Property name() As String
        Get
            Return mstrNodeName
        End Get
        Set(ByVal Value As String)
            mstrNodeName = Value
        End Set
    End Property

    Public Property parent() As String
        Get
            Return mstrNodeParent
        End Get
        Set(ByVal Value As String)
            mstrNodeParent = Value
        End Set
    End Property
    Public Property path() As String
        Get
            Return mstrNodePath
        End Get
        Set(ByVal Value As String)
            mstrNodePath = Value
        End Set
    End Property

End Class
