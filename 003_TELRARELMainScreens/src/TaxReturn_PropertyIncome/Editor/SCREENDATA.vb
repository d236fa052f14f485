' Keeps the cache entries loaded for the property income editor: one for the screen's record, one
' for its yes/no combo box, and one for the property grid list. Each IsValid check tests the
' stored entries against the data layer cache and their expiry times, and clears a stale entry so
' callers know to reload.
#Region "Additional Namespaces"

Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

#End Region

Namespace TaxReturn_PropertyIncome.Editor

#Region "SCREEN DATA"
	Module SCREENDATA

		Private _CacheItem As CacheItem
		Public Property CacheItem As CacheItem
			Get
				Return _CacheItem
			End Get
			Set(value As CacheItem)
				_CacheItem = value
			End Set
		End Property

		Private _PropertyIncomeYNAnswerIDComboBox_CACHEITEM As CacheItem
		Public Property PropertyIncomeYNAnswerIDComboBox_CACHEITEM As CacheItem
			Get
				Return _PropertyIncomeYNAnswerIDComboBox_CACHEITEM
			End Get
			Set(value As CacheItem)
				_PropertyIncomeYNAnswerIDComboBox_CACHEITEM = value
			End Set
		End Property

		''' <summary>
		''' Returns False and clears the first entry found missing, unknown to the data layer cache,
		''' or past its expiry; a Nothing combo entry counts as valid, and if the screen entry fails
		''' the combo entry is not checked.
		''' </summary>
		Public Function IsValid() As Boolean

			If CacheItem Is Nothing OrElse
				Not RENNONOR.DataLayer.TaxReturn_PropertyIncome.CacheExists(CacheItem.CacheItemID) OrElse
				CacheItem.ExpiryDateTime <= Date.Now Then
				CacheItem = Nothing
				Return False
			ElseIf PropertyIncomeYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso
				(Not RENNONOR.DataLayer.YNAnswer.CacheExists(PropertyIncomeYNAnswerIDComboBox_CACHEITEM.CacheItemID) OrElse
				PropertyIncomeYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
				PropertyIncomeYNAnswerIDComboBox_CACHEITEM = Nothing
				Return False
			End If

			Return True

		End Function

	End Module
#End Region

#Region "Grid Data"
	Module Grid_DATA

		Private _CacheItem As CacheItem
		Public Property CacheItem As CacheItem
			Get
				Return _CacheItem
			End Get
			Set(value As CacheItem)
				_CacheItem = value
			End Set
		End Property

		''' <summary>
		''' Same rule for the grid entry alone; once cleared, every later call returns False until a
		''' new CacheItem is assigned.
		''' </summary>
		Public Function IsValid() As Boolean

			'The validation attempts to see if the data needs to be refreshed or not.

			If CacheItem Is Nothing OrElse
				Not RENNONOR.DataLayer.TaxProperty_GridList.CacheExists(CacheItem.CacheItemID) OrElse
				CacheItem.ExpiryDateTime <= Date.Now Then
				CacheItem = Nothing
				Return False
			End If

			Return True

		End Function

	End Module
#End Region

End Namespace
