' Writes messages to the Windows event log or to a text log, and writes shortcut files; each call
' opens and closes its own writer.
Option Strict On
Option Explicit On 

Imports System.Diagnostics
Imports System.IO


Public Class BMSLog

    Public Sub New()

    End Sub

    Public Function WriteToEventLog(ByVal strMsg As String, ByVal strErrMsg As String) As Boolean
        Dim objEventLog As New EventLog
        ' The first call registers the "PriveTro" source under its own "PriveTro Log".
        If EventLog.SourceExists("PriveTro") = False Then
            EventLog.CreateEventSource("PriveTro", "PriveTro Log")
        End If

        'Event log

        objEventLog.Source = "PriveTro"

        objEventLog.WriteEntry(strMsg & "  Time:" & TimeOfDay, EventLogEntryType.Information)
    End Function

    Public Function ToSyncITLog(ByVal message As String) As Boolean
        ' A relative name, so the file is appended in the current working directory.
        Dim objLogFile As StreamWriter = File.AppendText("SyncIT.log")

        Select Case message
            Case "-"
                objLogFile.WriteLine("---------------------------")
            Case ""
                objLogFile.WriteLine(vbCrLf)
            Case Else
                ' "{000}" is just placeholder zero, so 7 ms prints as "7".
                objLogFile.WriteLine(Now.ToShortDateString & " " & Now.ToLongTimeString & ":" & String.Format("{000}", Now.Millisecond.ToString) & " - " & message)
        End Select

        objLogFile.Close()

    End Function

    Public Function CreateURL(ByVal strPath As String, ByVal strName As String) As Boolean
        Dim swriter As StreamWriter = File.CreateText(strName)
        swriter.WriteLine("[InternetShortcut]" & vbLf & vbCr & "URL=" & strPath)
        swriter.Close()
    End Function

End Class
