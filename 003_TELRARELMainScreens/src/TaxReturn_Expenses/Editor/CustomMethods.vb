' Decides, before a save, whether the screen should close afterwards, based on two combo boxes in
' the shared configuration.
Imports TELRAREL.Common

Namespace TaxReturn_Expenses.Editor
    Public Class CustomMethods : Inherits RalnoRo.WinForms.Base.CustomMethods

#Region "Class Level Declarations"
        ''' <summary>
        ''' Shared configuration that holds the screen's fields and its close-on-save flag; it is
        ''' set once in the constructor.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
#End Region

#Region "Constructor/Destructor"
        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub
#End Region

#Region "Web Service Calls"
#End Region

#Region "Code"
#End Region

#Region "Form Events"
#End Region

#Region "Screen Specific"
        Friend Function Main_PreSave(sender As System.Object, e As System.EventArgs) As Structures.ICustomMethodResult
            With _cfg.Fields
                ' If either selected value equals 1, the screen stays open. For example, US at 1
                ' and non-US at 2 keeps it open, while neither at 1 closes it.
                If .USExpenseYNAnswerIDComboBox.SelectedValue = 1 OrElse .NonUSExpenseYNAnswerIDComboBox.SelectedValue = 1 Then
                    _cfg.IsCloseOnSave = False
                Else
                    _cfg.IsCloseOnSave = True
                End If
            End With
            ' Success is returned on every path.
            Return New Structures.CustomMethodSuccess()
        End Function
#End Region

    End Class
End Namespace
