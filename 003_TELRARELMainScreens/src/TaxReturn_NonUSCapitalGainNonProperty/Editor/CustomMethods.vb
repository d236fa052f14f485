#Region "Option Statements"

Option Strict On
Option Explicit On

#End Region

#Region "Imports"

Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Structures
Imports TELRAREL.Main.Screens.TaxCapitalGain
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Interfaces

#End Region

Namespace TaxReturn_NonUSCapitalGainNonProperty.Editor

#Region "Class Definition"

    ''' <summary>
    ''' Screen-specific hooks called by BusinessLogic; currently only the pre-save step that chooses
    ''' whether the dialog closes after saving.
    ''' </summary>
    Public Class CustomMethods
        Inherits RalnoRo.WinForms.Base.CustomMethods


#Region "Constructor"

        ''' <summary>
        ''' The configuration class holds all the variables, properties, events and methods
        ''' that pertain specifically to the screen or tab that the user is interacting with.
        ''' </summary>
        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

        Private ReadOnly _cfg As Configuration

#End Region

#Region "Custom Methods"

#Region "Main_PreSave"

#Region "Pre-Save Event Method"

        ''' <summary>
        ''' This method is triggered by and runs before a user attempts
        ''' to save the screen. If any process marked as being required in
        ''' the function throws an error, a message will be displayed to the
        ''' user and the screen will not save.
        ''' </summary>
        Friend Function Main_PreSave(sender As Object, e As EventArgs) As ICustomMethodResult

            ' Only a selected value of exactly 1 keeps the dialog open after a successful save;
            ' any other value, including no selection, closes it. MainSaveButton_Click reads this
            ' flag after Main_Save succeeds.
            If _cfg.Fields.NonUSCapitalGainNonPropertyYNAnswerIDComboBox.SelectedValue = 1 Then
                _cfg.IsCloseOnSave = False
            Else
                _cfg.IsCloseOnSave = True
            End If

            Return New CustomMethodSuccess

        End Function

#End Region

#End Region

#End Region

    End Class

#End Region

End Namespace
