' Cache entry keyed by one TaxReturnID that builds the read procedure's parameter list from that
' key. ApplyLinq turns the cached table into a per-caller copy restricted to the clients the
' caller's row security allows.
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_USStudentLoan
    Public Class CacheItem
        Inherits DAL.Framework.CacheItem

        Public Property TaxReturnID As Integer?

        ''' <summary>
        ''' Built anew on every read, so each caller gets its own SqlParameter objects.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter) From {
                    DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
                }
                Return parameters
            End Get
        End Property

        ''' <summary>
        ''' A copy of SQLParameters with nothing added.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim Linq_Parameters As New List(Of SqlParameter)
                Linq_Parameters.AddRange(SQLParameters)
                Return Linq_Parameters
            End Get
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal TaxReturnID As Integer?)
            MyBase.New()
            With Me
                .TaxReturnID = TaxReturnID
            End With
        End Sub

        ''' <summary>
        ''' Works only on copies; MasterData itself is never returned or changed.
        ''' </summary>
        Public Function ApplyLinq(ByVal WebUID As Integer?) As CacheItem

            Dim Linq_TaxReturnID As Integer? = Me.TaxReturnID
            Dim ql_return_data As New CacheItem(Linq_TaxReturnID)

            With ql_return_data
                .CacheItemID = Me.CacheItemID
                .CacheExpiryMins = Me.CacheExpiryMins
                .ExpiryDateTime = Me.ExpiryDateTime
                .ProcName = Me.ProcName
                .RootName = Me.RootName
                .RootDisplayName = Me.RootDisplayName
                .IsMaxRows = Me.IsMaxRows
            End With

            Dim l_client_ids As New List(Of Integer?)

            If WebUID IsNot Nothing Then
                ' Allowed client IDs for the user, fetched once before filtering.
                l_client_ids = Helpers.RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data.DistinctValues(Of Integer?)(RowSecurity.Fields.CLIENTID)
            End If

            If WebUID IsNot Nothing Then

                Dim ql_cache_data As IEnumerable(Of DataRow)

                Try
                    ' Rows with a null CLIENTID always pass and the rest must be in the allowed
                    ' list. Example: with allowed IDs 3 and 7, rows for client 3, client 5 and a
                    ' null client keep the 3 row and the null row.
                    ql_cache_data = From row In MasterData.AsEnumerable()
                                        Where If(WebUID IsNot Nothing, If(row.Field(Of Integer?)(Fields.CLIENTID) IsNot Nothing,
                                        l_client_ids.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True), True) Select row
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for TaxReturn_USStudentLoan", ex)
                End Try

                If ql_cache_data IsNot Nothing AndAlso ql_cache_data.Count > 0 Then
                    ql_return_data.MasterData = ql_cache_data.CopyToDataTable()
                Else
                    ' Clone gives an empty table with the same columns, because CopyToDataTable
                    ' throws on an empty sequence.
                    ql_return_data.MasterData = MasterData.Clone()
                End If

            Else

                ' Without WebUID no rows are filtered out, but a full copy is still returned.
                ql_return_data.MasterData = MasterData.Copy()

            End If

            Return ql_return_data

        End Function

    End Class
End Namespace
