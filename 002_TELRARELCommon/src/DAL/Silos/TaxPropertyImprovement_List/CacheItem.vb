' Adds the two lookup keys of a TaxPropertyImprovement_List request to the shared Framework cache
' item and turns them into stored-procedure parameters.
Namespace DAL.Silos.TaxPropertyImprovement_List
Public Class CacheItem
    Inherits Framework.CacheItem

    Public Sub New()

    End Sub

    Public Sub New(ByVal TaxPropertyID As Integer?, ByVal TaxReturnID As Integer?)
        Me.TaxPropertyID = TaxPropertyID
        Me.TaxReturnID = TaxReturnID

    End Sub

#Region "ContextFields"

    Public Property TaxPropertyID() As Integer?
    Public Property TaxReturnID() As Integer?

#End Region

    ''' <summary>
    ''' Builds a new two-item list on every read, one Int input parameter per key, and passes a null
    ''' key to CreateParameter as it is.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Return New List(Of Microsoft.Data.SqlClient.SqlParameter) From {
              Helpers.ParameterHelper.CreateParameter("TaxPropertyID", SqlDbType.Int, ParameterDirection.Input, TaxPropertyID),
              Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
              }
        End Get
    End Property

    ''' <summary>
    ''' Returns another new list that holds the same parameters as SQLParameters.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Dim result = New List(Of Microsoft.Data.SqlClient.SqlParameter)
            result.AddRange(SQLParameters)
            Return result
        End Get
    End Property

End Class
End Namespace
