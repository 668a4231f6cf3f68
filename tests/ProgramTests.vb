Imports System.Threading
Imports PriveTro

''' <summary>
''' The program as a user runs it: Sub Main on its own thread against the replacement server,
''' one job after the other in the order of the names.
''' </summary>
<TestCaseOrderer("PriveTro.Tests.ByNameOrderer", "PriveTro.Tests")>
Partial Public Class ProgramTests
    Implements IClassFixture(Of RunningProgram)

    ''' <summary>
    ''' xUnit builds one RunningProgram for the whole class and passes it to each test's
    ''' constructor, so every step works against the same running program and the same world.
    ''' </summary>
    Private ReadOnly W As TestWorld

    Public Sub New(ByVal Program As RunningProgram)
        W = Program.World
    End Sub

    ''' <summary>
    ''' A sync counts only once the state is back at IDLE and the last sync is newer than the given
    ''' time. A step that begins at t=5 s therefore ignores a sync that finished at t=1 s.
    ''' </summary>
    Private Shared Function Synced(ByVal dtAfter As DateTime) As Boolean
        Return gintState = State.IDLE AndAlso gdtLastSync > dtAfter
    End Function

    <Fact>
    Public Sub Step01_StartShowsTrayIconMenuAndWizard()
        Assert.NotNull(mobNotifyIcon.Icon)
        Dim lstItems As New List(Of String)
        For Each objItem As MenuItem In mobContextMenu.MenuItems
            lstItems.Add(objItem.Text)
        Next
        Assert.Contains(PriveTro.My.Resources.Language.SynchronizeNow, lstItems)
        Assert.Contains(PriveTro.My.Resources.Language.ProgramSettings, lstItems)
        Assert.Equal(PriveTro.My.Resources.Language.lblExit, lstItems.Last())
        ' Index 5 is a submenu with seven entries of its own.
        Assert.Equal(7, mobContextMenu.MenuItems(5).MenuItems.Count)
        Assert.True(Wait.Until(Function() Wizard.frmStateIntro.Visible, 10))
        ' The state stays at CFG while the wizard is open.
        Assert.Equal(State.CFG, CType(gintState, State))
    End Sub

    <Fact>
    Public Sub Step02_EmptyEmailAndWrongPasswordAreRefusedOnTheLoginPage()
        OnUI(Sub() Wizard.frmStateIntro.btnNext.PerformClick())
        ' The email box is still empty, so the refusal is InvalidEmail and can be asserted
        ' straight after the click.
        OnUI(Sub()
                 Wizard.frmStateLogin.txtbPassword.Text = TestWorld.Password
                 Wizard.frmStateLogin.btnNext.PerformClick()
             End Sub)
        Assert.True(Wizard.frmStateLogin.Visible)
        Assert.Equal(PriveTro.My.Resources.Language.InvalidEmail, Wizard.frmStateLogin.lblMessage.Text)
        Assert.Equal(State.CFG, CType(gintState, State))
        OnUI(Sub()
                 Wizard.frmStateLogin.txtbEmail.Text = TestWorld.Email
                 Wizard.frmStateLogin.txtbPassword.Text = "wrong"
                 Wizard.frmStateLogin.btnNext.PerformClick()
             End Sub)
        ' A wrong password is refused only after the server has been asked, so the step polls for
        ' the message instead of asserting at once.
        Dim ok = Wait.Until(Function() Wizard.frmStateLogin.Visible AndAlso Wizard.frmStateLogin.lblMessage.Text = PriveTro.My.Resources.Language.InvalidPassword, 30)
        Assert.True(ok, "DBG state=" & gintState & " status=" & gstrStatus & " vis=" & Wizard.frmStateLogin.Visible & " conn=" & Wizard.frmStateConnect.Visible & " msg=" & Wizard.frmStateLogin.lblMessage.Text & " md5=" & CStr(GetRegistryKey("LastMD5")) & " timer=" & mobTimer.Enabled & "/" & mobTimer.Interval)
        Assert.Equal(State.CFG, CType(gintState, State))
    End Sub

    <Fact>
    Public Sub Step03_LoginRunsTheFirstSyncOfBothBrowsers()
        ' The start time is taken before the click, so only a sync that this login starts can
        ' satisfy Synced.
        Dim dtStart As DateTime = Now
        OnUI(Sub()
                 Wizard.ShowLogin()
                 Wizard.frmStateLogin.txtbEmail.Text = TestWorld.Email
                 Wizard.frmStateLogin.txtbPassword.Text = TestWorld.Password
                 Wizard.frmStateLogin.btnNext.PerformClick()
             End Sub)
        Assert.True(Wait.Until(Function() Synced(dtStart), 90))
        Assert.Equal(GenerateHash(TestWorld.Password), CStr(GetRegistryKey("LastMD5")))
        ' After the first sync, the server holds the bookmarks of both browsers together, and each
        ' browser's file has gained a bookmark that only the other browser had.
        Assert.Equal(New String() {"https://kernel.org/", "https://news.example/", "https://opera.example/"}, W.ServerURLs().OrderBy(Function(s) s).ToArray())
        Assert.Contains("https://opera.example/", File.ReadAllText(W.FirefoxFile))
        Assert.Contains("https://news.example/", File.ReadAllText(W.OperaFile))
    End Sub

    <Fact>
    Public Sub Step04_SynchronizeNowSendsAnAddAndADelete()
        Dim dtStart As DateTime = Now
        ' Firefox adds added.example, and Opera no longer has news.example. The sync should spread
        ' the add to the server and Opera, and the delete to the server and Firefox.
        W.WriteFirefox(New String() {"Linux|https://kernel.org/", "News\Daily|https://news.example/", "News\Added|https://added.example/", "Opera Home|https://opera.example/"})
        W.WriteOpera(New String() {"Opera Home|https://opera.example/", "Linux|https://kernel.org/"})
        OnUI(Sub() mobContextMenu.MenuItems(MenuItems.SyncNow).PerformClick())
        Assert.True(Wait.Until(Function() Synced(dtStart), 60))
        Assert.Contains("https://added.example/", W.ServerURLs())
        Assert.DoesNotContain("https://news.example/", W.ServerURLs())
        Assert.Contains("https://added.example/", File.ReadAllText(W.OperaFile))
        Assert.DoesNotContain("https://news.example/", File.ReadAllText(W.FirefoxFile))
        ' Replace illegal characters: the renamed bookmark stays through the next syncs
        SetRegistryKey("IllegalCharacterAction", "1")
        ' The colon in "C:D Page" is illegal, and with IllegalCharacterAction set to "1" the name
        ' is expected to become "C D Page" in both files.
        W.WriteFirefox(New String() {"Linux|https://kernel.org/", "News\Added|https://added.example/", "Opera Home|https://opera.example/", "C:D Page|https://cd.example/"})
        ' Three syncs in a row check that the renamed bookmark is still on the server and in both
        ' files after each one.
        For intSync As Integer = 1 To 3
            Dim dtSync As DateTime = Now
            OnUI(Sub() mobContextMenu.MenuItems(MenuItems.SyncNow).PerformClick())
            Assert.True(Wait.Until(Function() Synced(dtSync), 60))
            Assert.True(W.ServerURLs().Contains("https://cd.example/") AndAlso File.ReadAllText(W.FirefoxFile).Contains(">C D Page</A>") AndAlso File.ReadAllText(W.OperaFile).Contains("NAME=C D Page"), "sync " & intSync)
        Next
        SetRegistryKey("IllegalCharacterAction", "0")
    End Sub

    <Fact>
    Public Sub Step99_ExitEndsTheProgram()
        ' Waiting for IDLE with no notice showing means the exit is not made in the middle of a
        ' sync or while a notice is open.
        Assert.True(Wait.Until(Function() Not gblnNoticeShowing AndAlso gintState = State.IDLE, 30))
        ' The answer is arranged before the click, so a dialog that the exit shows gets "OK".
        AnswerNextDialog("OK")
        OnUI(Sub() mobContextMenu.MenuItems(mobContextMenu.MenuItems.Count - 1).PerformClick())
        Assert.True(Wait.Until(Function() mobTimer Is Nothing AndAlso Synchronizer Is Nothing, 30), "exit not run, state " & gintState)
        ' Main has 90000 ms to return. On failure, the message lists the state, the critical flag
        ' and every open form, each marked "+" if visible and "-" if hidden.
        Assert.True(RunningProgram.MainThread.Join(90000), "state " & gintState & ", critical " & gblnInCriticalProcess & ", forms " & String.Join(",", Application.OpenForms.Cast(Of Form)().Select(Function(f) f.Name & If(f.Visible, "+", "-")).ToArray()))
    End Sub
End Class

''' <summary>
''' Sub Main started once on its own STA thread, as the program starts.
''' </summary>
Public Class RunningProgram
    Implements IDisposable

    Public Shared MainThread As Thread
    Public ReadOnly World As New TestWorld

    Public Sub New()
        ' modMain's type initializer makes its forms, and with them Mono's X11 driver, whose Exit
        ' message goes to the thread that made it: it runs on the program's thread, as at a real start.
        Dim evtMade As New ManualResetEvent(False)
        ' The type initializer is run and signalled before Main starts, so the constructor can
        ' continue once the forms exist instead of waiting for Main, which does not return.
        MainThread = New Thread(Sub()
                                    Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(GetType(modMain).TypeHandle)
                                    evtMade.Set()
                                    modMain.Main()
                                End Sub)
        ' The thread is set to STA before it starts, as Windows Forms needs.
        MainThread.SetApartmentState(ApartmentState.STA)
        ' As a background thread, a Main that never returns cannot keep the test process alive.
        MainThread.IsBackground = True
        MainThread.Start()
        evtMade.WaitOne(30000)
        ' The wait's result is not checked, so a slow start shows up later as a failing step
        ' rather than here.
        Wait.Until(Function() mobTimer IsNot Nothing AndAlso PopupControl.IsHandleCreated, 30)
    End Sub

    ''' <summary>
    ''' Only the world is disposed. Stopping the program's thread is left to Step99.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        World.Dispose()
    End Sub
End Class
