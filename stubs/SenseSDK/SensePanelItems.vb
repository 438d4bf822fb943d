' Stand-in for the SenseSDK controls (a Windows Mobile UI library no registry serves): the list
' items. Each is a Windows Forms control that the list stacks at full width; the items that take
' input host real Windows Forms controls.
Imports StedySoft.SenseSDK.DrawingCE.SenseAPIs

Namespace StedySoft.SenseSDK

    ''' <summary>
    ''' What every item shares. It is public only because the public items derive from it.
    ''' </summary>
    Public MustInherit Class SensePanelBase
        Inherits Control
        Implements SenseListControl.ISenseListItem

        Friend Sub New(ByVal name As String)
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
            BackColor = Color.White
            MyBase.Name = name
        End Sub

        Public Shadows Property Name() As String Implements SenseListControl.ISenseListItem.Name
            Get
                Return MyBase.Name
            End Get
            Set(ByVal value As String)
                MyBase.Name = value
            End Set
        End Property

        ''' <summary>
        ''' The item's rectangle in the list, that is its Bounds.
        ''' </summary>
        Public Shadows ReadOnly Property ClientRectangle() As Rectangle Implements SenseListControl.ISenseListItem.ClientRectangle
            Get
                Return Bounds
            End Get
        End Property

        ''' <summary>
        ''' Puts a Windows Forms control on the item. When it gets the focus, the item becomes the
        ''' list's FocusedItem.
        ''' </summary>
        Friend Sub Host(ByVal ctrl As Control)
            Controls.Add(ctrl)
            AddHandler ctrl.GotFocus, AddressOf Hosted_GotFocus
        End Sub

        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            MyBase.OnGotFocus(e)
            MarkFocused()
        End Sub

        Private Sub Hosted_GotFocus(ByVal sender As Object, ByVal e As EventArgs)
            MarkFocused()
        End Sub

        Private Sub MarkFocused()
            Dim list As SenseListControl = TryCast(Parent, SenseListControl)
            If list IsNot Nothing Then list.FocusedItem = Me
        End Sub

        Friend Function TextColor() As Color
            Return If(Enabled, ForeColor, SystemColors.GrayText)
        End Function

        Friend Sub DrawSeparator(ByVal g As Graphics)
            g.DrawLine(Pens.LightGray, 4, Height - 1, Width - 4, Height - 1)
        End Sub

    End Class

    ''' <summary>
    ''' A row of text: PrimaryText (one or more lines) with SecondaryText below it.
    ''' </summary>
    Public Class SensePanelItem
        Inherits SensePanelBase

        Public Property ButtonAnimation() As Boolean

        Public Sub New(ByVal name As String)
            MyBase.New(name)
            Height = 26
        End Sub

        Public Property PrimaryText() As String = ""

        Public Property SecondaryText() As String = ""

        Public Property PrimaryTextAlignment() As SenseFont.PanelTextAlignment = SenseFont.PanelTextAlignment.TopLeft

        Public Property SecondaryTextAlignment() As SenseFont.PanelTextAlignment = SenseFont.PanelTextAlignment.TopLeft

        Public Property ShowSeparator() As Boolean = True

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim area As New Rectangle(6, 3, Width - 12, Height - 6)
            Dim used As Integer = SenseDrawing.DrawBlock(e.Graphics, PrimaryText, Font, TextColor(), area, PrimaryTextAlignment)
            area.Y += used
            area.Height -= used
            SenseDrawing.DrawBlock(e.Graphics, SecondaryText, Font, Color.Gray, area, SecondaryTextAlignment)
            If ShowSeparator Then DrawSeparator(e.Graphics)
        End Sub

    End Class

    ''' <summary>
    ''' A row with a thumbnail, PrimaryText in bold, SecondaryText below and an arrow at its right end.
    ''' The arrow opens the item's Children in the list.
    ''' </summary>
    Public Class SensePanelMoreItem
        Inherits SensePanelBase

        Private Const ArrowWidth As Integer = 30
        Private Const ThumbnailSize As Integer = 16

        Private ReadOnly _children As New List(Of SenseListControl.ISenseListItem)

        Public Shadows Event OnClick(ByVal Sender As Object)

        Public Property ButtonAnimation() As Boolean
        Public Property ProcessEntireButton() As Boolean

        Public Sub New(ByVal name As String)
            MyBase.New(name)
            Height = 40
        End Sub

        Public Property PrimaryText() As String = ""

        Public Property SecondaryText() As String = ""

        Public Property IThumbnail() As Microsoft.Drawing.IImage

        ''' <summary>
        ''' The items shown in place of the list when this item is opened.
        ''' </summary>
        Public ReadOnly Property Children() As List(Of SenseListControl.ISenseListItem)
            Get
                Return _children
            End Get
        End Property

        ''' <summary>
        ''' Clicks are handled here, where their place is known: a click on the arrow at the right end
        ''' (or anywhere, with ProcessEntireButton) opens the children, a click elsewhere raises OnClick.
        ''' </summary>
        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            If e.Button <> MouseButtons.Left OrElse Not New Rectangle(0, 0, Width, Height).Contains(e.Location) Then Exit Sub
            If ProcessEntireButton OrElse e.X >= Width - ArrowWidth Then
                Dim list As SenseListControl = TryCast(Parent, SenseListControl)
                If list IsNot Nothing Then list.ShowChildren(Me)
            Else
                RaiseEvent OnClick(Me)
            End If
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim left As Integer = 6
            If IThumbnail IsNot Nothing Then
                IThumbnail.Draw(e.Graphics, New Rectangle(6, (Height - ThumbnailSize) \ 2, ThumbnailSize, ThumbnailSize))
                left += ThumbnailSize + 6
            End If
            Dim area As New Rectangle(left, 3, Width - left - ArrowWidth, Height - 6)
            Using bold As New Font(Font, FontStyle.Bold)
                Dim used As Integer = SenseDrawing.DrawBlock(e.Graphics, PrimaryText, bold, TextColor(), area, SenseFont.PanelTextAlignment.TopLeft)
                area.Y += used
                area.Height -= used
                SenseDrawing.DrawBlock(e.Graphics, SecondaryText, Font, Color.Gray, area, SenseFont.PanelTextAlignment.TopLeft)
                e.Graphics.DrawLine(Pens.LightGray, Width - ArrowWidth, 4, Width - ArrowWidth, Height - 5)
                SenseDrawing.DrawLine(e.Graphics, ">", bold, TextColor(), New Rectangle(Width - ArrowWidth, 0, ArrowWidth, Height), StringAlignment.Center)
            End Using
            DrawSeparator(e.Graphics)
        End Sub

    End Class

    ''' <summary>
    ''' A section bar showing its text.
    ''' </summary>
    Public Class SensePanelDividerItem
        Inherits SensePanelBase

        Public Sub New(ByVal name As String, ByVal text As String)
            MyBase.New(name)
            Height = 20
            BackColor = Color.SlateGray
            ForeColor = Color.White
            Me.Text = text
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Using bold As New Font(Font, FontStyle.Bold)
                SenseDrawing.DrawLine(e.Graphics, Text, bold, ForeColor, New Rectangle(6, 0, Width - 12, Height), StringAlignment.Near)
            End Using
        End Sub

    End Class

    ''' <summary>
    ''' A label with a text box, the label above the box (Over, Vertical) or beside it (OneLine,
    ''' Horizontal), where LabelWidth is its percent of the width.
    ''' </summary>
    Public Class SensePanelTextboxItem
        Inherits SensePanelBase

        Private Const LabelHeight As Integer = 16

        Private ReadOnly _box As New ClickFocusTextBox
        Private _labelWidth As Integer = 25
        Private _layout As SenseTexboxLayoutStyle = SenseTexboxLayoutStyle.Over

        ''' <summary>
        ''' Raised when the text box gets the focus.
        ''' </summary>
        Public Shadows Event GotFocus As EventHandler

        Public Sub New()
            Me.New("")
        End Sub

        Public Sub New(ByVal name As String)
            MyBase.New(name)
            Height = DefaultHeight(_layout)
            Host(_box)
            ' Added after the handler of Host, so the list's FocusedItem is already this item.
            AddHandler _box.GotFocus, AddressOf Box_GotFocus
            PlaceBox()
        End Sub

        Public ReadOnly Property Textbox() As TextBox
            Get
                Return _box
            End Get
        End Property

        Public Overrides Property Text() As String
            Get
                Return _box.Text
            End Get
            Set(ByVal value As String)
                _box.Text = value
            End Set
        End Property

        Public Property MaxLength() As Integer
            Get
                Return _box.MaxLength
            End Get
            Set(ByVal value As Integer)
                _box.MaxLength = value
            End Set
        End Property

        ''' <summary>
        ''' Where the caret goes; a place past the end of the text is the end.
        ''' </summary>
        Public Property SelectionStart() As Integer
            Get
                Return _box.SelectionStart
            End Get
            Set(ByVal value As Integer)
                _box.SelectionStart = Math.Max(0, Math.Min(value, _box.TextLength))
            End Set
        End Property

        Public Property LabelText() As String = ""

        Public Property LabelWidth() As Integer
            Get
                Return _labelWidth
            End Get
            Set(ByVal value As Integer)
                _labelWidth = value
                PlaceBox()
            End Set
        End Property

        Public Property LayoutSytle() As SenseTexboxLayoutStyle
            Get
                Return _layout
            End Get
            Set(ByVal value As SenseTexboxLayoutStyle)
                ' The height follows the layout unless the caller chose another one.
                Dim keepHeight As Boolean = Height <> DefaultHeight(_layout)
                _layout = value
                If Not keepHeight Then Height = DefaultHeight(_layout)
                PlaceBox()
            End Set
        End Property

        Public Property ShowSeparator() As Boolean = False

        Private Sub Box_GotFocus(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent GotFocus(Me, e)
        End Sub

        Private Shared Function LabelAbove(ByVal layout As SenseTexboxLayoutStyle) As Boolean
            Return layout = SenseTexboxLayoutStyle.Over OrElse layout = SenseTexboxLayoutStyle.Vertical
        End Function

        Private Function DefaultHeight(ByVal layout As SenseTexboxLayoutStyle) As Integer
            If LabelAbove(layout) Then Return LabelHeight + _box.PreferredHeight + 6
            Return _box.PreferredHeight + 6
        End Function

        Private Function LabelPart() As Integer
            Return Width * _labelWidth \ 100
        End Function

        Private Sub PlaceBox()
            If LabelAbove(_layout) Then
                _box.SetBounds(4, LabelHeight + 2, Width - 8, _box.Height)
            Else
                _box.SetBounds(LabelPart(), (Height - _box.Height) \ 2, Width - LabelPart() - 4, _box.Height)
            End If
            Invalidate()
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            PlaceBox()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim area As Rectangle
            If LabelAbove(_layout) Then
                area = New Rectangle(4, 1, Width - 8, LabelHeight)
            Else
                area = New Rectangle(4, 0, LabelPart() - 6, Height)
            End If
            SenseDrawing.DrawLine(e.Graphics, LabelText, Font, TextColor(), area, StringAlignment.Near)
            If ShowSeparator Then DrawSeparator(e.Graphics)
        End Sub

        ''' <summary>
        ''' A TextBox that takes the focus once for a click, as on the device. Mono's TextBox takes it
        ''' twice while it handles one mouse press, so a GotFocus handler that moves the focus away
        ''' (frmEditConf's folder picker) would run a second time.
        ''' </summary>
        Private Class ClickFocusTextBox
            Inherits TextBox

            Private Const WM_LBUTTONDOWN As Integer = &H201

            Protected Overrides Sub WndProc(ByRef m As Message)
                If m.Msg = WM_LBUTTONDOWN AndAlso Not Focused Then
                    Focus()
                    ' A GotFocus handler sent the focus elsewhere: the press ends here.
                    If Not Focused Then Exit Sub
                End If
                MyBase.WndProc(m)
            End Sub

        End Class

    End Class

    ''' <summary>
    ''' A check box with PrimaryText. A click on it toggles Status.
    ''' </summary>
    Public Class SensePanelCheckboxItem
        Inherits SensePanelBase

        Private ReadOnly _check As New CheckBox

        ''' <summary>
        ''' Raised whenever Status changes, by a click or from code.
        ''' </summary>
        Public Event OnStatusChanged(ByVal Sender As Object, ByVal Status As ItemStatus)

        Public Property ButtonAnimation() As Boolean
        Public Property ProcessEntireButton() As Boolean

        Public Sub New(ByVal name As String)
            MyBase.New(name)
            Height = 26
            Padding = New Padding(6, 0, 4, 0)
            _check.Dock = DockStyle.Fill
            Host(_check)
            AddHandler _check.CheckedChanged, AddressOf Check_CheckedChanged
        End Sub

        Public Property PrimaryText() As String
            Get
                Return _check.Text
            End Get
            Set(ByVal value As String)
                _check.Text = value
            End Set
        End Property

        Public Property Status() As ItemStatus
            Get
                Return If(_check.Checked, ItemStatus.Active, ItemStatus.Inactive)
            End Get
            Set(ByVal value As ItemStatus)
                _check.Checked = (value = ItemStatus.Active)
            End Set
        End Property

        Private Sub Check_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent OnStatusChanged(Me, Status)
        End Sub

    End Class

    ''' <summary>
    ''' A button across the row.
    ''' </summary>
    Public Class SensePanelButtonItem
        Inherits SensePanelBase

        Private ReadOnly _button As New Button

        Public Shadows Event OnClick(ByVal Sender As Object)

        Public Sub New(ByVal name As String)
            MyBase.New(name)
            Height = 34
            Padding = New Padding(6, 4, 6, 4)
            _button.Dock = DockStyle.Fill
            Host(_button)
            AddHandler _button.Click, AddressOf Button_Click
        End Sub

        Public Overrides Property Text() As String
            Get
                Return _button.Text
            End Get
            Set(ByVal value As String)
                _button.Text = value
            End Set
        End Property

        Private Sub Button_Click(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent OnClick(Me)
        End Sub

    End Class

    ''' <summary>
    ''' A label with a drop-down list to pick one of its Items from.
    ''' </summary>
    Public Class SensePanelComboItem
        Inherits SensePanelBase

        Private ReadOnly _combo As New ComboBox

        ''' <summary>
        ''' An entry of the list: the text shown and the value it stands for.
        ''' </summary>
        Public Class Item
            Friend ReadOnly Text As String
            Friend ReadOnly Value As Object

            Public Sub New(ByVal text As String, ByVal value As Object)
                Me.Text = text
                Me.Value = value
            End Sub

            Public Overrides Function ToString() As String
                Return Text
            End Function
        End Class

        Public Sub New(ByVal name As String)
            MyBase.New(name)
            Height = _combo.PreferredHeight + 8
            _combo.DropDownStyle = ComboBoxStyle.DropDownList
            Host(_combo)
            PlaceCombo()
        End Sub

        Public Property LabelText() As String = ""

        Public ReadOnly Property Items() As ComboBox.ObjectCollection
            Get
                Return _combo.Items
            End Get
        End Property

        ''' <summary>
        ''' The value of the chosen entry. Setting it chooses the entry whose value equals it, compared
        ''' loosely (an enum value equals its number).
        ''' </summary>
        Public Property SelectedValue() As Object
            Get
                Dim chosen As Item = TryCast(_combo.SelectedItem, Item)
                If chosen Is Nothing Then Return Nothing
                Return chosen.Value
            End Get
            Set(ByVal value As Object)
                For i As Integer = 0 To _combo.Items.Count - 1
                    If CType(_combo.Items(i), Item).Value = value Then
                        _combo.SelectedIndex = i
                        Exit For
                    End If
                Next
            End Set
        End Property

        Private Sub PlaceCombo()
            Dim left As Integer = Width * 45 \ 100
            _combo.SetBounds(left, (Height - _combo.Height) \ 2, Width - left - 4, _combo.Height)
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            PlaceCombo()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            SenseDrawing.DrawLine(e.Graphics, LabelText, Font, TextColor(), New Rectangle(6, 0, Width * 45 \ 100 - 10, Height), StringAlignment.Near)
        End Sub

    End Class

    ''' <summary>
    ''' PrimaryText and SecondaryText with a number box at the right end, from 0 to Maximum.
    ''' </summary>
    Public Class SensePanelNumericItem
        Inherits SensePanelBase

        Private Const BoxWidth As Integer = 50

        Private ReadOnly _numeric As New NumericUpDown

        Public Property ButtonAnimation() As Boolean

        Public Sub New(ByVal name As String)
            MyBase.New(name)
            Height = 40
            Host(_numeric)
            PlaceNumeric()
        End Sub

        Public Property PrimaryText() As String = ""

        Public Property SecondaryText() As String = ""

        Public Property Value() As Integer
            Get
                Return CInt(_numeric.Value)
            End Get
            Set(ByVal value As Integer)
                _numeric.Value = value
            End Set
        End Property

        Public Property Maximum() As Integer
            Get
                Return CInt(_numeric.Maximum)
            End Get
            Set(ByVal value As Integer)
                _numeric.Maximum = value
            End Set
        End Property

        Private Sub PlaceNumeric()
            _numeric.SetBounds(Width - BoxWidth - 6, (Height - _numeric.Height) \ 2, BoxWidth, _numeric.Height)
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            PlaceNumeric()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim area As New Rectangle(6, 3, Width - BoxWidth - 18, Height - 6)
            Using bold As New Font(Font, FontStyle.Bold)
                Dim used As Integer = SenseDrawing.DrawBlock(e.Graphics, PrimaryText, bold, TextColor(), area, SenseFont.PanelTextAlignment.TopLeft)
                area.Y += used
                area.Height -= used
                SenseDrawing.DrawBlock(e.Graphics, SecondaryText, Font, Color.Gray, area, SenseFont.PanelTextAlignment.TopLeft)
            End Using
        End Sub

    End Class

    ''' <summary>
    ''' Text drawing shared by the items.
    ''' </summary>
    Friend Module SenseDrawing

        ''' <summary>
        ''' One line, centred in the height of area and cut with an ellipsis where it is too long.
        ''' </summary>
        Sub DrawLine(ByVal g As Graphics, ByVal text As String, ByVal font As Font, ByVal color As Color, ByVal area As Rectangle, ByVal alignment As StringAlignment)
            Using brush As New SolidBrush(color), format As New StringFormat
                format.Alignment = alignment
                format.LineAlignment = StringAlignment.Center
                format.Trimming = StringTrimming.EllipsisCharacter
                format.FormatFlags = StringFormatFlags.NoWrap
                g.DrawString(text, font, brush, area, format)
            End Using
        End Sub

        ''' <summary>
        ''' Text of one or more lines from the top of area. Returns the height it took.
        ''' </summary>
        Function DrawBlock(ByVal g As Graphics, ByVal text As String, ByVal font As Font, ByVal color As Color, ByVal area As Rectangle, ByVal alignment As SenseFont.PanelTextAlignment) As Integer
            If String.IsNullOrEmpty(text) OrElse area.Height <= 0 Then Return 0
            Using brush As New SolidBrush(color), format As New StringFormat
                If alignment = SenseFont.PanelTextAlignment.TopCenter Then format.Alignment = StringAlignment.Center
                format.Trimming = StringTrimming.EllipsisCharacter
                g.DrawString(text, font, brush, area, format)
                Return CInt(Math.Ceiling(g.MeasureString(text, font, area.Width, format).Height))
            End Using
        End Function

    End Module

End Namespace
