Imports System.IO

''' <summary>
''' Reads the values of an INI file such as the Firefox Profiles.ini, without Windows calls.
''' </summary>
Public Class IniFile
    Private mstrPath As String

    Public Sub New(ByVal Path As String)
        mstrPath = Path
    End Sub

    ''' <summary>
    ''' The value of Key in [Section], or DefaultValue when either is missing. Names are compared
    ''' without regard to case, as Windows does.
    ''' </summary>
    Public Function GetString(ByVal Section As String, ByVal Key As String, ByVal DefaultValue As String) As String
        Dim strSection As String = ""
        Dim intPos As Integer
        For Each strLine As String In File.ReadAllLines(mstrPath)
            strLine = strLine.Trim()
            If strLine.StartsWith("[") AndAlso strLine.EndsWith("]") Then
                strSection = strLine.Substring(1, strLine.Length - 2).Trim()
            ElseIf String.Compare(strSection, Section, True) = 0 Then
                intPos = strLine.IndexOf("="c)
                If intPos > 0 AndAlso String.Compare(strLine.Substring(0, intPos).Trim(), Key, True) = 0 Then
                    Return strLine.Substring(intPos + 1).Trim()
                End If
            End If
        Next
        Return DefaultValue
    End Function
End Class
