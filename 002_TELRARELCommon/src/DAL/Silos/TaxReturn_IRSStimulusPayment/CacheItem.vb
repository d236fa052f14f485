' Holds one cached result table keyed by a nullable TaxReturnID and produces per-user views of it.
' SQLParameters turns the key into the stored procedure's input parameter. ApplyLinq copies the
' cache metadata into a new item and gives that item its own copy of MasterData, narrowed to the
' rows that a web user's row security allows. The cached item's own table is never changed, so one
' cached read can serve many users.
Imports TELRAREL.Common.Helpers
Imports SqlClient = Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_IRSStimulusPayment

    Public Class CacheItem
        Inherits Framework.CacheItem

#Region "Properties"

        Public Property TaxReturnID As Integer?

        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim params As New List(Of SqlClient.SqlParameter)
                ' Each read of this property builds new parameter objects. Callers can therefore
                ' store one list and add another to a command without the two sharing a
                ' SqlParameter, which ADO.NET allows in only one collection at a time.
                params.Add(Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
                Return params
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim listOfParams As New List(Of SqlClient.SqlParameter)
                ' Holds the same parameters as SQLParameters, in another new list.
                listOfParams.AddRange(SQLParameters)
                Return listOfParams
            End Get
        End Property

#End Region

#Region "New"

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal TaxReturnID As Integer?)
            Me.New()
            Me.TaxReturnID = TaxReturnID
        End Sub

#End Region

#Region "ApplyLinq"

        Public Function ApplyLinq(WebUID As Integer?) As CacheItem

            Dim toReturn As New CacheItem(TaxReturnID)
            toReturn.CacheItemID = CacheItemID
            toReturn.CacheExpiryMins = CacheExpiryMins
            toReturn.ExpiryDateTime = ExpiryDateTime
            toReturn.ProcName = ProcName
            toReturn.RootName = RootName
            toReturn.RootDisplayName = RootDisplayName
            toReturn.IsMaxRows = IsMaxRows

            Dim listOf_ROWSECURITY_CLIENTID As List(Of Integer?) = New List(Of Integer?)

            If WebUID.HasValue Then
                ' Collects the distinct CLIENTID values that row security returns for this web
                ' user. These client IDs become the allow-list for the filter below.
                listOf_ROWSECURITY_CLIENTID = RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True) _
                                     .Data.DistinctValues(Of Integer?)(RowSecurity.Fields.CLIENTID)
            End If

            If WebUID.HasValue Then
                Dim filteredRows As IEnumerable(Of DataRow)
                Try
                    filteredRows = MasterData.AsEnumerable _
                        .Where(Function(row)
                                   ' Rows with a null CLIENTID always pass. Rows with a value pass
                                   ' only if that value is in the allow-list.
                                   If WebUID.HasValue AndAlso row.Field(Of Integer?)(Fields.CLIENTID).HasValue Then
                                       Return listOf_ROWSECURITY_CLIENTID.Contains(row.Field(Of Integer?)(Fields.CLIENTID))
                                   Else
                                       Return True
                                   End If
                               End Function) _
                        .Select(Function(row) row)
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for TaxReturn_IRSStimulusPayment", ex)
                End Try

                ' CopyToDataTable throws on an empty sequence, so this count check is needed. When
                ' no rows survive, Clone gives an empty table with the same columns instead.
                If filteredRows IsNot Nothing AndAlso filteredRows.Count > 0 Then
                    toReturn.MasterData = filteredRows.CopyToDataTable
                Else
                    toReturn.MasterData = MasterData.Clone
                End If
            Else
                ' Without a WebUID nothing is filtered, and the caller gets a full copy of schema
                ' and data.
                toReturn.MasterData = MasterData.Copy
            End If
            Return toReturn
        End Function

#End Region

    End Class

End Namespace
