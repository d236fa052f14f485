' Holds one cached simple-list result and produces per-user copies of it. ApplyLinq builds a new
' entry carrying the source's ID, expiry, names and max-rows flag. It then fills that entry with
' the rows whose CLIENTID the user may see, according to RowSecurity. The Fields module names the
' result columns, including the CLIENTID used by that filter.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxGift_ToPersonSimpleList

	Public Class CacheItem
		Inherits TELRAREL.Common.DAL.Framework.CacheItem

		''' <summary>
		''' Input Parameter
		''' </summary>
		Public Property TaxReturnID As Integer?

		''' <summary>
		''' Collection of SQL parameters ready to run SQL command
		''' </summary>
		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				Return New List(Of SqlParameter) From {
					ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
				}
			End Get
		End Property


		' LINQ Parameters Template
		Public ReadOnly Property LinqParameters As List(Of SqlParameter)
			Get
				Dim result As New List(Of SqlParameter)
				result.AddRange(SQLParameters)
				Return result
			End Get
		End Property

		Public Sub New()
			MyBase.New()
		End Sub

		Public Sub New(TaxReturnID As Integer?)
			Me.TaxReturnID = TaxReturnID
		End Sub

		''' <summary>
		''' Properties other than those set below keep the new item's initial values.
		''' </summary>
		Public Overloads Function ApplyLinq(WebUID As Integer?) As CacheItem

			Dim cacheItemFiltered As New CacheItem(TaxReturnID)
			With cacheItemFiltered

				.CacheItemID = Me.CacheItemID
				.CacheExpiryMins = Me.CacheExpiryMins
				.ExpiryDateTime = Me.ExpiryDateTime

				.ProcName = Me.ProcName
				.RootName = Me.RootName
				.RootDisplayName = Me.RootDisplayName
				.IsMaxRows = Me.IsMaxRows

				Dim secClientIDs As New List(Of Integer?)
				If WebUID IsNot Nothing Then
					' Distinct client IDs granted to the user by the row-security lookup.
					secClientIDs = RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data.DistinctValues(Of Integer?)(TELRAREL.Common.DAL.Silos.RowSecurity.Fields.CLIENTID)
				End If

				If WebUID IsNot Nothing Then
					Dim rowQuery As IEnumerable(Of DataRow)
					Try
						' Keeps rows whose CLIENTID is null or granted; with granted IDs 3 and 7,
						' rows with 3, 5 and null keep 3 and null. The query is deferred and runs
						' at the Count and copy below.
						rowQuery = From row In Me.MasterData
						           Where (WebUID Is Nothing OrElse (row.Field(Of System.Int32?)(Fields.CLIENTID) Is Nothing OrElse secClientIDs.Contains(row.Field(Of System.Int32?)(Fields.CLIENTID))))
						           Select row
					Catch ex As Exception
						Throw New Exception("Linq filtering exception for TaxGift_ToPersonSimpleList", ex)
					End Try

					' CopyToDataTable throws when the sequence has no rows, which is why the empty
					' case takes the clone branch.
					If rowQuery IsNot Nothing AndAlso rowQuery.Count > 0 Then
						.MasterData = rowQuery.CopyToDataTable
					Else
						' Necessary, RDL breaks. Doesn't do anything clever with null tables.
						.MasterData = Me.MasterData.Clone
					End If
				Else
					' Copy duplicates structure and rows, so changes made by the caller leave the
					' cached table untouched.
					.MasterData = Me.MasterData.Copy
				End If

			End With
			Return cacheItemFiltered
		End Function
	End Class

	Public Module Fields
		Public TAXGIFTID As String = NameOf(TAXGIFTID)
		Public TAXRETURNID As String = NameOf(TAXRETURNID)
		Public GIFTFULLNAME As String = NameOf(GIFTFULLNAME)
		Public CLIENTID As String = NameOf(CLIENTID)

	End Module
End Namespace
