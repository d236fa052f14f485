' Holds a cached tax-property simple list result together with the four filter values that
' produced it. SQLParameters turns those values into stored-procedure parameters. ApplyLinq
' derives a new item from this item's MasterData, keeping only rows that match the requested
' values and, when a WebUID is given, only rows whose client is in that user's RowSecurity data.
' The result carries this item's cache metadata. This item's own table is never changed.
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework

Namespace DAL.Silos.TaxProperty_SimpleList

  Public Class CacheItem
    Inherits DAL.Framework.CacheItem
    Public Property TaxPropertyID As Integer?
    Public Property TaxReturnID As Integer?
    Public Property HasPropertyExpense As Boolean
    Public Property HasPropertyImprovement As Boolean

    ''' <summary>
    ''' The list is built anew on each read, so it always reflects the current property values.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Return New List(Of SqlParameter) From
        {
                  ParameterHelper.CreateParameter("TaxPropertyID", SqlDbType.Int, ParameterDirection.Input, TaxPropertyID),
                  ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID),
                  ParameterHelper.CreateParameter("HasPropertyExpense", SqlDbType.Bit, ParameterDirection.Input, HasPropertyExpense),
                  ParameterHelper.CreateParameter("HasPropertyImprovement", SqlDbType.Bit, ParameterDirection.Input, HasPropertyImprovement)
                 }
      End Get
    End Property

    ''' <summary>
    ''' Holds the same four parameters as SQLParameters, but in a separate list. Its count is
    ''' therefore four when ApplyLinq checks it.
    ''' </summary>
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
            ByVal TaxPropertyID As Integer?,
            ByVal TaxReturnID As Integer?,
            ByVal HasPropertyExpense As Boolean,
            ByVal HasPropertyImprovement As Boolean)

      Me.TaxPropertyID = TaxPropertyID
      Me.TaxReturnID = TaxReturnID
      Me.HasPropertyExpense = HasPropertyExpense
      Me.HasPropertyImprovement = HasPropertyImprovement

    End Sub

    ''' <summary>
    ''' A Nothing ID or a False flag places no restriction on rows. For example,
    ''' TaxPropertyID=Nothing, TaxReturnID=7, HasPropertyExpense=True and
    ''' HasPropertyImprovement=False keeps rows with TAXRETURNID 7 and HASPROPERTYEXPENSE True,
    ''' whatever their property.
    ''' </summary>
    Public Function ApplyLinq(
                      TaxPropertyID As Integer?,
                      TaxReturnID As Integer?,
                      HasPropertyExpense As Boolean,
                      HasPropertyImprovement As Boolean,
                      WebUID As Integer?) As CacheItem


      ' The constructor values are overwritten at once by the requested ones. The metadata copied
      ' below keeps the result tied to this item's cache ID and expiry.
      Dim oItem As New CacheItem(Me.TaxPropertyID, Me.TaxReturnID, Me.HasPropertyExpense, Me.HasPropertyImprovement)
      oItem.TaxPropertyID = TaxPropertyID
      oItem.TaxReturnID = TaxReturnID
      oItem.HasPropertyExpense = HasPropertyExpense
      oItem.HasPropertyImprovement = HasPropertyImprovement
      oItem.CacheItemID = Me.CacheItemID
      oItem.CacheExpiryMins = Me.CacheExpiryMins
      oItem.ExpiryDateTime = Me.ExpiryDateTime
      oItem.ProcName = Me.ProcName
      oItem.RootName = Me.RootName
      oItem.RootDisplayName = Me.RootDisplayName
      oItem.IsMaxRows = Me.IsMaxRows

      ' Stays empty without a WebUID, and is only read when a WebUID is given.
      Dim aryClientEntities As New List(Of Integer?)

      If WebUID.HasValue Then

        ' Collects the distinct CLIENTID values from the row-security data returned for this user.
        aryClientEntities = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(, WebUID, False, True).Data, Silos.RowSecurity.Fields.CLIENTID)

      End If

      If WebUID.HasValue OrElse (LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0) Then

        Dim oDataRows As IEnumerable(Of DataRow)

        Try

          ' Rows with a null CLIENTID pass the client test. A False flag does not select rows
          ' whose flag is False; it only lifts that restriction.
          oDataRows = From row In MasterData.AsEnumerable
                      Where If(WebUID.HasValue, If(row.Field(Of Integer?)(Fields.CLIENTID) IsNot Nothing,
                                                   aryClientEntities.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True), True) AndAlso
                            (If(oItem.TaxPropertyID Is Nothing, True, If(oItem.TaxPropertyID IsNot Nothing, row.Field(Of Integer?)(Fields.TAXPROPERTYID) = oItem.TaxPropertyID, False))) AndAlso
                            (If(oItem.TaxReturnID Is Nothing, True, If(oItem.TaxReturnID IsNot Nothing, row.Field(Of Integer?)(Fields.TAXRETURNID) = oItem.TaxReturnID, False))) AndAlso
                            If(Not oItem.HasPropertyExpense, True, If(oItem.HasPropertyExpense = True, row.Field(Of Boolean)(Fields.HASPROPERTYEXPENSE) = True, False)) AndAlso
                            If(Not oItem.HasPropertyImprovement, True, If(oItem.HasPropertyImprovement = True, row.Field(Of Boolean)(Fields.HASPROPERTYIMPROVEMENT) = True, False))
                      Select row
          ' ToList runs the query here, so any failure while reading rows is wrapped by the Catch
          ' below.
          oDataRows = oDataRows.ToList()

        Catch ex As Exception
          Throw New Exception("Linq filtering exception for TaxProperty_SimpleList", ex)
        End Try

        ' The query ran inside the Try above, so errors raised while reading rows were wrapped
        ' there. CopyToDataTable throws on an empty
        ' sequence, so no matches yields Clone: the same columns and no rows.
        If oDataRows IsNot Nothing AndAlso oDataRows.Count > 0 Then
          oItem.MasterData = oDataRows.CopyToDataTable
        Else
          oItem.MasterData = MasterData.Clone
        End If

      Else
        ' Copy returns a separate table, so changes made to the result do not reach this item's
        ' MasterData.
        oItem.MasterData = MasterData.Copy
      End If

      Return oItem

    End Function

  End Class

End Namespace
