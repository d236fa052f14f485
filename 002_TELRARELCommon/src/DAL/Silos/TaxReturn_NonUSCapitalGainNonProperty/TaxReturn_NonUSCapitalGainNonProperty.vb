' Holds the column names for a tax-return capital-gain dataset and a cache entry keyed by an
' optional TaxReturnID. The entry's TaxReturnID becomes its only stored-procedure parameter.
' ApplyLinq builds a per-user copy of the cached MasterData that keeps only the rows whose client
' the user's row security allows. The source entry's table is left unchanged, and the result
' always gets its own table.
Imports Microsoft.Data.SqlClient

Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxReturn_NonUSCapitalGainNonProperty


	''' <summary>
	''' Column names used to read fields from MasterData rows, such as CLIENTID in the row-security
	''' filter.
	''' </summary>
	Public Module Fields
		Public CLIENTID As String = "CLIENTID"
		Public NONUSCAPITALGAINNONPROPERTYYNANSWERID As String = "NONUSCAPITALGAINNONPROPERTYYNANSWERID"
		Public TAXRETURNID As String = "TAXRETURNID"
		Public HASTAXCAPITALGAIN As String = "HASTAXCAPITALGAIN"
		Public TAXYEAR As String = "TAXYEAR"
		Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
		Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
		Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
		Public WINSCREENID As String = "WINSCREENID"
		Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
		Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"
	End Module

	Public Class CacheItem
		Inherits DAL.Framework.CacheItem
		Public Property TaxReturnID As Integer?

		Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
			Get
				' A new list and parameter are built on every read, so a caller can change the
				' result without affecting later reads.
				Return New List(Of SqlParameter) From {
						DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, Me.TaxReturnID)
				}
			End Get
		End Property

		Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
			Get
				Dim Params As New List(Of SqlParameter)
				Params.AddRange(SQLParameters)
				Return Params
			End Get
		End Property

		Public Sub New()

		End Sub

		Public Sub New(ByVal TaxReturnID As Integer?)
			Me.TaxReturnID = TaxReturnID
		End Sub

		Public Function ApplyLinq(WebUID As Integer?) As CacheItem
			Dim HasRowSecurity As Boolean = False
			Dim ClientIDs As New List(Of Integer?)
			If WebUID.HasValue Then
				' Row security is looked up only when a WebUID is given, and its distinct CLIENTID
				' values form the allowed set.
				ClientIDs = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)
				HasRowSecurity = True
			End If
			Dim Item As New CacheItem(Me.TaxReturnID)
			Item.CacheItemID = Me.CacheItemID
			Item.CacheExpiryMins = Me.CacheExpiryMins
			Item.ExpiryDateTime = Me.ExpiryDateTime
			Item.ProcName = Me.ProcName
			Item.RootName = Me.RootName
			Item.RootDisplayName = Me.RootDisplayName
			Item.IsMaxRows = Me.IsMaxRows

			If HasRowSecurity Then
				Dim Rows As IEnumerable(Of DataRow)
				Try
					' Rows with a null CLIENTID are kept, and any other row passes only if its
					' client is in the allowed set.
					Rows = From row In Me.MasterData
					Where (If(WebUID IsNot Nothing, If(row.Field(Of Integer?)(Fields.CLIENTID) IsNot Nothing, ClientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True), True))
					Select row
				Catch ex As System.Exception
					Throw New System.Exception(String.Format("Linq filtering exception for {0}", "TaxReturn_NonUSCapitalGainNonProperty"), ex)
				End Try
				If Rows IsNot Nothing AndAlso Rows.Count > 0 Then
					Item.MasterData = Rows.CopyToDataTable
				Else
					' CopyToDataTable throws on an empty sequence, so an empty result uses Clone,
					' which keeps the columns but no rows.
					Item.MasterData = Me.MasterData.Clone
				End If
			Else
				' Without a WebUID every row is kept.
				Item.MasterData = Me.MasterData.Copy
			End If
			Return Item
		End Function

	End Class

End Namespace
