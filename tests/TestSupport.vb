Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Microsoft.Win32
Imports PriveTro

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
<Assembly: TestCollectionOrderer("PriveTro.Tests.ProgramFirstOrderer", "PriveTro.Tests")>

''' <summary>
''' The program's tests first: modMain builds the browser objects once, from the registry that
''' the program's fixture seeds, and Exit ends them.
''' </summary>
Public Class ProgramFirstOrderer
    Implements Xunit.ITestCollectionOrderer
    Public Function OrderTestCollections(ByVal testCollections As IEnumerable(Of Xunit.Abstractions.ITestCollection)) As IEnumerable(Of Xunit.Abstractions.ITestCollection) Implements Xunit.ITestCollectionOrderer.OrderTestCollections
        Return testCollections.OrderBy(Function(c) Not c.DisplayName.Contains("ProgramTests"))
    End Function
End Class

''' <summary>
''' Runs the tests of a class in the order of their names.
''' </summary>
Public Class ByNameOrderer
    Implements Xunit.Sdk.ITestCaseOrderer
    Public Function OrderTestCases(Of TTestCase As Xunit.Abstractions.ITestCase)(ByVal testCases As IEnumerable(Of TTestCase)) As IEnumerable(Of TTestCase) Implements Xunit.Sdk.ITestCaseOrderer.OrderTestCases
        Return testCases.OrderBy(Function(t) t.TestMethod.Method.Name)
    End Function
End Class

''' <summary>
''' The replacement server from stubs/ on a free port, and the program's registry seeded for it:
''' Firefox and Opera with bookmark files in a fresh folder, no credentials.
''' </summary>
Public Class TestWorld
    Implements IDisposable

    Public Const Email As String = "me@example.com"
    Public Const Password As String = "secret"
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "privetro-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Root As String
    Private ReadOnly mobServer As Process

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(Folder, "ff"))
        Directory.CreateDirectory(Path.Combine(Folder, "op"))
        File.WriteAllText(Path.Combine(Folder, "accounts.txt"), "account" & vbTab & Email & vbTab & Password & vbLf)
        File.WriteAllText(Path.Combine(Folder, "setup.exe"), "the announced update")
        Dim objListener As New TcpListener(IPAddress.Loopback, 0)
        objListener.Start()
        Dim intPort As Integer = CType(objListener.LocalEndpoint, IPEndPoint).Port
        objListener.Stop()
        Root = "http://127.0.0.1:" & intPort & "/www"
        Dim psi As New ProcessStartInfo("mono", String.Format("""{0}"" --port {1} --data ""{2}"" --accounts ""{3}"" --www ""{4}"" --lifetime 900 --update setup.exe,3.0.0.12.1", _
            Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BookmarkServer.exe"), intPort, Path.Combine(Folder, "data.txt"), Path.Combine(Folder, "accounts.txt"), Folder))
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        mobServer = Process.Start(psi)
        Do
            Dim strLine As String = mobServer.StandardOutput.ReadLine()
            If strLine Is Nothing Then Throw New Exception("the replacement server did not start")
            If strLine.StartsWith("listening") Then Exit Do
        Loop

        Registry.CurrentUser.DeleteSubKeyTree("Software\NorvoVik", False)
        Registry.LocalMachine.CreateSubKey("SOFTWARE\Mozilla\Mozilla Firefox").SetValue("CurrentVersion", "2.0")
        Registry.LocalMachine.CreateSubKey("SOFTWARE\Opera Software")
        Dim reg As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\NorvoVik\PriveTro")
        reg.SetValue("Root", Root)
        reg.SetValue("SyncFirefox", "True")
        reg.SetValue("FirefoxDir", Path.Combine(Folder, "ff"))
        reg.SetValue("SyncOpera", "True")
        reg.SetValue("OperaDir", Path.Combine(Folder, "op") & "/")
        reg.SetValue("AutoSync", "False")
        reg.SetValue("DefaultMergeAction", 1)
        reg.SetValue("SyncTime", "1000")
        reg.SetValue("SendErrorReports", "False")
        WriteFirefox(New String() {"Linux|https://kernel.org/", "News\Daily|https://news.example/"})
        WriteOpera(New String() {"Opera Home|https://opera.example/"})
    End Sub

    Public ReadOnly Property FirefoxFile() As String
        Get
            Return Path.Combine(Folder, "ff", "bookmarks.html")
        End Get
    End Property

    Public ReadOnly Property OperaFile() As String
        Get
            Return Path.Combine(Folder, "op", "bookmarks.adr")
        End Get
    End Property

    ''' <summary>
    ''' A Netscape-format file; each entry is "Folder\Name|URL" or "Name|URL".
    ''' </summary>
    Public Sub WriteFirefox(ByVal Entries() As String, Optional ByVal FileName As String = Nothing)
        Dim sb As New System.Text.StringBuilder("<!DOCTYPE NETSCAPE-Bookmark-file-1>" & vbLf & "<TITLE>Bookmarks</TITLE>" & vbLf & "<H1>Bookmarks</H1>" & vbLf & "<DL><p>" & vbLf)
        For Each strEntry As String In Entries
            Dim arr() As String = strEntry.Split("|"c)
            Dim intSlash As Integer = arr(0).LastIndexOf("\"c)
            If intSlash > 0 Then sb.Append("<DT><H3 ADD_DATE=""1"">" & arr(0).Substring(0, intSlash) & "</H3>" & vbLf & "<DL><p>" & vbLf)
            sb.Append("<DT><A HREF=""" & arr(1) & """>" & arr(0).Substring(intSlash + 1) & "</A>" & vbLf)
            If intSlash > 0 Then sb.Append("</DL><p>" & vbLf)
        Next
        File.WriteAllText(If(FileName, FirefoxFile), sb.Append("</DL><p>" & vbLf).ToString())
    End Sub

    ''' <summary>
    ''' An Opera hotlist with bookmarks at the root; each entry is "Name|URL".
    ''' </summary>
    Public Sub WriteOpera(ByVal Entries() As String)
        Dim sb As New System.Text.StringBuilder("Opera Hotlist version 2.0" & vbLf & "Options: encoding = utf8, version=3" & vbLf & vbLf)
        Dim intID As Integer = 1
        For Each strEntry As String In Entries
            Dim arr() As String = strEntry.Split("|"c)
            sb.Append("#URL" & vbLf & vbTab & "ID=" & intID & vbLf & vbTab & "NAME=" & arr(0) & vbLf & vbTab & "URL=" & arr(1) & vbLf & vbLf)
            intID += 1
        Next
        File.WriteAllText(OperaFile, sb.ToString())
    End Sub

    ''' <summary>
    ''' The URLs the server stores for the account.
    ''' </summary>
    Public Function ServerURLs() As List(Of String)
        Dim lst As New List(Of String)
        For Each strLine As String In File.ReadAllLines(Path.Combine(Folder, "data.txt"))
            If strLine.StartsWith("bookmark") Then lst.Add(System.Web.HttpUtility.UrlDecode(strLine.Split(ControlChars.Tab)(2)))
        Next
        Return lst
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            mobServer.Kill()
        Catch
        End Try
    End Sub
End Class

Public Module Wait
    ''' <summary>
    ''' Polls Condition until it holds or Seconds pass.
    ''' </summary>
    Public Function Until(ByVal Condition As Func(Of Boolean), Optional ByVal Seconds As Integer = 60) As Boolean
        Dim dtEnd As DateTime = Now.AddSeconds(Seconds)
        Do While Now < dtEnd
            Try
                If Condition() Then Return True
            Catch
            End Try
            Thread.Sleep(200)
        Loop
        Return False
    End Function

    ''' <summary>
    ''' Runs Action on the program's UI thread; a minute at most, so that a dialog left open fails
    ''' the test instead of stopping the run.
    ''' </summary>
    Public Sub OnUI(ByVal Action As Action)
        Dim objResult As IAsyncResult = PopupControl.BeginInvoke(Action)
        If Not objResult.AsyncWaitHandle.WaitOne(60000) Then Throw New TimeoutException("the UI thread is still busy")
        PopupControl.EndInvoke(objResult)
    End Sub

    ''' <summary>
    ''' Clicks the button captioned Caption in the next dialog that opens (a message box, or a file
    ''' dialog after FileName is typed into it), from another thread while the caller waits.
    ''' </summary>
    Public Sub AnswerNextDialog(ByVal Caption As String, Optional ByVal FileName As String = Nothing)
        Dim thd As New Thread(Sub()
                                  Until(Function()
                                            Dim blnDone As Boolean = False
                                            OnUI(Sub() blnDone = ClickIn(Caption, FileName))
                                            Return blnDone
                                        End Function, 30)
                              End Sub)
        thd.IsBackground = True
        thd.Start()
    End Sub

    Private Function ClickIn(ByVal Caption As String, ByVal FileName As String) As Boolean
        For Each frm As Form In Application.OpenForms
            Dim lstControls As New List(Of Control)
            Dim stk As New Stack(Of Control)
            stk.Push(frm)
            Do While stk.Count > 0
                Dim ctl As Control = stk.Pop()
                lstControls.Add(ctl)
                For Each objChild As Control In ctl.Controls
                    stk.Push(objChild)
                Next
            Loop
            Dim btn As Button = lstControls.OfType(Of Button)().FirstOrDefault(Function(b) b.Visible AndAlso b.Text.Replace("&", "") = Caption)
            If btn Is Nothing Then Continue For
            If FileName IsNot Nothing Then
                Dim cbo As ComboBox = lstControls.OfType(Of ComboBox)().FirstOrDefault(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
                If cbo Is Nothing Then Continue For
                cbo.Text = FileName
            End If
            btn.PerformClick()
            Return True
        Next
        Return False
    End Function
End Module
