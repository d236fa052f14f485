' Holds one cached TaxTrip_List result set for a TaxReturnID and produces per-user views of it
' without another database call. SQLParameters gives the stored procedure its single input.
' ApplyLinq copies the cache metadata into a new item, and when a WebUID is given, that item's
' table is restricted by row security.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers.GeneralHelpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxTrip_List
Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem

    Private _TaxReturnID As Integer?
    Property TaxReturnID As Integer?
        Get
            Return _TaxReturnID
        End Get
        Set(value As Integer?)
            _TaxReturnID = value
        End Set
    End Property

    ReadOnly Property SQLParameters() As List(Of SqlParameter)
        Get
            Dim result = New List(Of SqlParameter)
            result.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
            Return result
        End Get
    End Property

    ReadOnly Property LinqParameters() As List(Of SqlParameter)
        Get
            Dim result = New List(Of SqlParameter)

            result.AddRange(SQLParameters)
            Return result
        End Get
    End Property

    Sub New()
        MyBase.New()
    End Sub

    Sub New(TaxReturnID As Integer?)
        MyBase.New()
        Me.TaxReturnID = TaxReturnID
    End Sub

    ''' <summary>
    ''' Each call creates a new item and table, so the cached source keeps all of its rows for later
    ''' callers.
    ''' </summary>
    Function ApplyLinq(WebUID As Integer?) As CacheItem

        Dim result = New CacheItem(TaxReturnID)
        result.CacheItemID = CacheItemID
        result.CacheExpiryMins = CacheExpiryMins
        result.ExpiryDateTime = ExpiryDateTime
        result.ProcName = ProcName
        result.RootName = RootName
        result.RootDisplayName = RootDisplayName
        result.IsMaxRows = IsMaxRows

        Dim RowSecurityClientIDS As New List(Of Integer?)
        ' Looks up the CLIENTID values this WebUID may see; with no WebUID the list stays empty
        ' and is not used.
        If WebUID.HasValue Then RowSecurityClientIDS = DistinctValues(Of Integer?)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, TELRAREL.Common.DAL.Silos.RowSecurity.Fields.CLIENTID)

        If WebUID.HasValue Then
            Dim data As IEnumerable(Of DataRow)
            Try
                ' A row passes when its CLIENTID is null or appears in the permitted list, so rows
                ' with no client stay visible whatever the user; e.g. permitted {5, 9} keeps
                ' client 9 and null rows but drops client 7.
                data = From row As DataRow In MasterData Where If(WebUID.HasValue, (Not row.Field(Of Integer?)(Fields.CLIENTID).HasValue OrElse RowSecurityClientIDS.Contains(row.Field(Of Integer?)(Fields.CLIENTID))), True)
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for TaxTrip_List", ex)
            End Try

            If data IsNot Nothing AndAlso data.Count > 0 Then
                result.MasterData = data.CopyToDataTable
            Else
                result.MasterData = MasterData.Clone
            End If
        Else
            result.MasterData = MasterData.Copy  'There are no linq parameters that will affect the resulting data table so don't clone just copy
        End If

        Return result
    End Function


End Class
End Namespace
