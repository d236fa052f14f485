' Describes one filtered view of a tax return list through seven nullable criteria. The criteria
' are turned into SQL parameters for a database call and reused to filter rows already loaded in
' memory. ApplyLinq takes an item whose MasterData is filled and builds a new item with fresh
' criteria and the same cache settings. The new item holds the matching subset of those rows. The
' Fields module holds the column names the filter reads, so they must match MasterData's columns.
Imports TELRAREL.Common.DAL.Framework
Imports System.Data
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_List
	Public Class CacheItem
		Inherits TELRAREL.Common.DAL.Framework.CacheItem

		''' <summary>
		''' A criterion left as Nothing puts no limit on its column in ApplyLinq.
		''' FilterTaxReturnStatusID goes into the SQL parameters but is not read by the in-memory
		''' filter.
		''' </summary>
		Public Property TaxYear As Integer?
		Public Property ClientID As Integer?
		Public Property FrontLoaderUID As Integer?
		Public Property TaxReturnTypeID As Integer?
		Public Property FilterTaxReturnStatusID As Integer?
		Public Property SalesPersonUID As Integer?
		Public Property OfficeID As Integer?

		''' <summary>
		''' Builds a new list on each read, with one Int input parameter per criterion in a fixed
		''' order.
		''' </summary>
		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				Return New List(Of SqlParameter) From {
					TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("TaxYear", SqlDbType.Int, ParameterDirection.Input, TaxYear),
					TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID),
					TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("FrontLoaderUID", SqlDbType.Int, ParameterDirection.Input, FrontLoaderUID),
					TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnTypeID", SqlDbType.Int, ParameterDirection.Input, TaxReturnTypeID),
					TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("FilterTaxReturnStatusID", SqlDbType.Int, ParameterDirection.Input, FilterTaxReturnStatusID),
					TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("SalesPersonUID", SqlDbType.Int, ParameterDirection.Input, SalesPersonUID),
					TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("OfficeID", SqlDbType.Int, ParameterDirection.Input, OfficeID)
				}
			End Get
		End Property

		''' <summary>
		''' Copies SQLParameters into another new list, and ApplyLinq uses its count to choose
		''' between filtering and copying every row.
		''' </summary>
		Public ReadOnly Property LinqParameters As List(Of SqlParameter)
			Get
				Dim parameters As New List(Of SqlParameter)
				parameters.AddRange(SQLParameters)
				Return parameters
			End Get
		End Property

		Public Sub New()
			MyBase.new()
		End Sub

		''' <summary>
		''' Sets only the seven criteria, while ApplyLinq copies the cache settings separately.
		''' </summary>
		Public Sub New(ByVal TaxYear As Integer?,
		ByVal ClientID As Integer?,
		ByVal FrontLoaderUID As Integer?,
		ByVal TaxReturnTypeID As Integer?,
		ByVal FilterTaxReturnStatusID As Integer?,
		ByVal SalesPersonUID As Integer?,
		ByVal OfficeID As Integer?)


			Me.TaxYear = TaxYear
			Me.ClientID = ClientID
			Me.FrontLoaderUID = FrontLoaderUID
			Me.TaxReturnTypeID = TaxReturnTypeID
			Me.FilterTaxReturnStatusID = FilterTaxReturnStatusID
			Me.SalesPersonUID = SalesPersonUID
			Me.OfficeID = OfficeID

		End Sub

		''' <summary>
		''' Returns a new item and leaves this one unchanged. This item's MasterData must already be
		''' loaded, because the result's rows come from it.
		''' </summary>
		Public Function ApplyLinq(ByVal TaxYear As Integer?,
		ByVal ClientID As Integer?,
		ByVal FrontLoaderUID As Integer?,
		ByVal TaxReturnTypeID As Integer?,
		ByVal SalesPersonUID As Integer?,
		ByVal OfficeID As Integer?) As CacheItem

			' Starting from this item's criteria keeps FilterTaxReturnStatusID, which has no
			' argument, while the other six are overwritten below.
			Dim cachedData = New CacheItem(Me.TaxYear, Me.ClientID, Me.FrontLoaderUID, Me.TaxReturnTypeID, Me.FilterTaxReturnStatusID, Me.SalesPersonUID, Me.OfficeID)
			cachedData.TaxYear = TaxYear
			cachedData.ClientID = ClientID
			cachedData.FrontLoaderUID = FrontLoaderUID
			cachedData.TaxReturnTypeID = TaxReturnTypeID
			cachedData.SalesPersonUID = SalesPersonUID
			cachedData.OfficeID = OfficeID

			' Cache identity, expiry and source settings are copied so the filtered item is cached
			' and labelled like its source.
			cachedData.CacheItemID = CacheItemID
			cachedData.CacheExpiryMins = CacheExpiryMins
			cachedData.ExpiryDateTime = ExpiryDateTime
			cachedData.ProcName = ProcName
			cachedData.RootName = RootName
			cachedData.RootDisplayName = RootDisplayName
			cachedData.IsMaxRows = IsMaxRows

			If Not Me.LinqParameters Is Nothing AndAlso Me.LinqParameters.Count > 0 Then
				Dim rows As IEnumerable(Of DataRow)
				Try
					' Each empty criterion matches every row, and each set criterion must equal
					' the row's column. For example, ClientID 42 with all others Nothing keeps
					' only rows whose CLIENTID is 42. A DBNull in a filtered column compares as
					' Nothing, so that row is dropped.
					rows = (From row In Me.MasterData Where (Not cachedData.TaxYear.HasValue OrElse (cachedData.TaxYear.HasValue AndAlso row.Field(Of Integer?)(Fields.TAXYEAR) = cachedData.TaxYear)) _
			AndAlso (Not cachedData.ClientID.HasValue OrElse (cachedData.ClientID.HasValue AndAlso row.Field(Of Integer?)(Fields.CLIENTID) = cachedData.ClientID)) _
			AndAlso (Not cachedData.FrontLoaderUID.HasValue OrElse (cachedData.FrontLoaderUID.HasValue AndAlso row.Field(Of Integer?)(Fields.FRONTLOADERUID) = cachedData.FrontLoaderUID)) _
			AndAlso (Not cachedData.TaxReturnTypeID.HasValue OrElse (cachedData.TaxReturnTypeID.HasValue AndAlso row.Field(Of Integer?)(Fields.TAXRETURNTYPEID) = cachedData.TaxReturnTypeID)) _
			AndAlso (Not cachedData.SalesPersonUID.HasValue OrElse (cachedData.SalesPersonUID.HasValue AndAlso row.Field(Of Integer?)(Fields.SALESPERSONUID) = cachedData.SalesPersonUID)) _
			AndAlso (Not cachedData.OfficeID.HasValue OrElse (cachedData.OfficeID.HasValue AndAlso row.Field(Of Integer?)(Fields.OFFICEID) = cachedData.OfficeID))
		Select row)
				Catch ex As Exception
					Throw New Exception("Linq filtering exception for TaxReturn_List", ex)
				End Try

				' The query is lazy and runs here. CopyToDataTable throws on an empty sequence, so
				' an empty match gets Clone instead, which is the same columns with no rows.
				If Not rows Is Nothing AndAlso rows.Count > 0 Then
					cachedData.MasterData = rows.CopyToDataTable
				Else
					cachedData.MasterData = Me.MasterData.Clone
				End If
			Else
				' Copy keeps both schema and rows, so the new item does not share a DataTable with
				' this one.
				cachedData.MasterData = Me.MasterData.Copy
			End If

			Return cachedData

		End Function


	End Class

	''' <summary>
	''' Column names read from MasterData rows, and six of them feed ApplyLinq's filter.
	''' </summary>
	Public Module Fields

		Public EMAILADDRESS As String = "EMAILADDRESS"
		Public TAXRETURNID As String = "TAXRETURNID"
		Public DISPLAYNAME As String = "DISPLAYNAME"
		Public TAXYEAR As String = "TAXYEAR"
		Public TAXRETURNSTATUSNAME As String = "TAXRETURNSTATUSNAME"
		Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
		Public CLIENTID As String = "CLIENTID"
		Public TAXRETURNFILECOUNT As String = "TAXRETURNFILECOUNT"
		Public CLIENTREF As String = "CLIENTREF"
		Public FRONTLOADERUID As String = "FRONTLOADERUID"
		Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
		Public FILTERTAXRETURNSTATUSID As String = "FILTERTAXRETURNSTATUSID"
		Public FRONTLOADERUSERDISPLAYNAME As String = "FRONTLOADERUSERDISPLAYNAME"
		Public TAXRETURNTYPEFULLNAME As String = "TAXRETURNTYPEFULLNAME"
		Public SALESPERSONUID As String = "SALESPERSONUID"
		Public CONFIRMEDDATETIME As String = "CONFIRMEDDATETIME"
		Public STARTEDDATE As String = "STARTEDDATE"
		Public HASPROFORMADATA As String = "HASPROFORMADATA"
		Public OFFICEID As String = "OFFICEID"
		Public OFFICENAME As String = "OFFICENAME"
	End Module

End Namespace
