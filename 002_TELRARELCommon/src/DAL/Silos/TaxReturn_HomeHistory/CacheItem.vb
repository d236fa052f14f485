' Holds the TaxReturn_HomeHistory result that API.Get loads from usp_GetTaxReturn_HomeHistory and
' keeps in its cache. Get finishes by calling ApplyLinq(WebUID) on the fresh or cached item.
' ApplyLinq returns a separate copy that is limited to the clients the user's row-security entries
' allow. Fields gives the result's column names.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Linq

Namespace DAL.Silos.TaxReturn_HomeHistory

    Public Module Fields
        ''' <summary>
        ''' Only CLIENTID is used here, as the column checked by row security.
        ''' </summary>
        Public CLIENTID           As String = "CLIENTID"
        Public HASTAXHOMEHISTORY As String = "HASTAXHOMEHISTORY"
        Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
        Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
        Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
        Public TAXYEAR As String = "TAXYEAR"
        Public WINSCREENID As String = "WINSCREENID"
    End Module

    Public Class CacheItem
        Inherits Framework.CacheItem

#Region " Properties "

        ''' <summary>
        ''' API.Get compares this value with ExactMatch when it searches its cache. It is also the
        ''' sole input to the stored procedure.
        ''' </summary>
        Public Property TaxReturnID() As Integer?

        ''' <summary>
        ''' A new list on each read, because Get adds these parameters to a fresh SqlCommand every
        ''' time it queries.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim params As New List(Of SqlParameter)
                params.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, Me.TaxReturnID))
                Return params
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim params As New List(Of SqlParameter)
                params.AddRange(SQLParameters)
                Return params
            End Get
        End Property

#End Region

        Public Sub New()

        End Sub

        Public Sub New(TaxReturnID As Integer?)
            Me.TaxReturnID = TaxReturnID
        End Sub

        Public Function ApplyLinq(ByVal WebUID As Integer?) As CacheItem

            ' The cached item is never handed out directly. Each caller gets its own item and
            ' table, so filtering for one user cannot shrink the data another user sees.
            Dim data As CacheItem = New CacheItem(Me.TaxReturnID)
            data.CacheItemID = CacheItemID
            data.CacheExpiryMins = CacheExpiryMins
            data.ExpiryDateTime = ExpiryDateTime
            data.ProcName = ProcName
            data.RootName = RootName
            data.RootDisplayName = RootDisplayName
            data.IsMaxRows = IsMaxRows

#Region " Row security "
            ' With no WebUID this list stays empty and is not consulted.
            Dim _RowSecurityClientIDs As List(Of Integer?) = New List(Of Integer?)
            If WebUID.HasValue Then
                _RowSecurityClientIDs = TELRAREL.Common.Helpers.GeneralHelpers.DistinctValues(Of Integer?)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, DAL.Silos.RowSecurity.Fields.CLIENTID)
            End If
#End Region

            If WebUID.HasValue Then
#Region " WHERE conditions "
                Dim dr As IEnumerable(Of System.Data.DataRow)

                Try
                    ' Rows with a null CLIENTID always pass. Otherwise CLIENTID must appear in the
                    ' allowed list, so allowed {3} keeps a row with 3 and drops one with 4.
                    Dim query = From row In MasterData
                                Where (Not WebUID.HasValue OrElse (Not row.Field(Of Integer?)(Fields.CLIENTID).HasValue OrElse _RowSecurityClientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID)))) _
                                Select row

                    dr = query

                Catch ex As Exception
                    Throw New Exception(String.Format("Linq filtering exception for {0}", "TaxReturn_HomeHistory"), ex)
                End Try
#End Region
                ' An empty match would make CopyToDataTable throw, so Clone gives a schema-only
                ' table instead.
                If dr IsNot Nothing AndAlso dr.Count > 0 Then
                    data.MasterData = dr.CopyToDataTable()
                Else
                    data.MasterData = MasterData.Clone()
                End If
            Else
                ' With no WebUID every row is returned, copied so the cached table stays
                ' unchanged.
                data.MasterData = MasterData.Copy()
            End If

            Return data

        End Function

    End Class

End Namespace
