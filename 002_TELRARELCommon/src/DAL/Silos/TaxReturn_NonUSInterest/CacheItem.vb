' Holds the single TaxReturnID parameter and the cached result table for a tax return's non-US
' interest lookup, and makes per-user filtered copies of that table. Something else fills
' MasterData. ApplyLinq then copies the item's cache metadata into a new item and, when a WebUID
' is given, keeps only the rows whose CLIENTID is null or is among the client IDs that row
' security grants that user. The Fields module supplies the column names used by the filter and by
' callers.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxReturn_NonUSInterest
Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem

    Public Property TaxReturnID As Integer?


    ''' <summary>
    ''' Builds a new list on every read and calls CreateParameter again each time, so two commands
    ''' never share one SqlParameter; SqlClient refuses a parameter that already belongs to another
    ''' command's collection.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim lst As New List(Of SqlParameter)
            lst.Add(CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
            Return lst
        End Get
    End Property

    ''' <summary>
    ''' Holds the same parameters as SQLParameters, in a separate list, so a caller can extend it
    ''' without touching the base set.
    ''' </summary>
    ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim lst As New List(Of SqlParameter)
            lst.AddRange(SQLParameters)
            Return lst
        End Get
    End Property

    Sub New()
        MyBase.New()
    End Sub

    Sub New(ByVal TaxReturnID As Integer?)
        MyBase.New()
        Me.TaxReturnID = TaxReturnID
    End Sub

    ''' <summary>
    ''' Leaves this item unchanged: the result is a new CacheItem built from TaxReturnID, with the
    ''' expiry, proc, root and IsMaxRows values copied across and MasterData replaced by a filtered
    ''' copy.
    ''' </summary>
    Public Function ApplyLinq(ByVal WebUID As Integer?) As CacheItem
        Dim c As New CacheItem(TaxReturnID)
        c.CacheItemID = CacheItemID
        c.CacheExpiryMins = CacheExpiryMins
        c.ExpiryDateTime = ExpiryDateTime
        c.ProcName = ProcName
        c.RootName = RootName
        c.RootDisplayName = RootDisplayName
        c.IsMaxRows = IsMaxRows

        ' The list stays empty without a WebUID; otherwise it holds the distinct CLIENTID values
        ' from the user's row security table.
        Dim ClientIDList As New List(Of Integer?)
        If WebUID.HasValue Then
            ClientIDList = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, DAL.Silos.RowSecurity.Fields.CLIENTID)
        End If

        ' Without a WebUID the whole table is copied, schema and rows, with no filtering.
        If WebUID.HasValue Then
            'This is the special case of row security using clientid
            Dim source As IEnumerable(Of DataRow) = Nothing
            Try
                ' Rows with a null CLIENTID are visible to every user. For example, if the allowed
                ' clients are {3, 7}, rows with CLIENTID 3, 7 or null are kept and a row with 5 is
                ' dropped.
                Dim query = From row In MasterData
                            Where If(WebUID Is Nothing, True,
                                  If(row.Field(Of Integer?)(Fields.CLIENTID) Is Nothing, True,
                                  ClientIDList.Contains(row.Field(Of Integer?)(Fields.CLIENTID))))
                            Select row
                source = query
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for TaxReturn_NonUSInterest", ex)
            End Try
            ' CopyToDataTable throws on an empty sequence, so when no row passes, Clone gives a
            ' table with the same columns and no rows.
            If source IsNot Nothing AndAlso source.Count > 0 Then
                c.MasterData = source.CopyToDataTable
            Else
                c.MasterData = MasterData.Clone
            End If
        Else
            'No filter - just return everything
            c.MasterData = MasterData.Copy
        End If

        Return c
    End Function

End Class

''' <summary>
''' Column names are public String fields, not constants, and they match the upper-case column names
''' in the returned rows.
''' </summary>
Public Module Fields
    Public CLIENTID As String = "CLIENTID"
    Public NONUSINTERESTYNANSWERID As String = "NONUSINTERESTYNANSWERID"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public TAXYEAR As String = "TAXYEAR"
    Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
    Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
    Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
    Public WINSCREENID As String = "WINSCREENID"
    Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
    Public HASTAXINTEREST_NONUS As String = "HASTAXINTEREST_NONUS"
    Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"
End Module

End Namespace
