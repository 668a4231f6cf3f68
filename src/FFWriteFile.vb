''' <summary>
''' Produces indented &lt;DL&gt;&lt;p&gt; list markup, keeping nesting depth and indent in shared
''' fields, so every instance sees the same level. OpenList indents by the current depth and then
''' deepens it, while CloseList first lowers it. Balanced calls from depth 0 (OpenList, OpenList,
''' CloseList) give "&lt;DL&gt;&lt;p&gt;", then four spaces plus "&lt;DL&gt;&lt;p&gt;", then four
''' spaces plus "&lt;/DL&gt;&lt;p&gt;".
''' </summary>
Public Class FFWriteFile

    Private Shared mTabDepth As Integer
    Private Shared mTabString As String
    Private sSpacer As String = "    "

    Public ReadOnly Property Indent() As String
        Get
            Return mTabString
        End Get
    End Property

    Public Function OpenList() As String
        mTabString = ""
        Dim i As Integer
        For i = 1 To mTabDepth
            mTabString &= sSpacer
        Next
        mTabDepth += 1
        Return mTabString & "<DL><p>" & vbNewLine
    End Function

    Public Function CloseList() As String
        mTabDepth -= 1
        mTabString = ""
        Dim i As Integer
        For i = 2 To mTabDepth
            mTabString &= sSpacer
        Next
        Return If(mTabDepth > 0, mTabString & sSpacer, "") & "</DL><p>" & vbNewLine
    End Function

    Public Function OpenTerm() As String
        ' Terms sit one spacer deeper than the indent left by the last OpenList, CloseList or
        ' TabDepth set.
        Return mTabString & sSpacer & "<DT>"
    End Function

    Public Function OpenDescription() As String
        Return mTabString & "<DD>"
    End Function

    Public Property TabDepth() As Integer
        Get
            Return mTabDepth
        End Get
        Set(ByVal Value As Integer)
            mTabDepth = Value
            mTabString = ""
            Dim i As Integer
            For i = 2 To mTabDepth
                mTabString &= sSpacer
            Next
        End Set
    End Property

End Class
