' After initialisation, a new address (one with no AddressID) whose IsUS flag is True gets country
' value 2 preselected; every other case is left unchanged, and success is returned.
Namespace Address.Editor
Public Class CustomMethods
  Inherits RalnoRo.WinForms.Base.CustomMethods

  Private ReadOnly _cfg As Configuration

  Friend Sub New(Config As Configuration)
    _cfg = Config
  End Sub

  Friend Function PostInitialise() As Common.Structures.ICustomMethodResult

    With _cfg.Fields

      If Not .AddressID.HasValue Then
        If .IsUS = True Then
          .CountryIDComboBox.SelectedValue = 2
        End If
      End If

    End With

    Return New Common.Structures.CustomMethodSuccess

  End Function


End Class
End Namespace
