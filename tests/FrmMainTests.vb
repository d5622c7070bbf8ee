Imports dmbUnicodeCaption
Imports Microsoft.Win32

''' <summary>
''' Runs frmMain on a UI thread of its own, over windows that each test writes into the user32
''' stand-in's table (stubs/user32.c): handle|parent|class|left|top|right|bottom|visible|enabled|text.
''' </summary>
Public Class FrmMainTests
    Implements IDisposable

    ''' <summary>
    ''' Host window 40 is a visible, enabled top-level form whose title ends in " - DHTML Menu
    ''' Builder", spanning (100,200)-(700,700).
    ''' </summary>
    Private Const Host As String = "40|0|ThunderRT6FormDC|100|200|700|700|1|1|Untitled - DHTML Menu Builder"
    ''' <summary>
    ''' Child 43 of the host spans (130,380)-(430,420), so it is 300 wide and 40 high; tests append
    ''' its text after the final separator.
    ''' </summary>
    Private Const CaptionBox As String = "43|40|ThunderRT6TextBox|130|380|430|420|1|1|"
    ''' <summary>
    ''' xUnit builds a new instance per test, so each test gets its own empty temp file.
    ''' </summary>
    Private ReadOnly table As String = IO.Path.GetTempFileName()
    Private form As frmMain
    Private ui As Thread

    Public Sub New()
        ' The variable is process-wide and is set before any form starts, so the form's window
        ' lookups read this test's file.
        Environment.SetEnvironmentVariable("USER32_WINDOWS", table)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Closing through the UI thread ends Application.Run so Join can return; the IsAlive check
        ' skips Invoke when the thread has already ended, as in the Exit test.
        If ui IsNot Nothing AndAlso ui.IsAlive Then OnUi(Sub() form.Close())
        If ui IsNot Nothing Then ui.Join(10000)
        IO.File.Delete(table)
    End Sub

    Private Sub WriteTable(ByVal ParamArray windows As String())
        ' The table is written to a side file and swapped in, so a reader never sees a
        ' half-written table; File.Replace needs the target to exist, which GetTempFileName
        ' guarantees.
        IO.File.WriteAllText(table & ".new", String.Join(vbLf, windows).Replace("|", vbTab) & vbLf)
        IO.File.Replace(table & ".new", table, Nothing)
    End Sub

    Private Function TableText(ByVal hwnd As Integer) As String
        ' Throws if no row has that handle; field 9 is the text column.
        Return IO.File.ReadAllLines(table).Select(Function(l) l.Split(vbTab(0))).First(Function(f) f(0) = CStr(hwnd))(9)
    End Function

    Private Sub StartForm()
        Dim shown As New ManualResetEvent(False)
        ' The form is created on this thread, so this thread owns its handle and all later calls
        ' must marshal to it.
        ui = New Thread(Sub()
                            form = New frmMain
                            AddHandler form.Shown, Sub() shown.Set()
                            Application.Run(form)
                        End Sub)
        ui.Start()
        ' Returns only after the form has been shown once, or fails after 20 seconds.
        Assert.True(shown.WaitOne(20000))
    End Sub

    Private Sub OnUi(ByVal action As Action)
        ' Invoke blocks until the action ends and rethrows its exceptions, so assertions inside it
        ' fail the test.
        form.Invoke(action)
    End Sub

    Private Function WaitFor(ByVal condition As Func(Of Boolean)) As Boolean
        Dim until As Date = Now.AddSeconds(10)
        Do
            ' The condition runs on the UI thread and is polled every 50 ms for up to 10 seconds.
            If CBool(form.Invoke(condition)) Then Return True
            Thread.Sleep(50)
        Loop While Now < until
        Return False
    End Function

    <Fact>
    Public Sub LaysTheOverlayOverTheHostsCaptionBoxAmongDecoys()
        ' Window 10's title ends in ".txt", and the "Cover" window overlaps the top-left of window
        ' 30.
        Dim decoys As String() = {
            "10|0|ThunderRT6FormDC|0|0|90|90|1|1|Notes - DHTML Menu Builder.txt",
            "11|10|ThunderRT6TextBox|10|10|80|30|1|1|",
            "20|0|Cover|390|90|420|120|1|1|",
            "30|0|ThunderRT6FormDC|400|100|800|500|1|1|Covered - DHTML Menu Builder",
            "31|30|ThunderRT6TextBox|420|150|700|180|1|1|"}
        ' Box 41 is hidden and box 42 lies lower, so 43 is the expected match: (130,380) with
        ' 430-130=300 by 420-380=40.
        Dim hostWindows As String() = {Host,
            "41|40|ThunderRT6TextBox|120|230|400|260|0|1|",
            "42|40|ThunderRT6TextBox|120|450|400|480|1|1|",
            CaptionBox}
        WriteTable(decoys.Concat(hostWindows).ToArray())
        StartForm()
        ' With the decoys listed first, the overlay takes the box's bounds but stays hidden.
        Assert.True(WaitFor(Function() form.Bounds = New Rectangle(130, 380, 300, 40) AndAlso Not form.Visible))

        ' Listing the host rows first is what lets the overlay show, at unchanged bounds.
        WriteTable(hostWindows.Concat(decoys).ToArray())
        Assert.True(WaitFor(Function() form.Visible))
        Assert.Equal(New Rectangle(130, 380, 300, 40), form.Bounds)
    End Sub

    <Fact>
    Public Sub ShowsTheCaptionTextDecoded()
        ' Valid entities decode, while the malformed "&#1x;" and "&#70000;" stay literal; "<BR>"
        ' and "<br>" become CRLF, but the mixed-case "<Br>" does not.
        WriteTable(Host, CaptionBox & "a&#1488;b&#233;c&#1x;&#70000;<BR>d<br>e<Br>")
        StartForm()
        Assert.True(WaitFor(Function() form.txtCaption.Text = "aאbéc&#1x;&#70000;" & vbCrLf & "d" & vbCrLf & "e<Br>"))
    End Sub

    <Fact>
    Public Sub SendsTypedTextEncodedOnlyWhileTheCaptionBoxIsEnabled()
        WriteTable(Host, CaptionBox)
        StartForm()
        Assert.True(WaitFor(Function() form.Visible))
        ' Setting the text encodes it back: א becomes &#1488; and CRLF becomes <br>, written into
        ' row 43.
        OnUi(Sub() form.txtCaption.Text = "xא" & vbCrLf & "y")
        Assert.Equal("x&#1488;<br>y", TableText(43))

        ' Field 9 of the box is now 0 (disabled), and its text is "old".
        WriteTable(Host, CaptionBox.Replace("|1|1|", "|1|0|") & "old")
        OnUi(Sub() form.txtCaption.Text = "new")
        ' Nothing changes to wait for, so a fixed pause gives a write the chance to happen before
        ' checking.
        Thread.Sleep(500)
        Assert.Equal("old", TableText(43))
    End Sub

    <Fact>
    Public Sub WithoutTheHostOffersStartAndHidesTheOverlay()
        StartForm()
        ' The table file is empty here, so no host is found.
        Assert.True(WaitFor(Function() form.niTrayIcon.Text = "DHTML Menu Builder is not running"))
        OnUi(Sub()
                 Assert.True(form.mStartDMB.Enabled)
                 Assert.False(form.Visible)
             End Sub)
    End Sub

    <Fact>
    Public Sub StartFromTheTrayRunsTheHostTool()
        Dim stubs As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../stubs/"))
        ' With InstallPath removed, Start cannot find the tool and shows a dialog.
        Dim regInfo As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\VB and VBA Program Settings\DMB\RegInfo")
        regInfo.DeleteValue("InstallPath", False)
        StartForm()
        Assert.True(WaitFor(Function() form.mStartDMB.Enabled))
        ' BeginInvoke is used because the modal dialog would block Invoke until it closed.
        form.BeginInvoke(New Action(Sub() form.mStartDMB.PerformClick()))
        Assert.True(WaitFor(Function() Application.OpenForms.Cast(Of Form)().Any(Function(f) f.Text = "Unable to locate DHTML Menu Builder")))
        OnUi(Sub() Application.OpenForms.Cast(Of Form)().Last().Close())

        ' The stubs folder sits four levels above the test output directory.
        regInfo.SetValue("InstallPath", stubs)
        OnUi(Sub() form.mStartDMB.PerformClick())
        Assert.True(WaitFor(Function() form.niTrayIcon.Text = "DHTML Menu Builder is running" AndAlso Not form.mStartDMB.Enabled))
    End Sub

    <Fact>
    Public Sub ExitFromTheTrayClosesTheFormAndEndsBothThreads()
        WriteTable(Host, CaptionBox)
        StartForm()
        OnUi(Sub() form.mExit.PerformClick())
        Assert.True(ui.Join(10000))
        For Each name As String In {"monitorDMBThread", "inactiveMonitorThread"}
            ' The form's two private thread fields are read by reflection, and each must end
            ' within 10 seconds.
            Dim thread As Thread = CType(GetType(frmMain).GetField(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(form), Thread)
            Assert.True(thread.Join(10000), name)
        Next
    End Sub

    <Fact>
    Public Sub DebugConsoleListsHostWindowsAndMarksTheirCaptionBoxes()
        Dim lowBox As String = "44|40|ThunderRT6TextBox|130|500|430|520|1|1|"
        Dim other As String = "60|0|Notepad|0|0|50|50|1|1|notes"
        ' Window 50 also has a host title, while Notepad's does not, so two hosts are listed until
        ' 50 is removed.
        WriteTable(Host, CaptionBox, lowBox, "50|0|ThunderRT6FormDC|0|0|90|90|1|1|Other - DHTML Menu Builder", other)
        StartForm()
        OnUi(Sub() form.mDebug.PerformClick())
        ' OpenForms is read on the UI thread, and Single requires exactly one console.
        Dim console As frmDebug = CType(form.Invoke(New Func(Of frmDebug)(Function() Application.OpenForms.OfType(Of frmDebug)().Single())), frmDebug)
        Assert.True(WaitFor(Function() console.lvWindows.Items.Count = 2))

        WriteTable(Host, CaptionBox, lowBox, other)
        Assert.True(WaitFor(Function() console.lvWindows.Items.Count = 1))
        OnUi(Sub() console.lvWindows.Items("40").Selected = True)
        ' Coordinates are relative to the host origin: 130-100=30 and 380-200=180, so box 44 gives
        ' (30,300) with height 20; the bullet marks caption box 43.
        Assert.True(WaitFor(Function() console.lbTextBoxes.Items.Cast(Of String)().SequenceEqual({"• 43: (30,180)-(300,40)", "44: (30,300)-(300,20)"})))
    End Sub

    ''' <summary>
    ''' Runs the program itself, as a user starts it; the second start ends at once, and the first
    ''' ends by itself, with no error, after more than 10 seconds without the host tool.
    ''' </summary>
    <Fact>
    Public Sub SecondStartEndsAtOnceAndTheFirstLeavesOnceTheHostIsGone()
        ' The first instance decodes "<BR>" and writes it back as "<br>", so that change shows it
        ' is running.
        WriteTable(Host, CaptionBox & "<BR>")
        Dim exe As String = GetType(frmMain).Assembly.Location
        Using first As Process = Process.Start("mono", """" & exe & """")
            Dim until As Date = Now.AddSeconds(20)
            While TableText(43) <> "<br>" AndAlso Now < until
                Thread.Sleep(100)
            End While
            Assert.Equal("<br>", TableText(43))
            Using second As Process = Process.Start("mono", """" & exe & """")
                Assert.True(second.WaitForExit(5000))
            End Using
            Assert.False(first.HasExited)

            ' Deleting the table removes the host, and the first instance must exit with code 0
            ' between 10 and 20 seconds later.
            IO.File.Delete(table)
            Dim gone As Date = Now
            Assert.True(first.WaitForExit(20000))
            Assert.InRange((Now - gone).TotalSeconds, 10, 20)
            Assert.Equal(0, first.ExitCode)
        End Using
    End Sub

End Class
