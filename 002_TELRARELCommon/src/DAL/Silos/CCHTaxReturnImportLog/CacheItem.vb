' Defines the column-name constants and the cache item for import-log queries. The API builds a
' CacheItem from its filter arguments, sends SQLParameters to the stored procedure, stores the
' fetched table in MasterData and caches the item. It then calls ApplyLinq to get a filtered copy,
' so one cached, broader result can serve narrower requests for ID, status or suppressed flag
' without changing the cached table.
Imports System.Data
Imports SqlClient = Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.CCHTaxReturnImportLog
    ''' <summary>
    ''' Each name here must match a column that the stored procedure returns, because ApplyLinq
    ''' reads row values by these strings.
    ''' </summary>
    Public Module Fields
        Public CCHRETURNID As String = "CCHRETURNID"
        Public CLIENTID As String = "CLIENTID"
        Public CLIENTREF As String = "CLIENTREF"
        Public TAXRETURNIMPORTLOGID As String = "TAXRETURNIMPORTLOGID"
        Public TAXYEAR As String = "TAXYEAR"
        Public HASCLIENTID As String = "HASCLIENTID"
        Public HASERRORMESSAGE As String = "HASERRORMESSAGE"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
        Public CCHIMPORTSTATUSNAME As String = "CCHIMPORTSTATUSNAME"
        Public ADDEDDATETIME As String = "ADDEDDATETIME"
        Public CCHIMPORTSTATUSID As String = "CCHIMPORTSTATUSID"
        Public SHORTUSERERRORMESSAGE As String = "SHORTUSERERRORMESSAGE"
        Public USERERRORMESSAGE As String = "USERERRORMESSAGE"
        Public ERRORMESSAGE As String = "ERRORMESSAGE"
        Public ISSUPPRESSED As String = "ISSUPPRESSED"
        Public CANBESUPPRESSED As String = "CANBESUPPRESSED"
    End Module

    Public Class CacheItem

      Inherits Framework.CacheItem

      Public Property TaxReturnImportLogID As Integer?
      Public Property DBSearchText As String
      Public Property DateFrom As Date?
      Public Property DateTo As Date?
      Public Property CCHImportStatusID As Integer?
      Public Property IsSuppressed As Boolean

      ''' <summary>
      ''' Each read builds new SqlParameter objects. A SqlParameter can belong to only one command's
      ''' collection, so fresh objects let the API give them to a command without clashing with
      ''' earlier commands.
      ''' </summary>
      Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
          Return New List(Of SqlClient.SqlParameter) From {ParameterHelper.CreateParameter("TaxReturnImportLogID", SqlDbType.Int, ParameterDirection.Input, TaxReturnImportLogID),
ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText),
ParameterHelper.CreateParameter("DateFrom", SqlDbType.Date, ParameterDirection.Input, DateFrom),
ParameterHelper.CreateParameter("DateTo", SqlDbType.Date, ParameterDirection.Input, DateTo),
ParameterHelper.CreateParameter("CCHImportStatusID", SqlDbType.Int, ParameterDirection.Input, CCHImportStatusID),
ParameterHelper.CreateParameter("IsSuppressed", SqlDbType.Bit, ParameterDirection.Input, IsSuppressed)}
        End Get
      End Property

      ''' <summary>
      ''' Copies SQLParameters, so the list always holds six entries and ApplyLinq takes its
      ''' filtering branch.
      ''' </summary>
      Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
          Dim linqList As New List(Of SqlClient.SqlParameter)
          linqList.AddRange(SQLParameters)
          Return linqList
        End Get
      End Property

      Public Sub New()

      End Sub

      Public Sub New(
        TaxReturnImportLogID As Integer?,
        DBSearchText As String,
        DateFrom As Date?,
        DateTo As Date?,
        CCHImportStatusID As Integer?,
        IsSuppressed As Boolean)

        Me.TaxReturnImportLogID = TaxReturnImportLogID
        Me.DBSearchText = DBSearchText
        Me.DateFrom = DateFrom
        Me.DateTo = DateTo
        Me.CCHImportStatusID = CCHImportStatusID
        Me.IsSuppressed = IsSuppressed
      End Sub


      ''' <summary>
      ''' Clones this item's metadata but takes the filter values from the arguments, then fills the
      ''' clone's MasterData with the matching rows.
      ''' </summary>
      Public Function ApplyLinq(
        TaxReturnImportLogID As Integer?,
        CCHImportStatusID As Integer?,
        IsSuppressed As Boolean) As CacheItem

        ' always work with a clone to avoid alterations to cached static
        Dim filteredCacheItem As New CacheItem(Me.TaxReturnImportLogID, DBSearchText, DateFrom, DateTo, Me.CCHImportStatusID, Me.IsSuppressed) With {.TaxReturnImportLogID = TaxReturnImportLogID, .CCHImportStatusID = CCHImportStatusID, .IsSuppressed = IsSuppressed, .CacheItemID = CacheItemID, .CacheExpiryMins = CacheExpiryMins, .ExpiryDateTime = ExpiryDateTime, .ProcName = ProcName, .RootName = RootName, .RootDisplayName = RootDisplayName, .IsMaxRows = IsMaxRows}

        ' carry on and apply linq as normal
        If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
          Dim filteredMD As IEnumerable(Of DataRow)

          ' A null ID or status, or IsSuppressed False, lets every row through that condition. For
          ' example, an item cached for IsSuppressed False that is asked for True keeps only rows
          ' whose ISSUPPRESSED is True.
          Try
            filteredMD = (From row In MasterData
              Where
              (
              (If(filteredCacheItem.TaxReturnImportLogID IsNot Nothing, If(filteredCacheItem.TaxReturnImportLogID Is Nothing, False, (row.Field(Of Integer?)(Fields.TAXRETURNIMPORTLOGID) = filteredCacheItem.TaxReturnImportLogID)), True)) AndAlso
              (If(filteredCacheItem.CCHImportStatusID IsNot Nothing, If(filteredCacheItem.CCHImportStatusID Is Nothing, False, (row.Field(Of Integer?)(Fields.CCHIMPORTSTATUSID) = filteredCacheItem.CCHImportStatusID)), True)) AndAlso
              (If(filteredCacheItem.IsSuppressed, If(Not filteredCacheItem.IsSuppressed, False, (row.Field(Of Boolean)(Fields.ISSUPPRESSED) = True)), True)))
              Select row)
            ' Forces the query to run inside the Try, so a column-type or missing-column error is
            ' wrapped with the silo name.
            filteredMD = filteredMD.ToList()

          Catch ex As Exception
            Throw New Exception("Linq filtering exception for CCHTaxReturnImportLog", ex)
          End Try

          ' CopyToDataTable throws on an empty sequence, so when no rows match, the empty result
          ' is built with Clone instead, which copies only the schema.
          If filteredMD IsNot Nothing AndAlso filteredMD.Count > 0 Then
            filteredCacheItem.MasterData = filteredMD.CopyToDataTable
          Else
            filteredCacheItem.MasterData = MasterData.Clone
          End If
        Else
          ' Copy duplicates both schema and rows, so the caller never shares the cached table.
          filteredCacheItem.MasterData = MasterData.Copy
        End If

        Return filteredCacheItem

      End Function

    End Class

End Namespace
