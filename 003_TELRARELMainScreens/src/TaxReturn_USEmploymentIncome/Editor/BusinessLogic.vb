' Holds the screen configuration shared by the partial BusinessLogic class, and opens the
' stock-option editor to add a row.
Namespace TaxReturn_USEmploymentIncome.Editor
Public Class BusinessLogic

#Region " Declarations "

  Private ReadOnly _cfg As Configuration

  ''' <summary>
  ''' Returns the snapshot last stored by RefreshState.
  ''' </summary>
  Friend ReadOnly Property CurrentState As State
    Get
      Return _currentState
    End Get
  End Property

#End Region

#Region " Constructor "

  Public Sub New(config As Configuration)
    _cfg = config
  End Sub

#End Region

#Region " Buttons and Key Controls "

  ''' <summary>
  ''' Adds a row for the current TaxReturnID. When edits are unsaved nothing reloads; otherwise a
  ''' full refresh follows unless the dialog was cancelled without row-version validation.
  ''' </summary>
  Public Sub MAIN_ADDTAXEMPLOYMENTSTOCKOPTION_USBUTTON_Click(sender As Object, e As EventArgs)
    With _cfg.Fields
      Dim dr As RalnoRo.WinForms.Layout.Screens.ScreenResult = Base.App.MainForm.OpenDialog(GetType(TELRAREL.Main.Screens.TaxEmploymentStockOption_US.Editor.Configuration), New TELRAREL.Main.Screens.TaxEmploymentStockOption_US.Editor.SpawnParameters With {
          .TaxReturnID = _cfg.Fields.TaxReturnID
      })
      If Not _cfg.DataBinder.IsDirty Then
        If dr.Result <> DialogResult.Cancel OrElse dr.HasRowVersionValidation Then _cfg.Refresh()
      End If
    End With
  End Sub

#End Region

End Class
End Namespace
