' Holds the cached rows of the TaxDependent_SimpleList silo for one TaxReturnID. It builds the
' stored-procedure parameter list from that ID. ApplyLinq returns a new item carrying the same
' cache settings and a separate table. When a web user is given, that table is cut down to the
' rows whose client that user may see.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data

Namespace DAL.Silos.TaxDependent_SimpleList

	Public Class CacheItem
		Inherits TELRAREL.Common.DAL.Framework.CacheItem

		''' <summary>
		''' Nullable key; a Nothing value is still sent as the single TaxReturnID parameter.
		''' </summary>
		Public Property TaxReturnID As Integer?

		ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
			Get
				' A new list and a new parameter are built on every read, so callers that add the
				' result to a command never share parameter objects between commands.
				Return New List(Of SqlClient.SqlParameter) From {ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)}
			End Get
		End Property

		ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
			Get
				Dim linqParameterList As New List(Of SqlClient.SqlParameter)
				' Holds the same parameters as SQLParameters, but in its own list.
				linqParameterList.AddRange(SQLParameters)
				Return linqParameterList
			End Get
		End Property

		Public Sub New()
		End Sub
		Public Sub New(TaxReturnID As Integer?)
			Me.TaxReturnID = TaxReturnID
		End Sub

		''' <summary>
		''' Shadows hides the base ApplyLinq, so the version that runs depends on the declared type
		''' of the variable it is called through.
		''' </summary>
		Public Shadows Function ApplyLinq(WebUID As Integer?) As CacheItem
			'Copy overridden cache key attributes
			Dim returnCacheItem As New CacheItem(TaxReturnID)
			returnCacheItem.CacheItemID = CacheItemID
			returnCacheItem.CacheExpiryMins = CacheExpiryMins
			returnCacheItem.ExpiryDateTime = ExpiryDateTime
			returnCacheItem.ProcName = ProcName
			returnCacheItem.RootName = RootName
			returnCacheItem.RootDisplayName = RootDisplayName
			returnCacheItem.IsMaxRows = IsMaxRows

			'Get clientIDs associated with the current user
			Dim clientIDs As New List(Of Integer?)
			' Builds the distinct CLIENTID values the user can reach from the RowSecurity data.
			' With no WebUID the list stays empty and is not used.
			If WebUID IsNot Nothing Then clientIDs = TELRAREL.Common.Helpers.GeneralHelpers.DistinctValues(Of Integer?)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)

			'Linq statement
			If WebUID IsNot Nothing Then
				Dim results As IEnumerable(Of DataRow)
				Try
					' A row with a null CLIENTID is always kept; any other row is kept only if its
					' client is in the list. For example, with clientIDs {3, 7}, rows with
					' CLIENTID 3 or Nothing stay and a row with CLIENTID 5 is dropped.
					results = (From row In MasterData
							   Where (If(WebUID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.CLIENTID) IsNot Nothing, clientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True))
							   Select row)
				Catch ex As Exception
					Throw New Exception("Linq filtering exception for TaxDependent_SimpleList", ex)
				End Try

				' CopyToDataTable throws on a sequence with no rows, so an empty result takes the
				' Clone branch instead.
				If results IsNot Nothing AndAlso results.Count() > 0 Then
					returnCacheItem.MasterData = results.CopyToDataTable
				Else
					' Clone copies the columns but no rows, so callers still get the schema when
					' every row is filtered out.
					returnCacheItem.MasterData = MasterData.Clone
				End If
			Else
				' Copy gives the caller its own table, so changes to it cannot reach the cached
				' MasterData.
				returnCacheItem.MasterData = MasterData.Copy
			End If

			Return returnCacheItem
		End Function

	End Class

	Public Module Fields
		Public DEPENDENTFULLNAME As String = "DEPENDENTFULLNAME"
		Public TAXDEPENDENTID As String = "TAXDEPENDENTID"
		Public TAXRETURNID As String = "TAXRETURNID"
		Public CLIENTID As String = "CLIENTID"
		Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
	End Module

End Namespace
