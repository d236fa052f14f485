' Holds one ProjectType query: the filter values API.Get sends to usp_GetProjectType, plus the
' loaded rows in the inherited MasterData. On a load, API.Get sends SQLParameters, caches the item
' with the full result, then calls ApplyLinq with the caller's filters. The caller gets a filtered
' copy, and the cached table is never narrowed by filtering.
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.ProjectType
	Public Class CacheItem
		Inherits TELRAREL.Common.DAL.Framework.CacheItem

		''' <summary>
		''' A Boolean, so an omitted IsActive arrives as False, and ApplyLinq reads False as no
		''' restriction on the active flag.
		''' </summary>
		Public Property IsActive As Boolean
		Public Property ProjectTypeID As Integer?
		Public Property TaxAuthorityID As Integer?
		''' <summary>
		''' Sent to the procedure but not part of ApplyLinq's filter, which carries it over from
		''' this item unchanged.
		''' </summary>
		Public Property FilterExtensionTypeID As Integer? ' Default is nothing

		''' <summary>
		''' Each read builds a new list of four input parameters. The list API.Get stores in
		''' Parameters and the one it adds to the command are therefore separate lists.
		''' </summary>
		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				Return New List(Of SqlParameter) From {
					Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive),
					Helpers.ParameterHelper.CreateParameter("ProjectTypeID", SqlDbType.Int, ParameterDirection.Input, ProjectTypeID),
					Helpers.ParameterHelper.CreateParameter("TaxAuthorityID", SqlDbType.Int, ParameterDirection.Input, TaxAuthorityID),
					Helpers.ParameterHelper.CreateParameter("FilterExtensionTypeID", SqlDbType.Int, ParameterDirection.Input, FilterExtensionTypeID)
				}
			End Get
		End Property

		Public ReadOnly Property LinqParameters As List(Of SqlParameter)
			Get
				Dim parameterList As New List(Of SqlParameter)
				parameterList.AddRange(SQLParameters)
				Return parameterList
			End Get
		End Property

		Public Sub New()
		End Sub

		Public Sub New(IsActive As Boolean, ProjectTypeID As Integer?, TaxAuthorityID As Integer?, FilterExtensionTypeID As Integer?)
			Me.IsActive = IsActive
			Me.ProjectTypeID = ProjectTypeID
			Me.TaxAuthorityID = TaxAuthorityID
			Me.FilterExtensionTypeID = FilterExtensionTypeID
		End Sub

		''' <summary>
		''' Returns a new item with the given filters, this item's cache metadata and its own table.
		''' Example: a cached item loaded with IsActive False and both IDs Nothing, asked for
		''' IsActive True and ProjectTypeID 5, keeps only rows whose ISACTIVE is true and whose
		''' PROJECTTYPEID is 5.
		''' </summary>
		Public Function ApplyLinq(IsActive As Boolean, ProjectTypeID As Integer?, TaxAuthorityID As Integer?) As CacheItem
			Dim newCacheItem As New CacheItem(Me.IsActive, Me.ProjectTypeID, Me.TaxAuthorityID, FilterExtensionTypeID)
			newCacheItem.IsActive = IsActive
			newCacheItem.ProjectTypeID = ProjectTypeID
			newCacheItem.TaxAuthorityID = TaxAuthorityID
			newCacheItem.CacheItemID = CacheItemID
			newCacheItem.CacheExpiryMins = CacheExpiryMins
			newCacheItem.ExpiryDateTime = ExpiryDateTime
			newCacheItem.ProcName = ProcName
			newCacheItem.RootName = RootName
			newCacheItem.RootDisplayName = RootDisplayName
			newCacheItem.IsMaxRows = IsMaxRows

			If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
				Dim filteredRows As IEnumerable(Of DataRow)
				Try
					' A False IsActive means any active flag, not inactive only, and a Nothing ID
					' means any value. ToList runs the query inside this Try,
					' so row.Field errors are wrapped by the catch below.
					filteredRows = From row In MasterData.AsEnumerable()
								   Where (Not newCacheItem.IsActive OrElse (newCacheItem.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE))) AndAlso
										 (Not newCacheItem.ProjectTypeID.HasValue OrElse (newCacheItem.ProjectTypeID.HasValue AndAlso row.Field(Of Integer?)(Fields.PROJECTTYPEID) = newCacheItem.ProjectTypeID)) AndAlso
										 (Not newCacheItem.TaxAuthorityID.HasValue OrElse (newCacheItem.TaxAuthorityID.HasValue AndAlso row.Field(Of Integer?)(Fields.TAXAUTHORITYID) = newCacheItem.TaxAuthorityID))
								   Select row
					filteredRows = filteredRows.ToList()
				Catch ex As Exception
					Throw New Exception("Linq filtering exception for ProjectType", ex)
				End Try

				' With no matching rows, CopyToDataTable would throw, so an empty Clone with the
				' same columns is used instead.
				If filteredRows IsNot Nothing AndAlso filteredRows.Count > 0 Then
					newCacheItem.MasterData = filteredRows.CopyToDataTable
				Else
					newCacheItem.MasterData = MasterData.Clone
				End If
			Else
				newCacheItem.MasterData = MasterData.Copy
			End If

			Return newCacheItem
		End Function

	End Class

End Namespace
