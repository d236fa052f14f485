' Keeps tax capital gain query results consistent after changes and narrows them to the clients a
' user may see. CacheExpiry empties the cache lists of the TaxCapitalGain queries and of the tax
' return, top-data and TSJType queries, so their next reads go back to the database. CacheItem
' holds one result set keyed by a nullable TaxCapitalGainID, which is also its only
' stored-procedure parameter. ApplyLinq turns a stored item into a per-user copy, filtered through
' row security, and leaves the stored item unchanged. Fields supplies the column names used to
' read its rows.
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data

Namespace DAL.Silos.TaxCapitalGain
   Public Class CacheExpiry
      ''' <summary>
      ''' Called after a save: clears every listed cache, so the next Get of each query re-queries
      ''' the database instead of returning rows cached before the change.
      ''' </summary>
      Public Shared Sub ExpireSaveRelatedCache()
         Helpers.RENNONOR.DataLayer.TaxCapitalGain.CacheItemList.Clear()
         Helpers.RENNONOR.DataLayer.TaxCapitalGain_CodeGen.CacheItemList.Clear()
         Helpers.RENNONOR.DataLayer.TaxCapitalGain_List.CacheItemList.Clear()
         Helpers.RENNONOR.DataLayer.TaxCapitalGain_SimpleList.CacheItemList.Clear()

         ' The tax return, top-data and TSJType caches are cleared with the capital gain ones, so
         ' their next reads also skip data held from before the change.
         Helpers.RENNONOR.DataLayer.TaxReturn_NonUSCapitalGainNonProperty.CacheItemList.Clear()
         Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()
         Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
         Helpers.RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()
         Helpers.RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
         Helpers.RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()
         Helpers.RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList.Clear()
         Helpers.RENNONOR.DataLayer.TSJType_Usage.CacheItemList.Clear()
      End Sub

      ''' <summary>
      ''' Called after a delete; it clears exactly the same twelve caches as the save path.
      ''' </summary>
      Public Shared Sub ExpireDeleteRelatedCache()
         Helpers.RENNONOR.DataLayer.TaxCapitalGain.CacheItemList.Clear()
         Helpers.RENNONOR.DataLayer.TaxCapitalGain_CodeGen.CacheItemList.Clear()
         Helpers.RENNONOR.DataLayer.TaxCapitalGain_List.CacheItemList.Clear()
         Helpers.RENNONOR.DataLayer.TaxCapitalGain_SimpleList.CacheItemList.Clear()

         Helpers.RENNONOR.DataLayer.TaxReturn_NonUSCapitalGainNonProperty.CacheItemList.Clear()
         Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()
         Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
         Helpers.RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()
         Helpers.RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
         Helpers.RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()
         Helpers.RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList.Clear()
         Helpers.RENNONOR.DataLayer.TSJType_Usage.CacheItemList.Clear()
      End Sub
   End Class

   Public Class CacheItem
      Inherits Framework.CacheItem

      ''' <summary>
      ''' Nullable, so an item can be built with no ID; the value goes straight into the single
      ''' stored-procedure parameter.
      ''' </summary>
      Public Property TaxCapitalGainID As Integer?

      ''' <summary>
      ''' A new list and parameter are built on every read, so a caller that changes the returned
      ''' list does not affect later reads.
      ''' </summary>
      Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
         Get
            Return New List(Of SqlClient.SqlParameter) From {
               DAL.Helpers.ParameterHelper.CreateParameter("TaxCapitalGainID", SqlDbType.Int, ParameterDirection.Input, TaxCapitalGainID)
               }
         End Get
      End Property

      ''' <summary>
      ''' Copies SQLParameters into a new list; for now it holds the same single TaxCapitalGainID
      ''' parameter.
      ''' </summary>
      Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
         Get
            Dim codeGenFields As New List(Of SqlClient.SqlParameter)
            codeGenFields.AddRange(SQLParameters)

            Return codeGenFields
         End Get
      End Property

      Public Sub New()

      End Sub

      Public Sub New(ByVal TaxCapitalGainID As Integer?)
         Me.TaxCapitalGainID = TaxCapitalGainID
      End Sub

      ''' <summary>
      ''' Returns a new item carrying this item's ID, expiry, procedure and row-limit settings, with
      ''' filtered or copied MasterData; this item's own rows are never modified.
      ''' </summary>
      Public Function ApplyLinq(WebUID As Integer?) As CacheItem
         Dim cache As New CacheItem(Me.TaxCapitalGainID)
         cache.CacheItemID = Me.CacheItemID
         cache.CacheExpiryMins = Me.CacheExpiryMins
         cache.ExpiryDateTime = Me.ExpiryDateTime
         cache.ProcName = Me.ProcName
         cache.RootName = Me.RootName
         cache.RootDisplayName = Me.RootDisplayName

         cache.IsMaxRows = Me.IsMaxRows

         ' Stays empty when no WebUID is given; in that case the filter below is skipped.
         Dim ClientIDList As New List(Of Integer?)
         If WebUID IsNot Nothing Then
            ' Collects the distinct CLIENTID values from the row security data returned for this
            ' user, giving the clients whose rows may be kept.
            ClientIDList = Common.Helpers.GeneralHelpers.DistinctValues(Of Integer?)(Helpers.RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, TELRAREL.Common.DAL.Silos.RowSecurity.Fields.CLIENTID)
         End If

         If WebUID IsNot Nothing Then
            Dim rows As IEnumerable(Of DataRow)
            Try
               ' A row is kept when its CLIENTID is Nothing or is in ClientIDList; e.g. with
               ' allowed clients {3, 7}, rows with CLIENTID 3, 5 and Nothing keep 3 and Nothing
               ' and drop 5.
               rows = (From row In Me.MasterData.AsEnumerable
                       Where If(WebUID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.CLIENTID) IsNot Nothing, ClientIDList.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True)
                       Select row)
            Catch ex As Exception
               Throw New Exception("Linq filtering exception for TaxCapitalGain", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so when no row survives, Clone gives a
            ' table with the same columns and no rows.
            If rows IsNot Nothing AndAlso rows.Count > 0 Then
               cache.MasterData = rows.CopyToDataTable
            Else
               cache.MasterData = Me.MasterData.Clone
            End If
         Else
            ' Without a user there is no filter: Copy duplicates schema and rows, so changes to
            ' the returned table leave this item's data untouched.
            cache.MasterData = Me.MasterData.Copy
         End If

         Return cache
      End Function
   End Class

   ''' <summary>
   ''' Column-name strings used to read fields from MasterData rows, e.g. CLIENTID in ApplyLinq's
   ''' filter.
   ''' </summary>
   Public Module Fields
      Public CURRENCYID As String = "CURRENCYID"
      Public PURCHASEDATE As String = "PURCHASEDATE"
      Public PURCHASEPRICE As String = "PURCHASEPRICE"
      Public SALEDATE As String = "SALEDATE"
      Public SALEPRICE As String = "SALEPRICE"
      Public SHARENAME As String = "SHARENAME"
      Public SHAREQTY As String = "SHAREQTY"
      Public TAXCAPITALGAINID As String = "TAXCAPITALGAINID"
      Public TAXRETURNID As String = "TAXRETURNID"
      Public CLIENTID As String = "CLIENTID"
      Public TAXCAPITALGAINFULLNAME As String = "TAXCAPITALGAINFULLNAME"
      Public COUNTRYID As String = "COUNTRYID"
      Public TSJTYPEID As String = "TSJTYPEID"
      Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
      Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
      Public INCLSPOUSE_ISNO As String = "INCLSPOUSE_ISNO"
      Public VERSIONNO As String = "VERSIONNO"
      Public USDPURCHASEPRICE As String = "USDPURCHASEPRICE"
      Public USDSALEPRICE As String = "USDSALEPRICE"
      Public COMPOSITEPURCHASEEXCHANGERATEDATETEXT As String = "COMPOSITEPURCHASEEXCHANGERATEDATETEXT"
      Public COMPOSITESALEEXCHANGERATEDATETEXT As String = "COMPOSITESALEEXCHANGERATEDATETEXT"
      Public WEBUID As String = "WEBUID"
   End Module
End Namespace
