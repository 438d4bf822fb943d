' Stand-in for the SenseSDK controls (a Windows Mobile UI library no registry serves): the list, a
' vertical, scrollable stack of items at full width. A more item's children can be shown in place of
' the list, under a back row that shows the list again.
Namespace StedySoft.SenseSDK

    Public Class SenseListControl
        Inherits ScrollableControl

        Public Interface ISenseListItem
            ReadOnly Property Name() As String
            ''' <summary>
            ''' The item's rectangle relative to the list.
            ''' </summary>
            ReadOnly Property ClientRectangle() As Rectangle
        End Interface

        Public Event OnBeforeShowItemChildren(ByVal Sender As ISenseListItem, ByRef Cancel As Boolean)
        Public Event OnShowItemChildren(ByVal Sender As ISenseListItem)
        Public Event OnHideItemChildren(ByVal Sender As ISenseListItem)

        Private ReadOnly _items As New List(Of ISenseListItem)
        ''' <summary>
        ''' The more items opened, the one whose children are on show on top.
        ''' </summary>
        Private ReadOnly _opened As New Stack(Of SensePanelMoreItem)
        Private ReadOnly _backRow As SenseBackRow
        Private _focusedItem As ISenseListItem
        Private _updateLevel As Integer = 0
        ''' <summary>
        ''' Room below the last item that ScrollList made, so a box low in the list can move up.
        ''' </summary>
        Private _extraRoom As Integer = 0

        ' Kinetic scrolling is not rebuilt; its settings are only kept.
        Public Property MinimumMovement() As Integer
        Public Property ThreadSleep() As Integer
        Public Property Velocity() As Single
        Public Property Springback() As Single
        Public Property IsSecondaryScrollType() As Boolean
        Public Property ShowScrollIndicator() As Boolean
        Public Property TopIndex() As Integer

        Public Sub New()
            _backRow = New SenseBackRow(Me)
            AutoScroll = True
        End Sub

        ''' <summary>
        ''' The item of that name among the items on show, or Nothing.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal name As String) As ISenseListItem
            Get
                For Each listItem As ISenseListItem In ShownItems()
                    If listItem.Name = name Then Return listItem
                Next
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' The item that holds the keyboard focus. The items set it when they or a control on them
        ''' get the focus.
        ''' </summary>
        Public Property FocusedItem() As ISenseListItem
            Get
                Return _focusedItem
            End Get
            Set(ByVal value As ISenseListItem)
                _focusedItem = value
            End Set
        End Property

        Public Sub AddItem(ByVal item As ISenseListItem)
            _items.Add(item)
            If _updateLevel = 0 Then Arrange()
        End Sub

        ''' <summary>
        ''' Empties the list and goes back to the top level without raising OnHideItemChildren.
        ''' </summary>
        Public Sub Clear()
            _items.Clear()
            _opened.Clear()
            ResetView()
        End Sub

        Public Sub BeginUpdate()
            _updateLevel += 1
        End Sub

        Public Sub EndUpdate()
            ' Callers may end an update more often than they began one.
            If _updateLevel > 0 Then _updateLevel -= 1
            If _updateLevel = 0 Then Arrange()
        End Sub

        ''' <summary>
        ''' Moves the content down by pixels, or up where pixels is negative.
        ''' </summary>
        Public Sub ScrollList(ByVal pixels As Integer)
            Dim target As Integer = Math.Max(0, -AutoScrollPosition.Y - pixels)
            _extraRoom = Math.Max(0, target + Height - ContentHeight())
            Arrange()
            AutoScrollPosition = New Point(0, target)
        End Sub

        Friend Sub ShowChildren(ByVal item As SensePanelMoreItem)
            Dim cancel As Boolean = False
            RaiseEvent OnBeforeShowItemChildren(item, cancel)
            If cancel Then Exit Sub
            _opened.Push(item)
            ResetView()
            RaiseEvent OnShowItemChildren(item)
        End Sub

        Friend Sub HideChildren()
            If _opened.Count = 0 Then Exit Sub
            Dim item As SensePanelMoreItem = _opened.Pop()
            ResetView()
            RaiseEvent OnHideItemChildren(item)
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            Arrange()
        End Sub

        Private Function ShownItems() As List(Of ISenseListItem)
            If _opened.Count > 0 Then Return _opened.Peek().Children
            Return _items
        End Function

        ''' <summary>
        ''' The controls on show in display order: the back row while children are on show, then the
        ''' items.
        ''' </summary>
        Private Function ShownControls() As List(Of Control)
            Dim shown As New List(Of Control)
            If _opened.Count > 0 Then
                _backRow.Text = _opened.Peek().PrimaryText
                shown.Add(_backRow)
            End If
            For Each listItem As ISenseListItem In ShownItems()
                shown.Add(CType(listItem, Control))
            Next
            Return shown
        End Function

        Private Function ContentHeight() As Integer
            Dim total As Integer = 0
            For Each ctrl As Control In ShownControls()
                total += ctrl.Height
            Next
            Return total
        End Function

        Private Sub ResetView()
            _focusedItem = Nothing
            _extraRoom = 0
            AutoScrollPosition = Point.Empty
            Arrange()
        End Sub

        ''' <summary>
        ''' Makes the controls on show the list's children and stacks them top to bottom at full width.
        ''' </summary>
        Private Sub Arrange()
            Dim shown As List(Of Control) = ShownControls()
            ' The list has no border, so its size is its client size without scroll bars. A tall
            ' list leaves room for the vertical one.
            Dim width As Integer = Me.Width
            If ContentHeight() + _extraRoom > Me.Height Then width -= SystemInformation.VerticalScrollBarWidth

            SuspendLayout()
            For i As Integer = Controls.Count - 1 To 0 Step -1
                If Not shown.Contains(Controls(i)) Then
                    ' Keys must not go on to a control that is no longer on show.
                    If Controls(i).ContainsFocus Then Focus()
                    Controls.RemoveAt(i)
                End If
            Next
            Dim top As Integer = AutoScrollPosition.Y
            For i As Integer = 0 To shown.Count - 1
                If Not Controls.Contains(shown(i)) Then Controls.Add(shown(i))
                Controls.SetChildIndex(shown(i), i)
                shown(i).SetBounds(0, top, width, shown(i).Height)
                top += shown(i).Height
            Next
            AutoScrollMinSize = New Size(0, top - AutoScrollPosition.Y + _extraRoom)
            ResumeLayout()
        End Sub

    End Class

    ''' <summary>
    ''' The row above a more item's children: an arrow and the opened item's PrimaryText. A click on
    ''' it, handled in OnMouseUp, shows the list again.
    ''' </summary>
    Friend Class SenseBackRow
        Inherits Control

        Private ReadOnly _list As SenseListControl

        Public Sub New(ByVal list As SenseListControl)
            _list = list
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
            BackColor = Color.Gainsboro
            Height = 26
        End Sub

        Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
            MyBase.OnTextChanged(e)
            Invalidate()
        End Sub

        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            If e.Button = MouseButtons.Left AndAlso New Rectangle(0, 0, Width, Height).Contains(e.Location) Then
                _list.HideChildren()
            End If
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Using bold As New Font(Font, FontStyle.Bold)
                SenseDrawing.DrawLine(e.Graphics, "<", bold, ForeColor, New Rectangle(0, 0, 24, Height), StringAlignment.Center)
                SenseDrawing.DrawLine(e.Graphics, Text, bold, ForeColor, New Rectangle(24, 0, Width - 30, Height), StringAlignment.Near)
            End Using
            e.Graphics.DrawLine(Pens.Gray, 0, Height - 1, Width, Height - 1)
        End Sub

    End Class

End Namespace
