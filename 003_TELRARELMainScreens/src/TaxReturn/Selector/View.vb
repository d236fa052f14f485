' Builds the selector's layout from the controls held in Fields: a main vertical panel holding a
' group panel, with the search row above the grid, and a footer bar of buttons. CreateScreen is
' the entry point that Configuration.GetScreenView calls. Each panel function creates its panel
' through RENNONOR.View and assigns it to its function-name variable, which VB returns at End
' Function.
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Layout.Panels
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Main.Screens.TaxReturn.Selector

Namespace TaxReturn.Selector
    Public Class View
        Friend Delegate Sub GridStateChanged(state As Boolean)
#Region "Constructor"
        Sub New(config As Configuration)
            _cfg = config
        End Sub
#End Region

#Region "Main Panel Definition"
        Friend Function CreateScreen() As LayoutPanel
            Return Screen()
        End Function

        Private Function Screen() As LayoutPanel
            Return MainPanel()
        End Function


        Private Function MainPanel() As LayoutPanel

            MainPanel = RENNONOR.View.CreateVerticalLayoutPanel("Main Panel")

            MainPanel.HasBorder = False

            ' The group panel is anchored to resize vertically with the dialog, while the footer
            ' is anchored only horizontally, so extra height goes to the grid area.
            MainPanel.AddComponent( _
                VerticalGroupPanel(), _
                BaseControl.AnchorActions.Anchor_To_Container_And_Resize_Vertical)

            MainPanel.AddComponent( _
                ButtonsPanel(), _
                BaseControl.AnchorActions.Anchor_To_Container_Horizontally)

        End Function
#End Region

#Region "Grid"
        Private Function VerticalGroupPanel() As LayoutPanel
            VerticalGroupPanel = RENNONOR.View.CreateVerticalLayoutPanel("Vertical Group Panel")
            VerticalGroupPanel.HasBorder = False
            ' The search row is added before the grid, so it sits above it in the vertical panel.
            With _cfg.Fields
                VerticalGroupPanel.AddComponent( _
                    HorizontalGroupPanel, _
                    BaseControl.AnchorActions.Anchor_To_Container_And_Resize_Horizontal)

                ' The grid is anchored to resize in both directions and scaled to fit, filling the
                ' space the search row leaves.
                VerticalGroupPanel.AddComponent( _
                    .Grid, _
                    BaseControl.AnchorActions.Anchor_To_Container_And_Resize, _
                    BaseControl.ScaleActions.Scale_To_Fit)

            End With
        End Function

        Private Function HorizontalGroupPanel() As LayoutPanel
            HorizontalGroupPanel = RENNONOR.View.CreateHorizontalLayoutPanel("Horizontal Group Panel")
            With _cfg.Fields
                HorizontalGroupPanel.AddComponent( _
                    .SearchLabel, _
                    BaseControl.AnchorActions.Centre_To_Container_Vertically)
                ' A spacer of 5 separates the label from the box.
                HorizontalGroupPanel.AddSpacer(5)
                HorizontalGroupPanel.AddComponent( _
                    .SearchTextBox, _
                    BaseControl.AnchorActions.Centre_To_Container_Vertically)
            End With
        End Function
#End Region

#Region "Button Footer Bar"
        Private Function ButtonsPanel() As LayoutPanel
            ButtonsPanel = RENNONOR.View.CreateHorizontalLayoutPanel("Buttons Panel")
            ButtonsPanel.HasBorder = False
            ButtonsPanel.IsDialogFooter = True
            With _cfg.Fields
                ' Cancel is placed at the right edge first, so Clear, anchored to the left of the
                ' preceding component, sits just left of it.
                ButtonsPanel.AddComponent( _
                    .MainCancelButton, _
                    BaseControl.AnchorActions.Right_To_Container)

                ButtonsPanel.AddComponent( _
                    .MainClearButton, _
                    BaseControl.AnchorActions.Right_To_Left_Of_Component)

            End With
        End Function
#End Region

        Private ReadOnly _cfg As Selector.Configuration
    End Class
End Namespace
