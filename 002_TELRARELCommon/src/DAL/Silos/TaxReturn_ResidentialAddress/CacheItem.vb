Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient


Namespace DAL.Silos.TaxReturn_ResidentialAddress
	''' <summary>
	''' Cache entry keyed by an optional TaxReturnID, whose ApplyLinq narrows the cached rows to the
	''' clients a web user is allowed to see.
	''' </summary>
	Public Class CacheItem
		Inherits Framework.CacheItem

#Region "Constructors"
		Public Sub New()
			MyBase.New
		End Sub
		Public Sub New(TaxReturnID As Integer?)

			Me.TaxReturnID = TaxReturnID

		End Sub
#End Region
#Region "Cache Field Declarations"
		Public Property TaxReturnID As Integer?
#End Region
#Region "Parameters Handling"
		''' <summary>
		''' The list is rebuilt on every read, so each caller gets new SqlParameter objects, because
		''' one SqlParameter cannot sit in two commands' parameter collections.
		''' </summary>
		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				Return New List(Of SqlParameter) From {
					DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
				}
			End Get
		End Property
		Public ReadOnly Property LinqParameters As List(Of SqlParameter)
			Get

				'Linq runs on the cache, not the database, using the same parameters is the simplest approach
				'some repositories use different paremters for linq than for the sql, examine the proc and the repository layer
				'to determine if different parameters apply
				Dim Param As List(Of SqlParameter) = New List(Of SqlParameter)
				Param.AddRange(SQLParameters)
				Return Param
			End Get
		End Property
#End Region
#Region "The Linq Equivalent Of The Query Proc"
		Public Function ApplyLinq(WebUID As Integer?) As CacheItem

			Dim ResultCacheItem As CacheItem = New CacheItem(TaxReturnID) With
			{
				.CacheItemID = Me.CacheItemID,
				.CacheExpiryMins = Me.CacheExpiryMins,
				.ExpiryDateTime = Me.ExpiryDateTime,
				.ProcName = Me.ProcName,
				.RootName = Me.RootName,
				.RootDisplayName = Me.RootDisplayName,
				.IsMaxRows = Me.IsMaxRows
			}

			Dim RoleEntityIDs = New List(Of Integer?)

			If WebUID.HasValue Then
				' RoleEntityIDs holds the distinct CLIENTID values from the row security data
				' returned for this WebUID.
				RoleEntityIDs = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(
																			Nothing, WebUID, False, True
																		).Data, RowSecurity.Fields.CLIENTID
				)
			End If

			If WebUID.HasValue Then
				'First level filter
				Dim FilteredRoot As IEnumerable(Of DataRow)

				Try
					Dim Entity = (From row In MasterData.AsEnumerable()
						Where
							' WebUID always has a value inside this branch, so the inner test
							' always decides. For example, with RoleEntityIDs {5, 7}, rows with
							' CLIENTID 5 are kept, rows with 9 are dropped and rows with a null
							' CLIENTID are kept.
							If(WebUID.HasValue,
								If(row.Field(Of Integer?)(
										Fields.CLIENTID
									).HasValue,
									RoleEntityIDs.Contains(
										row.Field(Of Integer?)(
											Fields.CLIENTID
										)
									), True
								),
								True
							)
						Select row)
					FilteredRoot = Entity
				Catch ex As Exception
					Throw New Exception("Linq filtering exception for TaxReturn_ResidentialAddress", ex)
				End Try

				' CopyToDataTable throws on an empty sequence, so an empty result falls back to
				' Clone, which gives the same columns with no rows.
				If FilteredRoot IsNot Nothing AndAlso FilteredRoot.Count > 0 Then
					ResultCacheItem.MasterData = FilteredRoot.CopyToDataTable()
				Else
					ResultCacheItem.MasterData = MasterData.Clone()
				End If
			Else
				'No RowSecured data is expected to be in the cache
				ResultCacheItem.MasterData = MasterData.Copy()
			End If

			Return ResultCacheItem

		End Function
#End Region
	End Class
End Namespace
