' Places a borderless, always-on-top text box exactly over a caption text box inside another
' application's window, so the caption can be edited here and copied into that window. A
' low-priority monitor thread repeatedly calls GetDMBStatus to find the target window and its text
' box, then uses Invoke to run SetState on the UI thread, which resizes and moves the form, shows
' or hides it, and pulls the current caption in. Typing here raises TextChanged, which pushes the
' text back through WM_SETTEXT. Both threads share the handle fields and the api object. The app
' closes itself after the target has been gone for about eleven seconds.
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.Math
Imports System.Threading

Public Class frmMain

    Private Declare Ansi Function SendMessageLongInt Lib "user32" Alias "SendMessageA" (ByVal hwnd As Int32, ByVal Msg As Int32, ByVal wParam As Int32, ByVal lParam As Int32) As Int32
    Private Declare Ansi Function SendMessageLongStr Lib "user32" Alias "SendMessageA" (ByVal hwnd As Int32, ByVal Msg As Int32, ByVal wParam As Int32, ByVal lParam As String) As Int32
    Private Const WM_GETTEXT As Integer = &HD
    Private Const WM_GETTEXTLENGTH As Integer = &HE
    Private Const WM_SETTEXT As Integer = &HC
    Private DMBIsActive As Boolean
    Private DMBCaptionIsEnabled As Boolean
    Private api As New Win32API
    Private dmbWinHwnd As Integer
    Private Declare Ansi Function GetForegroundWindow Lib "user32" () As Int32

    Private dmbTxtHwnd As Integer
    Private monitorDMBThread As Thread

    Private Const dmbTitle As String = "- DHTML Menu Builder"

    ''' <summary>
    ''' Returns the cached handle, or enumerates top-level windows to find one whose title ends with
    ''' dmbTitle and whose top-left area is not covered. The loop starts at 1 because slot 0 of
    ''' MainWindowHandles is an unused placeholder. The result stays 0 when nothing matches.
    ''' </summary>
    Private Function GetDMBWindowHwnd() As Integer
        If dmbWinHwnd = 0 Then
            api.GetWindowHandles()
            For i As Integer = 1 To UBound(api.MainWindowHandles)
                If api.GetTitle(api.MainWindowHandles(i)).EndsWith(dmbTitle) AndAlso api.IsOnTop(api.MainWindowHandles(i)) Then
                    dmbWinHwnd = api.MainWindowHandles(i)
                    Exit For
                End If
            Next
        End If
        Return dmbWinHwnd
    End Function
    Private Sub GetDMBStatus()
        ' A zero handle, or a cached handle whose title is now empty, triggers a fresh search
        ' before the title check below.
        If dmbWinHwnd = 0 Then
            GetDMBWindowHwnd()
        ElseIf api.GetTitle(dmbWinHwnd) = "" Then
            GetDMBWindowHwnd()
        End If
        If api.GetTitle(dmbWinHwnd).EndsWith(dmbTitle) Then
            If dmbTxtHwnd = 0 Then
                GetDMBCaptionTextBoxHwnd()
            End If
            DMBIsActive = True
            DMBCaptionIsEnabled = api.IsEnabled(dmbTxtHwnd)
        Else
            ' Clearing both handles makes the next call search again from scratch.
            dmbWinHwnd = 0
            dmbTxtHwnd = 0
            DMBIsActive = False
            DMBCaptionIsEnabled = False
        End If
    End Sub

    ''' <summary>
    ''' Takes the first visible child window of class "ThunderRT6TextBox" whose top edge is no more
    ''' than 200 pixels below the main window's top. For example, a window top of 100 and a child
    ''' top of 250 give 150, so that child is chosen.
    ''' </summary>
    Private Function GetDMBCaptionTextBoxHwnd() As Integer
        If dmbWinHwnd <> 0 AndAlso dmbTxtHwnd = 0 Then
            Dim rect, windowRect As Rectangle
            api.GetChildWindowHandles(dmbWinHwnd)
            For i As Integer = 1 To UBound(api.ChildWindowHandles)
                If api.GetClass(api.ChildWindowHandles(i)) = "ThunderRT6TextBox" AndAlso api.IsVisible(api.ChildWindowHandles(i)) Then
                    windowRect = api.WindowRectangle(dmbWinHwnd)
                    rect = api.WindowRectangle(api.ChildWindowHandles(i))

                    rect = New Rectangle(rect.Left - windowRect.Left, rect.Top - windowRect.Top, rect.Width, rect.Height)
                    If rect.Top <= 200 Then
                        dmbTxtHwnd = api.ChildWindowHandles(i)
                        Exit For
                    End If
                End If
            Next
            ' When no text box is found, the window handle is cleared too, so both are looked up
            ' again on the next poll.
            If dmbTxtHwnd = 0 Then dmbWinHwnd = 0
        End If
        Return dmbTxtHwnd
    End Function
    Private Sub SetDMBCaptionText()
        ' The monitor thread runs GetDMBStatus too, over the same api lists and handles.
        SyncLock api
            GetDMBStatus()
            If DMBCaptionIsEnabled = False Then Exit Sub
            SetCaptionText(GetDMBWindowHwnd, txtCaption.Text)
        End SyncLock
    End Sub
    Private Sub GetDMBCaptionText()
        Dim s As String = GetCaptionText(GetDMBWindowHwnd)
        ' Setting Text raises TextChanged, which writes back to the target. Skipping equal text
        ' avoids a write on every poll.
        If s <> txtCaption.Text Then
            txtCaption.Text = s
        End If

    End Sub
    Private Sub SetCaptionText(ByVal windowHwnd As Integer, ByVal txt As String)
        ' The Ansi declaration sends the string as ANSI, so characters above 255 are first turned
        ' into &#n; references.
        txt = Unicode2HTML(txt)

        ' wParam is the length plus one, which leaves room for the terminating null.
        Call SendMessageLongStr(GetDMBCaptionTextBoxHwnd, _
          WM_SETTEXT, Len(txt) + 1, txt)
    End Sub
    Private Function GetCaptionText(ByVal windowHwnd As Integer) As String
        Dim txt As String

        ' The buffer is sized from WM_GETTEXTLENGTH, and WM_GETTEXT below is given one extra slot
        ' for the terminator.
        txt = Space(SendMessageLongInt(GetDMBCaptionTextBoxHwnd(), _
          WM_GETTEXTLENGTH, 0, 0))

        Call SendMessageLongStr(GetDMBCaptionTextBoxHwnd(), _
          WM_GETTEXT, Len(txt) + 1, txt)

        Return HTML2Unicode(txt)
    End Function
    ''' <summary>
    ''' Decodes "&amp;#digits;". Any non-digit before the ";" leaves that "&amp;#" as text. For
    ''' example, "a&amp;#1488;b" becomes "a", ChrW(1488), "b". "&amp;#;" becomes character 0.
    ''' A code above 65535, which Unicode2HTML never writes, stays as text too.
    ''' Afterwards "&lt;br&gt;" and "&lt;BR&gt;" become line breaks, while other casings stay.
    ''' </summary>
    Private Function HTML2Unicode(ByVal txt As String) As String
        Dim n As Integer = InStr(txt, "&#")
        If n > 0 Then
            Do
                Dim semicolonPos As Integer = 0
                For i As Integer = n + 2 To Len(txt)
                    Dim ch As String = Mid(txt, i, 1)
                    If ch = ";" Then
                        semicolonPos = i
                        Exit For
                    ElseIf ch < "0" Or ch > "9" Then
                        Exit For
                    End If
                Next
                If semicolonPos > 0 AndAlso Val(Mid(txt, n + 2, semicolonPos - n - 2)) <= 65535 Then
                    Dim code As Integer = CInt(Abs(Val(Mid(txt, n + 2, semicolonPos - n - 2))))
                    ' Codes up to 255 go through Chr, which maps them through the ANSI code page.
                    ' Larger codes use ChrW.
                    If code > 255 Then
                        txt = Strings.Left(txt, n - 1) & ChrW(code) & Mid(txt, semicolonPos + 1)
                    Else
                        txt = Strings.Left(txt, n - 1) & Chr(code) & Mid(txt, semicolonPos + 1)
                    End If
                End If
                ' The search resumes just after position n, so a decoded character or a rejected
                ' "&#" is not scanned again.
                n = InStr(n + 1, txt, "&#")
            Loop Until n = 0
        End If
        Return Replace(Replace(txt, "<BR>", "<br>"), "<br>", vbNewLine)
    End Function
    ''' <summary>
    ''' Encodes each character above 255 as a decimal reference, for example "a" &amp; ChrW(1488)
    ''' becomes "a&amp;#1488;". Line breaks then become "&lt;br&gt;", the reverse of HTML2Unicode.
    ''' </summary>
    Private Function Unicode2HTML(ByVal txt As String) As String
        Dim ch As String
        Dim result As String = ""
        For i As Integer = 1 To Len(txt)
            ch = Mid(txt, i, 1)
            If AscW(ch) > 255 Then
                result = result & "&#" & AscW(ch) & ";"
            Else
                result = result & ch
            End If
        Next
        Return Replace(result, vbNewLine, "<br>")
    End Function
    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If Not debugWin Is Nothing Then
            If debugWin.IsDisposed = False Then
                debugWin.Close()
            End If
        End If
        cancelThreads = True
        ' DoEvents keeps the UI thread pumping, so a pending Invoke from the monitor thread can
        ' finish and that thread can see cancelThreads and exit.
        While monitorDMBThread.ThreadState = ThreadState.Running OrElse inactiveMonitorThread.ThreadState = ThreadState.Running
            Application.DoEvents()
        End While
        niTrayIcon.Dispose()
    End Sub

    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Borderless, topmost and filled by txtCaption, the form can sit exactly over the target
        ' text box.
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None
        Me.TopMost = True
        txtCaption.Dock = DockStyle.Fill
    End Sub

    Private Sub frmMain_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' The threads start in Shown, after the form's handle exists, because the monitor thread
        ' calls Me.Invoke.
        monitorDMBThread = New Thread(AddressOf monitorDMBSub)
        monitorDMBThread.Priority = ThreadPriority.Lowest
        monitorDMBThread.Start()
        inactiveMonitorThread = New Thread(AddressOf inactiveMonitorSub)
        inactiveMonitorThread.Priority = ThreadPriority.Lowest
        inactiveMonitorThread.Start()
    End Sub
    Private cancelThreads As Boolean
    Private inactiveMonitorThread As Thread
    Private inactiveCounter As Integer
    ''' <summary>
    ''' Counts whole seconds in a row without the target window. SetState closes the app once the
    ''' count passes 10.
    ''' </summary>
    Private Sub inactiveMonitorSub()
        Do While cancelThreads = False
            Thread.Sleep(1000)
            If DMBIsActive = True Then
                inactiveCounter = 0
            Else
                inactiveCounter += 1
            End If
        Loop
    End Sub
    Private Sub monitorDMBSub()
        Do While cancelThreads = False
            SyncLock api
                GetDMBStatus()
            End SyncLock
            Try
                ' Any exception from Invoke is ignored, so the loop keeps running until
                ' cancelThreads is set.
                Me.Invoke(New SetStateDel(AddressOf SetState))
            Catch ex As Exception

            End Try
        Loop
    End Sub
    Private Delegate Sub SetStateDel()
    Private Sub SetState()
        If DMBIsActive Then
            ' The form takes the text box's screen rectangle, so it covers it exactly.
            Dim rect As Rectangle = api.WindowRectangle(dmbTxtHwnd)
            Me.Size = New Size(rect.Right - rect.Left, rect.Bottom - rect.Top)
            Me.Location = New Point(rect.Left, rect.Top)
            ' Shown only while the target window or this form is in the foreground.
            Me.Visible = (GetForegroundWindow = dmbWinHwnd) Or (GetForegroundWindow = Me.Handle.ToInt32)
            If DMBCaptionIsEnabled Then
                GetDMBCaptionText()
                txtCaption.Enabled = True
            End If
            mStartDMB.Enabled = False
            niTrayIcon.Text = "DHTML Menu Builder is running"
            inactiveCounter = 0
            ' Invoke blocks the monitor thread until SetState returns, so these sleeps set the
            ' polling rate: about 1 ms while active and 100 ms while inactive.
            Thread.Sleep(1)
        Else
            mStartDMB.Enabled = True
            niTrayIcon.Text = "DHTML Menu Builder is not running"
            Me.Visible = False
            Thread.Sleep(100)
            If inactiveCounter > 10 Then
                CloseApp()
            End If
        End If
    End Sub

    Private Sub txtCaption_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCaption.TextChanged
        SetDMBCaptionText()
    End Sub

    ''' <summary>
    ''' A missing key or InstallPath value throws inside the Try and shows the message. InstallPath
    ''' is joined to "DMB.exe" without adding a separator.
    ''' </summary>
    Private Sub StartDHTMLMenuBuilder()
        ' Launches only when no target window is currently detected.
        If DMBIsActive = False Then
            Dim tmpKey As RegistryKey
            Dim dmbPath As String

            Try
                tmpKey = Registry.CurrentUser.OpenSubKey("Software\VB and VBA Program Settings\DMB\RegInfo")
                dmbPath = String.Format("{0}DMB.exe", tmpKey.GetValue("InstallPath").ToString)
                tmpKey.Close()
            Catch
                MsgBox("An error has occured trying to launch DHTML Menu Builder", MsgBoxStyle.Critical, "Unable to locate DHTML Menu Builder")
                Exit Sub
            End Try

            Dim p As System.Diagnostics.Process = New System.Diagnostics.Process()
            p.StartInfo = New System.Diagnostics.ProcessStartInfo(dmbPath)
            p.StartInfo.WindowStyle = ProcessWindowStyle.Normal
            p.Start()

        End If
    End Sub
    Private Sub mStartDMB_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mStartDMB.Click
        StartDHTMLMenuBuilder()
    End Sub
    Private debugWin As frmDebug
    Private Sub mDebug_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mDebug.Click
        ' A closed window is disposed, so a new one is created in that case.
        If debugWin Is Nothing OrElse debugWin.IsDisposed Then debugWin = New frmDebug
        debugWin.Show()
    End Sub
    Private Sub mExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mExit.Click
        CloseApp()
    End Sub

    Private Sub CloseApp()
        ' Setting the flag before Close lets FormClosing's wait loop end.
        cancelThreads = True
        Me.Close()
    End Sub
End Class
