' Holds the cached result of the unemployment-benefit stored procedure for one tax return and
' produces per-user copies of it. SQLParameters builds the single TaxReturnID input for the query.
' ApplyLinq turns the shared MasterData into a fresh item whose table is filtered by the client
' IDs the given web user may see, so the cached table itself is not handed out.
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_USUnemploymentBenefit
Public Class CacheItem
    Inherits Framework.CacheItem
    Public Property TaxReturnID As Integer?

    Public ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Return New List(Of Microsoft.Data.SqlClient.SqlParameter) From {
                CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
            }
        End Get
    End Property
    ''' <summary>
    ''' Returns a new list holding the same parameters as SQLParameters, so a caller can extend it
    ''' without touching the query's list.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Dim lstReturn As New List(Of Microsoft.Data.SqlClient.SqlParameter)
            lstReturn.AddRange(SQLParameters)
            Return lstReturn
        End Get
    End Property

    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(TaxReturnID As Integer?)
        Me.TaxReturnID = TaxReturnID
    End Sub
    Public Function ApplyLinq(ByVal WebUID As Integer?) As CacheItem
        Dim l_MasterData As DataTable
        Dim lstSecurityClientID As List(Of Integer?)

        Dim tmp = New CacheItem(TaxReturnID)

        tmp.CacheItemID = CacheItemID
        tmp.CacheExpiryMins = CacheExpiryMins
        tmp.ExpiryDateTime = ExpiryDateTime
        tmp.ProcName = ProcName
        tmp.RootName = RootName
        tmp.RootDisplayName = RootDisplayName
        tmp.IsMaxRows = IsMaxRows

        ' Starts empty so the filter always has a list to check; it is filled only when a WebUID
        ' is given.
        lstSecurityClientID = New List(Of Integer?)
        If WebUID.HasValue Then
            lstSecurityClientID = Helpers.GeneralHelpers.DistinctValues(Of Integer?)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.RowSecurity.Get(, WebUID).Data, Silos.RowSecurity.Fields.CLIENTID)
        End If


        If WebUID.HasValue Then
            Dim rws As IEnumerable(Of DataRow)
            Try
                ' Rows with a null CLIENTID always pass, and other rows pass only if the user's
                ' allowed list holds their client. For example, allowed clients {3, 7} keep rows
                ' with CLIENTID 3 or null and drop a row with 5.
                rws = MasterData.AsEnumerable.Where(Function(row)
                                                        If WebUID.HasValue Then
                                                            If row.Field(Of Integer?)(Fields.CLIENTID).HasValue Then Return lstSecurityClientID.Contains(row.Field(Of Integer?)(Fields.CLIENTID))
                                                        End If
                                                        Return True
                                                    End Function
                ).Select(Function(row) row)

            Catch ex As Exception
                Throw New Exception("Linq filtering exception for TaxReturn_USUnemploymentBenefit", ex)
            End Try

            ' CopyToDataTable cannot build a table from an empty sequence, so when nothing
            ' matches, an empty Clone with the same columns is used instead.
            If rws IsNot Nothing AndAlso rws.Count > 0 Then
                l_MasterData = rws.CopyToDataTable
            Else
                l_MasterData = MasterData.Clone
            End If
        Else
            ' Without a user no filtering applies, but a Copy is still returned rather than the
            ' cached table.
            l_MasterData = MasterData.Copy
        End If
        tmp.MasterData = l_MasterData
        Return tmp
    End Function

End Class
End Namespace
