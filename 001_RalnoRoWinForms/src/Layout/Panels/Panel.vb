' Wraps a LayoutPanel built from view sections in a borderless, fill-docked scrollable panel,
' optionally with a vertical scroll range, and keeps scrollbar range errors from reaching the
' user.
Imports Telerik.WinControls.UI
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Base

Namespace Layout.Panels
Public Class Panel : Inherits RadScrollablePanel

    Sub New()
        Me.Padding = New Padding(0)
        Me.Margin = New Padding(0)
        Me.TabStop = False
        Me.DoubleBuffered = True
        Me.AutoScroll = False
        Me.PanelElement.Border.Width = 0
        Me.Dock = DockStyle.Fill
        Me.MaximumSize = New Size(0, 0)
        Me.AutoSize = False

        SetStyle(ControlStyles.UserPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint, True)
        SetStyle(ControlStyles.ResizeRedraw, True)
    End Sub
    Public Sub New(viewSections As List(Of ViewSection), Optional scrollBarHeight As Integer? = Nothing, Optional padding As Padding = Nothing)
        Me.New()

        If scrollBarHeight IsNot Nothing Then
            Me.AutoScroll = True
            ' A zero width means only vertical scrolling, once the client is shorter than the
            ' given height; the scrollbar element gets a 2-pixel right margin and the bar widens
            ' by the same 2 pixels.
            Me.AutoScrollMinSize = New Size(0, scrollBarHeight)

            Me.VerticalScrollbar.ScrollBarElement.Margin = New Padding(0, 0, 2, 0)
            Me.VerticalScrollbar.Width += 2
        End If

        ' An omitted padding arrives as a zero Padding with HasValue set, so the layout panel's
        ' padding is set to zero.
        Me.Controls.Add(New LayoutPanel(viewSections, padding))
    End Sub
    Protected Overrides Sub SynchronizeScrollbars(scrollPoint As Point)
        Try
            MyBase.SynchronizeScrollbars(scrollPoint)
        Catch ex As Exception
            ' Range errors whose message contains this text are dropped silently; any other
            ' failure is logged and also swallowed, never rethrown.
            If Not ex.Message.Contains("must be between 'Minimum' and 'Maximum'") Then
                App.MainForm.LogHandledWindowsException("Panel.Resize", Nothing, Me.Name, ex)
            End If
        End Try
    End Sub
End Class
End Namespace
