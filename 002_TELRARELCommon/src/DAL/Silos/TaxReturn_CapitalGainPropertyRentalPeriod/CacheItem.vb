' Stores one cached rental period result and the TaxReturnID it belongs to. SQLParameters maps
' that ID onto the procedure input, and ApplyLinq gives Get a fresh item whose table is narrowed
' to the clients the WebUID can access.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports System.Data
Imports Microsoft.Data.SqlClient
Imports System.Linq

Namespace DAL.Silos.TaxReturn_CapitalGainPropertyRentalPeriod
Public Class CacheItem
Inherits Framework.CacheItem

    Public Property TaxReturnID As Nullable(Of Integer)

    ''' <summary>
    ''' Each read creates fresh SqlParameter objects, so no two callers share parameter instances.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim returnVal As New List(Of SqlParameter)
            returnVal.Add(CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
            Return returnVal
        End Get
    End Property

    ''' <summary>
    ''' Same parameters as SQLParameters, returned in a separate list.
    ''' </summary>
    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
        Get
            Dim returnVal As New List(Of SqlParameter)
            returnVal.AddRange(SQLParameters)
            Return returnVal
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(TaxReturnID As Nullable(Of Integer))
        Me.TaxReturnID = TaxReturnID
    End Sub

    ''' <summary>
    ''' Builds a new item with copied metadata and a table of its own, leaving the cached MasterData
    ''' untouched by callers.
    ''' </summary>
    Public Function ApplyLinq(WebUID As Nullable(Of Integer)) As CacheItem

        Dim tmp As New CacheItem(TaxReturnID)
        tmp.CacheItemID = CacheItemID
        tmp.CacheExpiryMins = CacheExpiryMins
        tmp.ExpiryDateTime = ExpiryDateTime
        tmp.ProcName = ProcName
        tmp.RootName = RootName
        tmp.RootDisplayName = RootDisplayName
        tmp.IsMaxRows = IsMaxRows

        Dim ClientIDList As New List(Of Nullable(Of Integer))
        If WebUID.HasValue Then
            ClientIDList = GeneralHelpers.DistinctValues(Of Nullable(Of Integer))(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)
        End If

        If WebUID.HasValue Then
            Dim tmpList As IEnumerable(Of DataRow)
            Try
                ' Inside this branch WebUID is set, so a row survives when CLIENTID is null or
                ' listed; list {2, 9} keeps CLIENTID 9 and null, drops 3.
                tmpList = (From row In Me.MasterData
                           Where (WebUID.HasValue AndAlso (row.Field(Of Nullable(Of Integer))(Fields.CLIENTID)).HasValue) = False OrElse ClientIDList.Contains(row.Field(Of Nullable(Of Integer))(Fields.CLIENTID))
                           Select row)
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for TaxReturn_CapitalGainPropertyRentalPeriod", ex)
            End Try
            If Not tmpList Is Nothing AndAlso tmpList.Count > 0 Then
                tmp.MasterData = tmpList.CopyToDataTable
            Else
                ' If nothing survives, Clone yields an empty table with the original columns.
                tmp.MasterData = Me.MasterData.Clone
            End If
        Else
            tmp.MasterData = Me.MasterData.Copy
        End If

        Return tmp
    End Function

End Class
End Namespace
