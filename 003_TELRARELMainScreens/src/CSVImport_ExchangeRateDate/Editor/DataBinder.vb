' Reloads the screen's controls. On first load it clears the import flag, selection and progress
' text, then fetches the exchange rate sources into the shared cache and binds them to the combo
' by ID and name.
Imports RalnoRo.WinForms
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Namespace CSVImport_ExchangeRateDate.Editor
	Public Class DataBinder
#Region "Properties"
		Private ReadOnly _cfg As Configuration
		Public Property IsDirty As Boolean = False
#End Region

		Sub New(configuration As Configuration)
			_cfg = configuration
		End Sub

		Public Sub RefreshControls()
			With _cfg.Fields
				Settings.WFSV.IsSuppressEvents = True
				If Not _cfg.IsInitialised Then
					.IsImportInProgress = False
					.ExchangeRateSourceIDComboBox.SelectedValue = Nothing
					.ImportProgressTextBox.Value = Nothing
				End If
				SCREENDATA.ExchangeRateSourceIDComboBox_CACHEITEM = common.Helpers.RENNONOR.DataLayer.ExchangeRateSource.Get(True)
				' A failed fetch is thrown as a ScreenDataException, which Refresh turns into
				' abort-and-close.
				If Not SCREENDATA.ExchangeRateSourceIDComboBox_CACHEITEM.Success Then
					Throw New Structures.ScreenDataException(SCREENDATA.ExchangeRateSourceIDComboBox_CACHEITEM, False, False)
				End If
				.ExchangeRateSourceIDComboBox.Initialize(SCREENDATA.ExchangeRateSourceIDComboBox_CACHEITEM.Data, Silos.ExchangeRateSource.Fields.EXCHANGERATESOURCEID, Silos.ExchangeRateSource.Fields.EXCHANGERATESOURCENAME)
				Settings.WFSV.IsSuppressEvents = False
				IsDirty = False
			End With
		End Sub

		Public Sub SetControlInitialValues()
		End Sub
	End Class
End Namespace
