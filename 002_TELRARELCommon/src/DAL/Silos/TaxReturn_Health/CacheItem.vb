' Caches one database result for a single TaxReturnID and hands out filtered copies of it. The
' Fields module names the result columns. SQLParameters turns TaxReturnID into the only
' stored-procedure parameter. ApplyLinq builds a fresh item from the cached one and keeps only the
' rows whose CLIENTID the web user may see. The cached MasterData itself stays untouched.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Linq

Namespace DAL.Silos.TaxReturn_Health

    ''' <summary>
    ''' Column names of the result table, each equal to its own text; ApplyLinq reads only CLIENTID.
    ''' </summary>
    Public Module Fields
        Public HEALTHYNANSWERID As String = "HEALTHYNANSWERID"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public CLIENTID As String = "CLIENTID"
        Public HASTAXRETURNFILE_HEALTH As String = "HASTAXRETURNFILE_HEALTH"
        Public TAXYEAR As String = "TAXYEAR"
        Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
        Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
        Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
        Public WINSCREENID As String = "WINSCREENID"
        Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
        Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"
    End Module

    Public Class CacheItem
        Inherits Framework.CacheItem

#Region " Properties "

        Public Property TaxReturnID() As Integer?

        ''' <summary>
        ''' Built anew on every read, so a caller that changes the returned list does not affect
        ''' later reads.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim params As New List(Of SqlParameter)
                params.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, Me.TaxReturnID))
                Return params
            End Get
        End Property

        ''' <summary>
        ''' Holds the same single parameter as SQLParameters, in another new list.
        ''' </summary>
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

            ' A new item is returned so that per-user filtering never changes the cached table;
            ' only these metadata fields are carried over.
            Dim data As CacheItem = New CacheItem(Me.TaxReturnID)
            data.CacheItemID = CacheItemID
            data.CacheExpiryMins = CacheExpiryMins
            data.ExpiryDateTime = ExpiryDateTime
            data.ProcName = ProcName
            data.RootName = RootName
            data.RootDisplayName = RootDisplayName
            data.IsMaxRows = IsMaxRows

#Region " Row security "
            ' Stays empty without a WebUID; otherwise holds each distinct CLIENTID from the user's
            ' row-security rows.
            Dim _RowSecurityClientIDs As List(Of Integer?) = New List(Of Integer?)
            If WebUID.HasValue Then
                _RowSecurityClientIDs = TELRAREL.Common.Helpers.GeneralHelpers.DistinctValues(Of Integer?)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, DAL.Silos.RowSecurity.Fields.CLIENTID)
            End If
#End Region

            If WebUID.HasValue Then
#Region " WHERE conditions "
                Dim dr As IEnumerable(Of System.Data.DataRow)

                Try
                    ' A row is kept if its CLIENTID is null or allowed: with allowed IDs 5 and 7,
                    ' rows with 5, 9 and Nothing leave 5 and Nothing.
                    Dim query = From row In MasterData
                                Where (Not WebUID.HasValue OrElse (Not row.Field(Of Integer?)(Fields.CLIENTID).HasValue OrElse _RowSecurityClientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID)))) _
                                Select row

                    dr = query

                Catch ex As Exception
                    Throw New Exception(String.Format("Linq filtering exception for {0}", "TaxReturn_Health"), ex)
                End Try
#End Region
                ' CopyToDataTable throws on an empty sequence, so Clone then supplies an empty
                ' table with the same columns.
                If dr IsNot Nothing AndAlso dr.Count > 0 Then
                    data.MasterData = dr.CopyToDataTable()
                Else
                    data.MasterData = MasterData.Clone()
                End If
            Else
                data.MasterData = MasterData.Copy()
            End If

            Return data

        End Function

    End Class

End Namespace
