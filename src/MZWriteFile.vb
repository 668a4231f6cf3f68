' Emits indented definition-list markup for nested lists, keeping depth and indent in shared
' fields that all instances share. OpenList and CloseList must be called in pairs, and each resets
' the indent that OpenTerm and OpenDescription prefix.
Option Strict On
Option Explicit On
Public Class MZWriteFile

    Private Shared mTabDepth As Integer
    Private Shared mTabString As String
    Private sSpacer As String = "    "

    Public ReadOnly Property Indent() As String
        Get
            Indent = mTabString
        End Get
    End Property

    Public Function OpenList() As String
        mTabString = ""
        Dim idx As Integer
        ' Indent uses the depth before the increment, so opening from depth 1 gives four spaces
        ' and leaves depth 2.
        For idx = 1 To mTabDepth
            mTabString = mTabString + sSpacer
        Next
        mTabDepth += 1
        OpenList = mTabString + "<DL><p>" & vbCrLf
    End Function

    Public Function CloseList() As String
        mTabDepth -= 1
        mTabString = ""
        Dim idx As Integer
        ' This leaves depth minus one spacers, and one more is added below, so closing back to
        ' depth 1 gives four spaces, matching its open tag.
        For idx = 2 To mTabDepth
            mTabString = mTabString + sSpacer
        Next
        CloseList = If(mTabDepth > 0, mTabString + sSpacer, "") + "</DL><p>" & vbCrLf
    End Function

    Public Function OpenTerm() As String
        ' Adds no line break, unlike the list tags.
        OpenTerm = mTabString + sSpacer + "<DT>"
    End Function

    Public Function OpenDescription() As String
        OpenDescription = mTabString + "<DD>"
    End Function

    Public Property TabDepth() As Integer
        Get
            TabDepth = mTabDepth
        End Get
        Set(ByVal Value As Integer)
            mTabDepth = Value
            mTabString = ""
            Dim idx As Integer
            For idx = 2 To mTabDepth
                mTabString = mTabString + sSpacer
            Next
        End Set
    End Property

End Class
