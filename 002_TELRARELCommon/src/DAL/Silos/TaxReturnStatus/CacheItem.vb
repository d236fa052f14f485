' Cache entry for tax return status rows, adding only parameter lists to the framework base item.
' The status procedure takes no inputs, so both lists come back empty.
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturnStatus
    Public Class CacheItem
        Inherits Framework.CacheItem

#Region "SQL Parameters"
        ''' <summary>
        ''' Each read returns a new empty list, which API.Get attaches to its stored-procedure
        ''' command.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter)
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim oParameterList As New List(Of SqlParameter)
                oParameterList.AddRange(SQLParameters)
                Return oParameterList
            End Get
        End Property
#End Region

#Region "Constructors"
        Public Sub New()
        End Sub

#End Region

    End Class
End Namespace
