''' <summary>
''' Produces indented HTML definition-list markup, one tag at a time. Depth and indent are Shared,
''' so every instance writes at the same nesting level. OpenList and CloseList must be called in
''' matched pairs. OpenTerm and OpenDescription indent from whatever the last list call or TabDepth
''' set left.
''' </summary>
Public Class CMWriteFile
	Private Shared mTabDepth As Integer
	Private Shared mTabString As String
    Private sSpacer As String = "    "

    Public Sub New()

    End Sub
    Public ReadOnly Property Indent() As String
        Get
            Return mTabString
        End Get
    End Property

	Public Function OpenList() As String
		mTabString = ""
		For iCount As Integer = 1 To mTabDepth
			mTabString += sSpacer
		Next
		mTabDepth += 1
		Return mTabString + "<DL><p>" + vbCrLf
	End Function

	Public Function CloseList() As String
		mTabDepth -= 1
		mTabString = ""
		For iCount As Integer = 2 To mTabDepth
			mTabString += sSpacer
		Next
		' Closing from depth 2 leaves depth 1 and one spacer. Closing the outermost list leaves
		' depth 0 and no indent.
		Return If(mTabDepth > 0, mTabString + sSpacer, "") + "</DL><p>" + vbCrLf
	End Function

	Public Function OpenTerm() As String
		Return mTabString + sSpacer + "<DT>"
	End Function

	Public Function OpenDescription() As String
		Return mTabString + "<DD>"
	End Function

	Public Property TabDepth() As Integer
		Get
            Return mTabDepth
		End Get

		Set(ByVal Value As Integer)
            mTabDepth = Value
            mTabString = ""
            ' The indent is Value minus one spacers, the same indent CloseList leaves.
            For iCount As Integer = 2 To mTabDepth
                mTabString += sSpacer
            Next
		End Set
	End Property

End Class

<Serializable()> Public Class CMBookmark
    Inherits BMSBookmark
	Public Sub New()
        MyBase.new()
	End Sub

End Class

<Serializable()> Public Class FFBookmark
    Inherits BMSBookmark
    Public Sub New()
        MyBase.new()
    End Sub

End Class
