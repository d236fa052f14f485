Imports TELRAREL.Common.Structures

Namespace TaxReturn_MaritalStatus.Editor
  ''' <summary>
  ''' Hooks of the marital status editor, written like the nationality editor's.
  ''' </summary>
  Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

    Private ReadOnly _cfg As Configuration

    Friend Sub New(config As Configuration)
      _cfg = config
    End Sub

    ''' <summary>
    ''' Unmarks the marital status as taken from the proforma and empties the spouse names it
    ''' brought, so the user can enter them; RefreshState then lifts the proforma locks.
    ''' </summary>
    Friend Function Main_ClearProformaSpouseInfoButton_Click(sender As Object, e As EventArgs) As ICustomMethodResult
      With _cfg.Fields
        .IsProformaMaritalStatus = False
        .SpouseFirstNameTextBox.Value = Nothing
        .SpouseMiddleNameTextBox.Value = Nothing
        .SpouseLastNameTextBox.Value = Nothing
      End With
      _cfg.DataBinder.IsDirty = True
      _cfg.BusinessLogic.RefreshState()
      Return New CustomMethodSuccess
    End Function

    ''' <summary>
    ''' The marital status has no check of its own beyond the data binder's pre-save.
    ''' </summary>
    Friend Function Main_PreSave(sender As Object, e As EventArgs) As ICustomMethodResult
      Return New CustomMethodSuccess
    End Function

  End Class
End Namespace
