' Holds the three lookup keys of an expense type request on top of the inherited cached table. It
' turns them into stored procedure parameters and derives filtered views of a cached table.
' API.Get matches cached items on these keys and calls ApplyLinq on the chosen one. This lets a
' broader cached table be narrowed to the requested ExpenseTypeID and IsAllTaxSelfEmployment
' without another query.
Imports System.Data
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.ExpenseType
Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property ExpenseTypeID As Integer?
    Public Property ExpenseCategoryID As Integer?
    Public Property IsAllTaxSelfEmployment As Boolean
    ''' <summary>
    ''' Built anew on each read as a fresh list of three input parameters, with
    ''' IsAllTaxSelfEmployment sent as a Bit.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim result As New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter("ExpenseTypeID", SqlDbType.Int, ParameterDirection.Input, ExpenseTypeID),
                ParameterHelper.CreateParameter("ExpenseCategoryID", SqlDbType.Int, ParameterDirection.Input, ExpenseCategoryID),
                ParameterHelper.CreateParameter("IsAllTaxSelfEmployment", SqlDbType.Bit, ParameterDirection.Input, IsAllTaxSelfEmployment)
            }
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Copy of SQLParameters; whether it has any entries decides whether ApplyLinq filters rows or
    ''' copies the whole table.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim result As New List(Of SqlParameter)
            result.AddRange(SQLParameters)
            Return result
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ExpenseTypeID As Integer?, ExpenseCategoryID As Integer?, IsAllTaxSelfEmployment As Boolean)
        Me.ExpenseTypeID = ExpenseTypeID
        Me.ExpenseCategoryID = ExpenseCategoryID
        Me.IsAllTaxSelfEmployment = IsAllTaxSelfEmployment
    End Sub

    ''' <summary>
    ''' Starts from this item's metadata but takes the requested ExpenseTypeID and flag. The
    ''' returned item therefore describes the narrower request while keeping this item's
    ''' ExpenseCategoryID, CacheItemID, expiry and IsMaxRows.
    ''' </summary>
    Public Function ApplyLinq(ExpenseTypeID As Integer?, IsAllTaxSelfEmployment As Boolean) As CacheItem
        Dim linqResult As New CacheItem(Me.ExpenseTypeID, ExpenseCategoryID, Me.IsAllTaxSelfEmployment) With {
            .ExpenseTypeID = ExpenseTypeID,
            .IsAllTaxSelfEmployment = IsAllTaxSelfEmployment,
            .CacheItemID = CacheItemID,
            .CacheExpiryMins = CacheExpiryMins,
            .ExpiryDateTime = ExpiryDateTime,
            .ProcName = ProcName,
            .RootName = RootName,
            .RootDisplayName = RootDisplayName,
            .IsMaxRows = IsMaxRows
        }
        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            Dim results As IEnumerable(Of DataRow) = Nothing
            ' ToList reads the rows inside the Try, so a row error is wrapped there.
            Try
                ' A row passes when no type was requested or its EXPENSETYPEID equals the
                ' requested one, and also when the flag is False or the row's
                ' ISALLTAXSELFEMPLOYMENT is True; a False request keeps rows of both kinds.
                results = From row As DataRow In MasterData
                          Where (linqResult.ExpenseTypeID Is Nothing OrElse (linqResult.ExpenseTypeID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.EXPENSETYPEID) = linqResult.ExpenseTypeID)) AndAlso
                                (Not linqResult.IsAllTaxSelfEmployment OrElse (linqResult.IsAllTaxSelfEmployment AndAlso row.Field(Of Boolean)(Fields.ISALLTAXSELFEMPLOYMENT)))
                          Select row
                results = results.ToList()
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for ExpenseType", ex)
            End Try
            ' CopyToDataTable throws on an empty sequence, so when nothing matches a Clone is
            ' returned instead: same columns, no rows.
            If results IsNot Nothing AndAlso results.Count > 0 Then linqResult.MasterData = results.CopyToDataTable Else linqResult.MasterData = MasterData.Clone
        Else
            ' Without parameters the whole table is copied rather than shared.
            linqResult.MasterData = MasterData.Copy
        End If
        Return linqResult
    End Function

End Class
End Namespace
