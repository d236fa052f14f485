' Holds the cached source list shared across the screen. IsValid returns True when no cache is
' held. It clears the cache and returns False if the cache ID is gone or has expired.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace CSVImport_ExchangeRateDate.Editor
	Module SCREENDATA
#Region "Properties"
		Public Property ExchangeRateSourceIDComboBox_CACHEITEM As CacheItem
#End Region

		Public Function IsValid() As Boolean
			If ExchangeRateSourceIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not RENNONOR.DataLayer.ExchangeRateSource.CacheExists(ExchangeRateSourceIDComboBox_CACHEITEM.CacheItemID) Or ExchangeRateSourceIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
				ExchangeRateSourceIDComboBox_CACHEITEM = Nothing
				Return False
			End If
			Return True
		End Function
	End Module
End Namespace
