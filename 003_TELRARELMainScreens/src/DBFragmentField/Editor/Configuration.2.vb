' Sets up the database-fragment editor: it owns one Fields instance and passes itself to View and
' CustomMethods, and View reads every control it places from Fields through that reference. The
' constructor calls Configure with the screen type, StartSetup sets the editor's menu key and
' caption, and AfterAllLoads sizes and bounds the main panel's width before adding the field
' columns.
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes.Classes
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common.DAL.Silos

Namespace DBFragmentField.Editor
Public Class Configuration
    Implements IStartSetup
    Implements IAfterAllLoads

    Public ReadOnly Property Fields As New Fields
    Public ReadOnly Property View As New View(Me)
    Public ReadOnly Property CustomMethods As New CustomMethods(Me)

    Public Sub New()
        Configure(Of Screens.DBFragmentField.Screen)()
    End Sub

    Public Sub StartSetup() Implements IStartSetup.StartSetup
        MainEditorMenuKey = "DBFragmentField"
        MainEditorText = "Database Software"
    End Sub

    Public Sub AfterAllLoads() Implements IAfterAllLoads.AfterAllLoads
        With Fields
            .MainScreenMainPanel.SetPanelSize(300, Nothing)
            .MainScreenMainPanel.ResizeMaximumWidth = 900
            .MainScreenMainPanel.ResizeMinimumWidth = 500

            .AddColumns()
        End With
    End Sub
End Class
End Namespace
