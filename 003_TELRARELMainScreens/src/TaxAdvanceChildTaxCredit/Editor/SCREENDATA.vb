' Holds the editor's one shared cached row; IsValid clears it and returns False once it is
' missing, gone from the data layer, or expired.
Imports TELRAREL.Common

Namespace TaxAdvanceChildTaxCredit.Editor
Friend Module SCREENDATA

	Public Property CacheItem As DAL.Framework.CacheItem

	Public Function IsValid() As Boolean
		If CacheItem Is Nothing OrElse (Not Helpers.RENNONOR.DataLayer.TaxAdvanceChildTaxCredit.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now) Then
			CacheItem = Nothing
			Return False
		Else
			Return True
		End If
	End Function

End Module
End Namespace
