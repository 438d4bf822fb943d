Imports System.Reflection

''' <summary>
''' Plays the user at the modal windows that open while an action runs: each step answers the next
''' one, either the text of the button to click (a message box's "Yes", "No" or "OK", the folder
''' dialog's "OK" or "Cancel"), an Action(Of Form) that works the window, or a MenuItem to choose
''' from the context menu on show. A window that opens when no step is left is closed and noted,
''' so a test fails instead of hanging.
''' </summary>
Friend Class User

    Private ReadOnly _steps As Queue(Of Object)
    Private ReadOnly _seen As New List(Of Form)
    Private _done As Boolean

    ''' <summary>
    ''' "caption: text" of every message box, and "unexpected: caption" of every window closed
    ''' because no step was left for it.
    ''' </summary>
    Public ReadOnly Boxes As New List(Of String)

    Private Sub New(ByVal steps As Object())
        _steps = New Queue(Of Object)(steps)
    End Sub

    Public Shared Function Does(ByVal action As Action, ByVal ParamArray steps As Object()) As User
        Dim user As New User(steps)
        ' A context menu runs a loop of its own in which no timer fires, so another thread watches
        ' for it.
        Dim menuWatch As New Threading.Thread(AddressOf user.WatchMenus) With {.IsBackground = True}
        menuWatch.Start()
        Using timer As New Timer With {.Interval = 50}
            AddHandler timer.Tick, AddressOf user.Tick
            timer.Start()
            action()
            Application.DoEvents()
            timer.Stop()
        End Using
        user._done = True
        Return user
    End Function

    Private Sub WatchMenus()
        Dim menuWindow As FieldInfo = GetType(Menu).GetField("Wnd", BindingFlags.Instance Or BindingFlags.NonPublic)
        Do Until _done
            Threading.Thread.Sleep(50)
            SyncLock _steps
                If _steps.Count = 0 OrElse Not TypeOf _steps.Peek() Is MenuItem Then Continue Do
                Dim choice As MenuItem = CType(_steps.Peek(), MenuItem)
                Dim popup As Control = CType(menuWindow.GetValue(choice.Parent), Control)
                If popup Is Nothing OrElse Not popup.Visible Then Continue Do
                _steps.Dequeue()
                popup.BeginInvoke(New MethodInvoker(Sub()
                                                        popup.Hide()
                                                        choice.PerformClick()
                                                    End Sub))
            End SyncLock
        Loop
    End Sub

    Private Sub Tick(ByVal sender As Object, ByVal e As EventArgs)
        Dim window As Form = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Modal AndAlso f.Visible)
        If window Is Nothing OrElse _seen.Contains(window) Then Return
        SyncLock _steps
            Answer(window)
        End SyncLock
    End Sub

    Private Sub Answer(ByVal window As Form)
        _seen.Add(window)
        Dim text As FieldInfo = window.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
        If text IsNot Nothing Then Boxes.Add(window.Text & ": " & CStr(text.GetValue(window)))
        If _steps.Count = 0 Then
            Boxes.Add("unexpected: " & window.Text)
            window.BeginInvoke(New MethodInvoker(AddressOf window.Close))
            Return
        End If
        Dim stepToTake As Object = _steps.Dequeue()
        ' Posted, so that a window the step opens runs its own loop outside this tick.
        If TypeOf stepToTake Is String Then
            Dim button As Button = window.Controls.OfType(Of Button)().First(Function(b) b.Text = CStr(stepToTake))
            window.BeginInvoke(New MethodInvoker(AddressOf button.PerformClick))
        Else
            Dim work As Action(Of Form) = CType(stepToTake, Action(Of Form))
            window.BeginInvoke(New MethodInvoker(Sub() work(window)))
        End If
    End Sub

End Class
