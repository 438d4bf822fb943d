' Stand-in for Microsoft.WindowsCE.Forms.InputPanel, the soft keyboard of the Windows Mobile device.
' No keyboard is drawn here: the panel only keeps its Enabled state and reports the part of the
' QVGA desktop (240x268, the size the forms are laid out for) that an 80 pixel panel leaves free.
Imports System.ComponentModel

Namespace Microsoft.WindowsCE.Forms

    Public Class InputPanel
        Inherits Component

        Private Const DesktopWidth As Integer = 240
        Private Const DesktopHeight As Integer = 268
        Private Const PanelHeight As Integer = 80

        Private _enabled As Boolean

        Public Event EnabledChanged As EventHandler

        Public Sub New(ByVal container As IContainer)
            container.Add(Me)
        End Sub

        Public Property Enabled() As Boolean
            Get
                Return _enabled
            End Get
            Set(ByVal value As Boolean)
                If value = _enabled Then Exit Property
                _enabled = value
                RaiseEvent EnabledChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Public ReadOnly Property VisibleDesktop() As Rectangle
            Get
                Return New Rectangle(0, 0, DesktopWidth, DesktopHeight - IIf(_enabled, PanelHeight, 0))
            End Get
        End Property

    End Class

End Namespace
