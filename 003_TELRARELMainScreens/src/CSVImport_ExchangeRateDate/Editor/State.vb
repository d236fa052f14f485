' An immutable snapshot of whether an import is in progress.
Namespace CSVImport_ExchangeRateDate.Editor
	Public Structure State
		Public ReadOnly Property IsImportInProgress As Boolean

		Public Sub New(IsImportInProgress As Boolean)
			_IsImportInProgress = IsImportInProgress
		End Sub
	End Structure
End Namespace
