Imports System.Threading
Imports System.Windows.Forms
Public Class frmDebug
    Private monitorDMBThread As Thread
    Private cancelMonitorDMBThread As Boolean
    Private api As New Win32API

    Const dmbTitle As String = "- DHTML Menu Builder"

    Private Sub frmDebug_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        cancelMonitorDMBThread = True
        'wait for thread to terminate gracefully.
        While monitorDMBThread.IsAlive
            Application.DoEvents()
        End While
    End Sub

    Private Sub frmDebug_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        System.Windows.Forms.Control.CheckForIllegalCrossThreadCalls = False

        monitorDMBThread = New Thread(AddressOf monitorDMBSub)
        monitorDMBThread.Priority = ThreadPriority.Lowest
        monitorDMBThread.Start()
    End Sub

    Private Sub monitorDMBSub()
        'Monitor windows with a dmb title, either displayed or hidden.
        'This is a thread so a different variable is required to terminate the loop.

        While False = cancelMonitorDMBThread
            Thread.Sleep(1000)
            ' Checked again after the sleep so a close during the wait does not touch the
            ' controls.
            If cancelMonitorDMBThread Then Exit While

            ' Under Mono the controls are not thread-safe, so the list is changed on the UI thread.
            Try
                Me.Invoke(New MethodInvoker(AddressOf RefreshWindows))
            Catch ex As Exception

            End Try
        End While
    End Sub

    Private Sub RefreshWindows()
        lvWindows.SuspendLayout()

        Dim moreWindowsToRemove As Boolean
        Dim previouslySelectedItem As ListViewItem = Nothing
        If lvWindows.SelectedItems.Count > 0 Then previouslySelectedItem = lvWindows.SelectedItems(0)

        'we start with the original list of wndidows so 
        'clear all the window handle.  
        For Each li As ListViewItem In lvWindows.Items
            ' Blanking every handle marks all rows stale; rows whose window is found below get
            ' their handle back, and the rest are removed afterwards.
            li.SubItems(chWhnd.Index).Text = ""
        Next

        'get all current windows and put title and window handle into listview
        api.GetWindowHandles()
        For x As Integer = 1 To UBound(api.MainWindowHandles)
            Dim title As String = api.GetTitle(api.MainWindowHandles(x))
            If title.EndsWith(dmbTitle) Then
                Dim whnd As String = api.MainWindowHandles(x).ToString
                ' Rows are keyed by handle text, so a retitled window is updated in place, not
                ' added twice.
                If lvWindows.Items.ContainsKey(whnd) Then
                    lvWindows.Items(whnd).Text = title
                    lvWindows.Items(whnd).SubItems(chWhnd.Index).Text = whnd
                Else
                    lvWindows.Items.Add(whnd, title, 0).SubItems.Add(whnd)
                End If
            End If
        Next

        'Do a loop block because While gives a compile warning.
        Do
            ' Removing inside For Each would break the enumeration, so each pass removes one
            ' blank row and restarts; moreWindowsToRemove stays True only when a pass finds
            ' none.
            moreWindowsToRemove = True
            'at this point items that are not open windows.
            'these are items that have not had a whnd restored.
            For Each li As ListViewItem In lvWindows.Items
                If li.SubItems(chWhnd.Index).Text = "" Then
                    lvWindows.Items.Remove(li)
                    moreWindowsToRemove = False
                    Exit For
                End If
            Next
        Loop Until moreWindowsToRemove

        ' A removed row still has a blank handle, so a selection whose window closed is
        ' skipped.
        If Not previouslySelectedItem Is Nothing AndAlso previouslySelectedItem.SubItems(chWhnd.Index).Text <> "" Then GetTextBoxes(CInt(previouslySelectedItem.SubItems(chWhnd.Index).Text))

        lvWindows.AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize)
        lvWindows.ResumeLayout()
    End Sub

    Private Sub GetTextBoxes(ByVal parentWhnd As Integer)
        lbTextBoxes.Items.Clear()
        api.GetChildWindowHandles(parentWhnd)

        For x As Integer = 1 To UBound(api.ChildWindowHandles)
            If api.GetClass(api.ChildWindowHandles(x)) = "ThunderRT6TextBox" Then
                Dim parentRect As Rectangle = api.WindowRectangle(parentWhnd)
                Dim rect As Rectangle = api.WindowRectangle(api.ChildWindowHandles(x))
                ' Makes the position parent-relative, e.g. a child at screen (300,150) in a parent
                ' at (100,50) becomes (200,100).
                rect = New Rectangle(rect.Left - parentRect.Left, rect.Top - parentRect.Top, rect.Width, rect.Height)
                Dim sItem As String = String.Format("{0}: ({1},{2})-({3},{4})", _
                    api.ChildWindowHandles(x), _
                    rect.Left, _
                    rect.Top, _
                    rect.Width, _
                    rect.Height _
                )
                If rect.Top <= 200 Then
                    sItem = "• " & sItem
                    ' DrawReversibleFrame takes screen coordinates, so the parent offset is added
                    ' back.
                    rect.X += parentRect.Left
                    rect.Y += parentRect.Top
                    ControlPaint.DrawReversibleFrame(rect, Color.AliceBlue, FrameStyle.Thick)
                End If
                lbTextBoxes.Items.Add(sItem)
            End If
        Next
    End Sub
End Class
