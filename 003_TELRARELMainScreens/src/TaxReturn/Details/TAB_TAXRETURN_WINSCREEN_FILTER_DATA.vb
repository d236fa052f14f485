' Keeps a module-wide cache entry for the question filter's list and reports whether it is still
' usable, dropping it once stale.
Imports TELRAREL.Common.DAL.Framework

Namespace TaxReturn.Details
	Module TAB_TAXRETURN_WINSCREEN_FILTER_DATA
		Public Property QuestionID_CACHEITEM As CacheItem


		Public Function IsValid(ByVal screenFields As Fields) As Boolean
			' Without full permission on the combo box the cache is not checked, so the result is
			' True even with no entry.
			If screenFields.TaxReturn_WinScreen_QuestionIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Full Then
				If QuestionID_CACHEITEM Is Nothing Then Return False
				' A stale entry is cleared, so later calls return False at the null check.
				If Common.Helpers.RENNONOR.DataLayer.QuestionSet.CacheExists(QuestionID_CACHEITEM.CacheItemID) = False Or QuestionID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
					QuestionID_CACHEITEM = Nothing
					Return False
				End If
			End If

			Return True
		End Function
	End Module
End Namespace
