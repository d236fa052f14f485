' Carries the single nullable ExpenseCategoryID key of an expense category request on top of the
' inherited cache fields, and turns it into the one input parameter of usp_GetExpenseCategory.
' API.Get compares this key when matching cached items, and LinqParameters returns a separate list
' holding the same parameters.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.ExpenseCategory
Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property ExpenseCategoryID As Integer?
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim result As New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter("ExpenseCategoryID", SqlDbType.Int, ParameterDirection.Input, ExpenseCategoryID)
            }
            Return result
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim result As New List(Of SqlParameter)
            result.AddRange(SQLParameters)
            Return result
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ExpenseCategoryID As Integer?)
        Me.ExpenseCategoryID = ExpenseCategoryID
    End Sub

End Class
End Namespace
