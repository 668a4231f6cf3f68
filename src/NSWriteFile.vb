''' <summary>
''' Builds indented definition-list markup strings, with the nesting depth and indent string shared
''' by every instance. OpenList and CloseList must be called in matched pairs, and term and
''' description lines take their indent from whatever the latest list call or TabDepth set left.
''' </summary>
Public Class NSWriteFile
    Shared mTabDepth As Integer
    Shared mTabString As String
    Dim sSpacer As String = "    "
    ReadOnly Property Indent() As String
        Get
            Return mTabString
        End Get
    End Property
    Function OpenList() As String
        mTabString = ""
        Dim i As Integer
        For i = 1 To mTabDepth
            mTabString &= sSpacer
        Next i
        mTabDepth = mTabDepth + 1
        Return mTabString & "<DL><p>" & vbCrLf
    End Function
    Function CloseList() As String
        mTabDepth = mTabDepth - 1
        mTabString = ""
        Dim i As Integer
        For i = 2 To mTabDepth
            mTabString &= sSpacer
        Next i
        ' After decrementing to 1, the loop adds nothing and one spacer is prefixed; at 0 the tag
        ' is unindented, matching the outermost OpenList.
        Return If(mTabDepth > 0, mTabString & sSpacer, "") & "</DL><p>" & vbCrLf
    End Function
    Function OpenTerm() As String
        Return mTabString & sSpacer & "<DT>"
    End Function
    Function OpenDescription() As String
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
            Next i
        End Set
    End Property

End Class
