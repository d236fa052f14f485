' Holds a cached bank account type result set keyed by an optional BankAccountTypeID and derives
' filtered copies from it. SQLParameters turns the ID into the procedure's single Int parameter,
' and ApplyLinq copies the metadata into a new item whose table holds only the requested rows.
Namespace DAL.Silos.BankAccountType
Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property BankAccountTypeID As Integer?

    Public ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Return New List(Of Microsoft.Data.SqlClient.SqlParameter) From {
                    TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("BankAccountTypeID", SqlDbType.Int, ParameterDirection.Input, BankAccountTypeID)
                    }
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Dim result As New List(Of Microsoft.Data.SqlClient.SqlParameter)

            result.AddRange(SQLParameters)

            Return result
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(BankAccountTypeID As Integer?)
        Me.BankAccountTypeID = BankAccountTypeID
    End Sub

    ''' <summary>
    ''' Each branch builds a new DataTable, so the cached MasterData is never handed out to callers.
    ''' </summary>
    Public Function ApplyLinq(BankAccountTypeID As Integer?) As CacheItem
        Dim useCase As New CacheItem(Me.BankAccountTypeID)

        useCase.BankAccountTypeID = BankAccountTypeID
        useCase.CacheItemID = CacheItemID
        useCase.CacheExpiryMins = CacheExpiryMins
        useCase.ExpiryDateTime = ExpiryDateTime
        useCase.ProcName = ProcName
        useCase.RootName = RootName
        useCase.RootDisplayName = RootDisplayName
        useCase.IsMaxRows = IsMaxRows

        If Not LinqParameters Is Nothing AndAlso LinqParameters.Count > 0 Then
            Dim results As IEnumerable(Of DataRow)
            Try
                ' A given ID keeps rows with an equal BANKACCOUNTTYPEID, and Nothing keeps all
                ' rows. For example, rows 1, 2 and 3 give one row for ID 2, three for Nothing and
                ' none for 9.
                results = (From row In MasterData Where
                          (Not useCase.BankAccountTypeID Is Nothing AndAlso row.Field(Of Integer?)(Fields.BANKACCOUNTTYPEID) = useCase.BankAccountTypeID) OrElse
                          (useCase.BankAccountTypeID Is Nothing)
                          Select row
                          )
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for BankAccountType", ex)
            End Try

            ' The query is only defined above and runs each time it is enumerated, both here and
            ' in CopyToDataTable. No match becomes Clone, a column-only table, because
            ' CopyToDataTable throws on no rows.
            If Not results Is Nothing AndAlso results.Count > 0 Then
                useCase.MasterData = results.CopyToDataTable
            Else
                useCase.MasterData = MasterData.Clone
            End If
        Else
            useCase.MasterData = MasterData.Copy
        End If


        Return useCase
    End Function
End Class
End Namespace
