Imports TELRAREL.Common.Structures

Namespace TaxCapitalGain.Editor
  ''' <summary>
  ''' Hooks of the record editor: a new record of a return without a spouse starts with the first
  ''' TSJ type (taxpayer), as in the sibling record editors.
  ''' </summary>
  Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

    Private ReadOnly _cfg As Configuration

    Friend Sub New(config As Configuration)
      _cfg = config
    End Sub

    Friend Function PostInitialise() As ICustomMethodResult
      With _cfg.Fields
        ' Only unsaved records get the default, so a stored choice is never overwritten.
        If Not .TaxCapitalGainID.HasValue AndAlso .InclSpouse_IsNo.GetValueOrDefault Then .TSJTypeIDComboBox.SelectedValue = 1
      End With
      Return New CustomMethodSuccess()
    End Function

  End Class
End Namespace
