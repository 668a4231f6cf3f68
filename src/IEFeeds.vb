''' <summary>
''' Declares a class with no members, so it holds no state and has no behavior.
''' </summary>
Public Class IEFeeds

End Class
