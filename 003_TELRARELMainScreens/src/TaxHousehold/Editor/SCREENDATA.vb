Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace TaxHousehold.Editor

	''' <summary>
	''' Module state is shared by every editor instance, so a cache entry cleared by one instance is
	''' cleared for all.
	''' </summary>
	Module SCREENDATA

		''' <summary>
		''' Share the list of items used to populate the lookups in the form.
		''' Useful when forms are loaded NOT as singletons
		''' </summary>
		Public Property CacheItem As CacheItem

		''' <summary>
		''' Stores an instance of the TaxRelationshipIDComboBox CacheItem
		''' </summary>
		Public Property TaxRelationshipIDComboBox_CACHEITEM As CacheItem

		''' <summary>
		''' Stores an instance of the TSJTypeIDComboBox CacheItem
		''' </summary>
		Public Property TSJTypeIDComboBox_CACHEITEM As CacheItem


		''' <summary>
		''' Returns False on the first stale entry and clears only that entry, so later entries are
		''' not checked in that call. A missing main CacheItem fails, but a missing combo entry
		''' counts as valid. An expiry equal to Date.Now counts as expired.
		''' </summary>
		Public Function IsValid() As Boolean
			Dim result As Boolean
			If CacheItem Is Nothing Then
				result = False
			ElseIf RENNONOR.DataLayer.TaxHousehold.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then
				' Clearing the entry makes every later call return False until a new CacheItem is
				' assigned.
				CacheItem = Nothing
				result = False
			ElseIf Not TaxRelationshipIDComboBox_CACHEITEM Is Nothing AndAlso (RENNONOR.DataLayer.TaxRelationship.CacheExists(TaxRelationshipIDComboBox_CACHEITEM.CacheItemID) = False Or TaxRelationshipIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
				TaxRelationshipIDComboBox_CACHEITEM = Nothing
				result = False
			ElseIf Not TSJTypeIDComboBox_CACHEITEM Is Nothing AndAlso (RENNONOR.DataLayer.TSJType.CacheExists(TSJTypeIDComboBox_CACHEITEM.CacheItemID) = False Or TSJTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
				TSJTypeIDComboBox_CACHEITEM = Nothing
				result = False
			Else
				result = True
			End If
			Return result
		End Function

	End Module

End Namespace
