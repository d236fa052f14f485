' Keeps one shared cache handle for the summary grid's list and one for the detail grid's list,
' and decides whether each handle still points at usable cached data. IsValid returns False and
' clears the handle when the data layer no longer holds the entry or its expiry time has passed or
' been reached.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers.RENNONOR.DataLayer

Namespace Project_DIRKPIPerformanceByTeamMember.Details

	Friend Module Project_DIRKPIPerformanceByTeamMemberSummaryGrid_DATA

		Public Property CacheItem As CacheItem

		''' <summary>
		''' Unlike the filter checks there is no permission gate, so a Nothing handle always fails.
		''' </summary>
		Public Function IsValid() As Boolean

			If CacheItem Is Nothing Then
				Return False
			ElseIf Not RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberSummaryList.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
				CacheItem = Nothing
				Return False
			End If

			Return True
		End Function


	End Module

	Friend Module Project_DIRKPIPerformanceByTeamMemberGrid_DATA

		Public Property CacheItem As CacheItem

		''' <summary>
		''' Follows the same rule as the summary grid, but checks against the detail list's cache.
		''' </summary>
		Public Function IsValid() As Boolean

			If CacheItem Is Nothing Then
				Return False
			ElseIf Not RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberList.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
				CacheItem = Nothing
				Return False
			End If

			Return True
		End Function

	End Module

End Namespace
