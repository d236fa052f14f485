' Cache entry for the simple expense list, keyed by optional TaxReturnID and TaxSelfEmploymentID,
' which also become the stored procedure's input parameters. ApplyLinq builds a new entry from a
' cached one and narrows its table to the requested keys. When a WebUID is given, it also keeps
' only rows whose client the user may see.
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Data
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports System.ComponentModel
Imports TELRAREL.Common.DAL.Silos.DBUser_DALSecurity

Namespace DAL.Silos.TaxSelfEmploymentExpense_USSimpleList
Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem

    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Keys are stored as given; Nothing means that key does not narrow the data.
    ''' </summary>
    Public Sub New(ByVal TaxReturnID As Integer?, ByVal TaxSelfEmploymentID As Integer?)
        MyBase.New
Me.TaxReturnID = TaxReturnID
Me.TaxSelfEmploymentID = TaxSelfEmploymentID
    End Sub
Public Property TaxReturnID As System.Nullable(Of Integer)
Public Property TaxSelfEmploymentID As System.Nullable(Of Integer)
Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
        ' NameOf keeps parameter names equal to the property names, and Nothing keys are passed on
        ' to the helper unchanged.
        Return New List(Of SqlParameter) From {ParameterHelper.CreateParameter(NameOf(TaxReturnID), SqlDbType.Int, ParameterDirection.Input, TaxReturnID), ParameterHelper.CreateParameter(NameOf(TaxSelfEmploymentID), SqlDbType.Int, ParameterDirection.Input, TaxSelfEmploymentID)}
    End Get
End Property
''' <summary>
''' Builds a new list on each read, copied from SQLParameters.
''' </summary>
Public ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get
        Dim result = New List(Of SqlParameter)
        result.AddRange(Me.SQLParameters)
        Return result
    End Get
End Property

Public Overloads Function ApplyLinq(ByVal Optional TaxReturnID As Integer? = Nothing, ByVal Optional TaxSelfEmploymentID As Integer? = Nothing, Optional ByVal WebUID As Integer? = Nothing) As CacheItem
        ' The initializer overwrites the constructor's keys with the requested ones, so filtering
        ' uses the request while expiry and naming metadata come from this entry.
        Dim result = New CacheItem(_TaxReturnID, _TaxSelfEmploymentID) With {.TaxReturnID = TaxReturnID, .TaxSelfEmploymentID = TaxSelfEmploymentID, .CacheItemID = Me.CacheItemID, .CacheExpiryMins = Me.CacheExpiryMins, .ExpiryDateTime = Me.ExpiryDateTime, .ProcName = Me.ProcName, .RootName = Me.RootName, .RootDisplayName = Me.RootDisplayName, .IsMaxRows = Me.IsMaxRows}
        Dim clientIDs As New List(Of Integer?)
        If WebUID.HasValue Then
            ' Client IDs visible to this user, used to restrict rows by CLIENTID.
            clientIDs = RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data.DistinctValues(Of Integer?)(Silos.RowSecurity.Fields.CLIENTID)
        End If
        If WebUID.HasValue OrElse (LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0) Then
            Dim query As IEnumerable(Of DataRow)
            Try
                ' A row is kept when its CLIENTID is null, in the list, or no WebUID is given, and
                ' when each requested key is Nothing or equals the row's value; a request for
                ' return 12 with no employment ID keeps every row with TAXRETURNID 12.
                query = Me.MasterData.AsEnumerable().Where(Function(row) (Not WebUID.HasValue OrElse Not row.Field(Of Integer?)(TaxSelfEmploymentExpense_USSimpleList.Fields.CLIENTID).HasValue OrElse clientIDs.Contains(row.Field(Of Integer?)(TaxSelfEmploymentExpense_USSimpleList.Fields.CLIENTID))) AndAlso (Not result.TaxReturnID.HasValue OrElse (result.TaxReturnID.HasValue AndAlso row.Field(Of Integer?)(TaxSelfEmploymentExpense_USSimpleList.Fields.TAXRETURNID) = result.TaxReturnID)) AndAlso (Not result.TaxSelfEmploymentID.HasValue OrElse (result.TaxSelfEmploymentID.HasValue AndAlso row.Field(Of Integer?)(TaxSelfEmploymentExpense_USSimpleList.Fields.TAXSELFEMPLOYMENTID) = result.TaxSelfEmploymentID))).Select(Function(row) row)
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for TaxSelfEmploymentExpense_USSimpleList", ex)
            End Try
            If query IsNot Nothing AndAlso query.Count > 0 Then
                result.MasterData = query.CopyToDataTable
            Else
                ' No matching rows gives Clone, a table with the same columns and no rows, so
                ' callers still get the schema.
                result.MasterData = Me.MasterData.Clone
            End If
        Else
            ' Copy duplicates the whole table, so the caller never shares the cached instance.
            result.MasterData = Me.MasterData.Copy
        End If
        Return result
    End Function

End Class
End Namespace
