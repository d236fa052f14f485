Imports System.ComponentModel
Imports System.Collections.Concurrent
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Linq

Namespace DAL.Silos.TaxRelationship
  ''' <summary>
  ''' Serves tax relationship rows from an in-memory cache and runs usp_GetTaxRelationship only when
  ''' no usable entry exists.
  ''' </summary>
  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "TaxRelationship"

    ''' <summary>
    ''' This is True only for exactly one match. Two entries created in the same tick would report
    ''' False.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
      MyBase.New()
      _appDbCredentials = appDbCredentials


    End Sub

    Public Function [Get](
            Optional TaxRelationshipID As Integer? = Nothing,
                      Optional IsNotSpouse As Boolean = False,
                      Optional WebUID As Integer? = Nothing) As CacheItem

      Dim ci As New CacheItem(TaxRelationshipID, IsNotSpouse)
      ci.ProcName = "usp_GetTaxRelationship"
      ci.RootName = "TaxRelationship"
      ci.RootDisplayName = "TaxRelationship"

      Dim compositeUsername As String = Nothing
      ' This is stamped on every call, including calls rejected by the security checks below.
      RENNONOR.LastActivityDateTime = DateTime.Now

      Try
        ' With row security on, a call that has no WebUID returns before any query runs.
        If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
          ci.Finalise(, , , , , True)
          Return ci
        End If

        If WebUID IsNot Nothing Then
          Dim dbUserCacheItem As DAL.Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
          If dbUserCacheItem.Success = False Then
            ci.Finalise(compositeUsername, , dbUserCacheItem.ExtendedErrorMessage)
            Return ci
          Else
            ' A successful security lookup is expected to return at least one row. Row 0 supplies
            ' the name recorded by Finalise.
            compositeUsername = dbUserCacheItem.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
          End If
        End If

        ' Delete all cache items where the cache has expired
        For n = 1 To CacheItemList.Count
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
        Next

        ' Try to find a cache item in ItemList  in descending order of ExpiryDateTime
        For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)


          ' If fields in item had fetched the MAX number of rows then the item is a match
          ' Otherwise the item is a match if the field values in the item were unrestricted (i.e. not supplied) or
          ' the same as the field values passed in
          If item.IsMaxRows Then
            ' A truncated table may lack rows that a different filter needs, so it can only serve
            ' the identical request.
            If GeneralHelpers.ExactMatch(item.TaxRelationshipID, TaxRelationshipID) AndAlso
              GeneralHelpers.ExactMatch(item.IsNotSpouse, IsNotSpouse) Then


              ci = item
              Exit For
            End If
          ElseIf (item.TaxRelationshipID Is Nothing OrElse GeneralHelpers.ExactMatch(item.TaxRelationshipID, TaxRelationshipID)) AndAlso
            (Not item.IsNotSpouse OrElse item.IsNotSpouse = IsNotSpouse) Then

            ' A complete entry with no ID filter and IsNotSpouse False holds every row. Any
            ' request can then be filtered from it, for example request (3, True) from cached
            ' (Nothing, False).
            ci = item
            Exit For
          End If
        Next

        ' A matching cached entry always has MasterData. Nothing here means the freshly built item
        ' is still in use.
        If ci.MasterData Is Nothing Then

          ' No cache item found, add prepared cache  item and populate with data

          ci.CacheItemID = DateTime.Now.Ticks
          ci.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxRelationship)
          ci.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxRelationship)
          ci.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxRelationship)
          Dim p_Client As New Connection
          Dim p_Command As SqlCommand
          Dim p_DA As New SqlDataAdapter
          Dim p_DT As New DataTable
          Dim queryStartDateTimeTicks As Long = DateTime.Now.Ticks 'and mark the query start time

          ' The getter returns new objects, so Parameters and the command below hold separate
          ' instances.
          ci.Parameters = ci.SQLParameters


          Try

            RENNONOR.ShowDALHourGlass?.Invoke()

            If Not p_Client.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(p_Client.ConnectionError)
            End If

            p_Command = New SqlCommand With {.Connection = p_Client.Conn, .CommandType = CommandType.StoredProcedure,
                .CommandTimeout = ci.QueryTimeout,
                .CommandText = ci.ProcName}

            p_Command.Parameters.AddRange(ci.SQLParameters.ToArray)

            p_DA.SelectCommand = p_Command

            p_DT.BeginLoadData()
            p_DA.Fill(p_DT)
            p_DT.EndLoadData()

            ' If the query was restricted to the maximum allowable number of rows
            ' then flag the table as beng truncated so that the calling code layer can react in some way

            Dim intActualRows As Integer = p_DT.Rows.Count
            ' If MaxRows has no value, the comparison is not True and nothing is trimmed. The
            ' procedure still returns every row; trimming happens in memory. For example, with
            ' MaxRows 500 and 620 rows, the first 500 are kept and IsMaxRows is set.
            If intActualRows > ci.MaxRows Then
              ci.IsMaxRows = True
              p_DT = p_DT.AsEnumerable.Take(ci.MaxRows.Value).CopyToDataTable
            End If
            ci.MasterData = p_DT
            ' Only a successful fill reaches this point, so failed queries are never cached.
            CacheItemList.Add(ci)
            ci.Finalise(compositeUsername, queryStartDateTimeTicks)

          Catch sex As SqlException
            ci.Finalise(compositeUsername, queryStartDateTimeTicks, , , sex)
          Catch ex As Exception
            ci.Finalise(compositeUsername, queryStartDateTimeTicks, , ex)
          Finally
            p_Client?.CloseConn()
            p_Client.Dispose()
            p_DA.Dispose()
          End Try

          ' Return cache item if the procedure failed

          If Not ci.Success Then
            Return ci
          End If
        End If

        ' If fields in item had fetched the MAX number of rows then invoke the handler provided by the
        ' calling application to deal with the oversize data set
        If ci.IsMaxRows Then
          ' This also runs on cache hits, so every request served from a truncated entry invokes
          ' the handler, before filtering.
          RENNONOR.HandleDALIsMaxRows?.Invoke(ci)

        End If

        ' Apply linq filters to the cache item to filter out columns and rows already
        ' present in the cache but which fall outside the currently requested parameter list

        Return ci.ApplyLinq(TaxRelationshipID,
                                    IsNotSpouse)

      Finally
        ' This runs on every exit, including the early returns made before ShowDALHourGlass was
        ' invoked.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

  End Class


  Public Class CacheExpiry


  End Class

  ''' <summary>
  ''' Cached tax relationship rows plus the filter values they were fetched with.
  ''' </summary>
  Public Class CacheItem
    Inherits DAL.Framework.CacheItem

    Public Property TaxRelationshipID As Integer?
    Public Property IsNotSpouse As Boolean


    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Return New List(Of SqlParameter) From
        {
                  ParameterHelper.CreateParameter("TaxRelationshipID", SqlDbType.Int, ParameterDirection.Input, TaxRelationshipID),
                  ParameterHelper.CreateParameter("IsNotSpouse", SqlDbType.Bit, ParameterDirection.Input, IsNotSpouse)
                 }
      End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim oList As New List(Of SqlParameter)
        oList.AddRange(SQLParameters)
        Return oList
      End Get
    End Property

    Public Sub New()
    End Sub
    Sub New(
            ByVal TaxRelationshipID As Integer?, ByVal IsNotSpouse As Boolean)

      Me.TaxRelationshipID = TaxRelationshipID

      Me.IsNotSpouse = IsNotSpouse

    End Sub

    Public Function ApplyLinq(
                      TaxRelationshipID As Integer?, IsNotSpouse As Boolean) As CacheItem


      ' The constructor values are overwritten by the requested filters. Metadata is copied from
      ' the cached entry.
      Dim oItem As New CacheItem(Me.TaxRelationshipID, Me.IsNotSpouse)
      oItem.TaxRelationshipID = TaxRelationshipID

      oItem.IsNotSpouse = IsNotSpouse
      oItem.CacheItemID = Me.CacheItemID
      oItem.CacheExpiryMins = Me.CacheExpiryMins
      oItem.ExpiryDateTime = Me.ExpiryDateTime
      oItem.ProcName = Me.ProcName
      oItem.RootName = Me.RootName
      oItem.RootDisplayName = Me.RootDisplayName
      oItem.IsMaxRows = Me.IsMaxRows

      If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
        Dim odataRows As IEnumerable(Of DataRow)

        Try

          ' An empty TaxRelationshipID or a False IsNotSpouse means no restriction on that column.
          ' ISNOTSPOUSE is read only when the filter is True.
          odataRows = From row In MasterData.AsEnumerable
                      Where (If(oItem.TaxRelationshipID Is Nothing, True, If(oItem.TaxRelationshipID IsNot Nothing, row.Field(Of Integer?)(Fields.TAXRELATIONSHIPID) = oItem.TaxRelationshipID, False))) AndAlso
                            (If(Not oItem.IsNotSpouse, True, If(oItem.IsNotSpouse = True, row.Field(Of Boolean)(Fields.ISNOTSPOUSE) = True, False)))
                      Select row
          odataRows = odataRows.ToList()
        Catch ex As Exception
          Throw New Exception("Linq filtering exception for TaxRelationship", ex)
        End Try
        ' The query ran in the Try. CopyToDataTable throws when there are no rows, so Clone supplies an
        ' empty table with the same schema.
        If odataRows IsNot Nothing AndAlso odataRows.Count > 0 Then
          oItem.MasterData = odataRows.CopyToDataTable
        Else
          oItem.MasterData = MasterData.Clone
        End If
      Else
        oItem.MasterData = MasterData.Copy
      End If
      Return oItem
    End Function


  End Class

End Namespace
