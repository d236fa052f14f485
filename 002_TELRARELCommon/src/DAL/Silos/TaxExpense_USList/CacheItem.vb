' Extends the framework cache item with a nullable TaxReturnID, the only key Get matches on and
' the only parameter sent to the stored procedure. Each read of SQLParameters or LinqParameters
' builds a new list with a new parameter object, so no SqlParameter is shared between commands.
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxExpense_USList

Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem

    Public Property TaxReturnID As Nullable(Of Integer)


    ReadOnly Property SQLParameters As Generic.List(Of SqlParameter)
        Get

            Return New List(Of SqlParameter) From {
            Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
            }

        End Get
    End Property



    ReadOnly Property LinqParameters As Generic.List(Of SqlParameter)
        Get

            Dim x As New List(Of SqlParameter)
            x.AddRange(Me.SQLParameters)
            Return x

        End Get
    End Property


    Public Sub New()
    End Sub

    Public Sub New(
        TaxReturnID As Nullable(Of Integer))
        Me.TaxReturnID = TaxReturnID
    End Sub

End Class

End Namespace
