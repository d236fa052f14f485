' Carries the four query arguments of the simple non-US list on top of the shared framework cache
' item. The API compares these arguments when reusing cached items and turns them into stored
' procedure parameters through SQLParameters.
Imports System.ComponentModel
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data
Namespace DAL.Silos.TaxSelfEmployment_NonUSSimpleList
    Public Class CacheItem
        Inherits DAL.Framework.CacheItem
        Public Property TaxReturnID As Integer?
        Public Property TaxSelfEmploymentID As Integer?
        ''' <summary>
        ''' Plain Boolean, not nullable, so the flag always has a value, and a cached False counts
        ''' as a wildcard when the API matches items.
        ''' </summary>
        Public Property Expense_IsYes As Boolean
        Public Property HasExpense_IsCarAndTruck As Boolean
        ''' <summary>
        ''' Each read builds new parameters from the current property values, sending both IDs as
        ''' Int and both flags as Bit.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Return New List(Of SqlClient.SqlParameter) From
                {
                    ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID),
                    ParameterHelper.CreateParameter("TaxSelfEmploymentID", SqlDbType.Int, ParameterDirection.Input, TaxSelfEmploymentID),
                    ParameterHelper.CreateParameter("Expense_IsYes", SqlDbType.Bit, ParameterDirection.Input, Expense_IsYes),
                    ParameterHelper.CreateParameter("HasExpense_IsCarAndTruck", SqlDbType.Bit, ParameterDirection.Input, HasExpense_IsCarAndTruck)
                }
            End Get
        End Property
        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim LParams As New List(Of SqlClient.SqlParameter)
                LParams.AddRange(SQLParameters)
                Return LParams
            End Get
        End Property
        ''' <summary>
        ''' Leaves both IDs Nothing and both flags False.
        ''' </summary>
        Public Sub New()
        End Sub
        Public Sub New(TaxReturnID As Integer?, TaxSelfEmploymentID As Integer?, Expense_IsYes As Boolean, HasExpense_IsCarAndTruck As Boolean)
            'Sets
            Me.TaxReturnID = TaxReturnID
            Me.TaxSelfEmploymentID = TaxSelfEmploymentID
            Me.Expense_IsYes = Expense_IsYes
            Me.HasExpense_IsCarAndTruck = HasExpense_IsCarAndTruck
        End Sub
    End Class
End Namespace
