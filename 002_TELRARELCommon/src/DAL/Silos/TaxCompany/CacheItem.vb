' Holds the single key, TaxCompanyID, for a cached TaxCompany result set and turns it into
' stored-procedure parameters. The data, expiry and row-limit fields come from the inherited
' DAL.Framework.CacheItem.
Namespace DAL.Silos.TaxCompany

    Partial Public Class CacheItem : Inherits DAL.Framework.CacheItem
        Public Property TaxCompanyID As Integer?

        ''' <summary>
        ''' Builds a new list on every read, holding one Int input parameter named TaxCompanyID. A
        ''' null ID is handed to CreateParameter unchanged.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
            Get
                Return New List(Of Microsoft.Data.SqlClient.SqlParameter) From
                    {
                    DAL.Helpers.ParameterHelper.CreateParameter("TaxCompanyID", SqlDbType.Int, ParameterDirection.Input, TaxCompanyID)
                    }

            End Get

        End Property

        ''' <summary>
        ''' Copies SQLParameters into a separate list, so a caller can add to it without affecting
        ''' SQLParameters.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
            Get
                Dim lLinqParameters As New List(Of Microsoft.Data.SqlClient.SqlParameter)
                lLinqParameters.AddRange(SQLParameters)
                Return lLinqParameters

            End Get

        End Property

        Public Sub New()

        End Sub

        ''' <summary>
        ''' The parameterless constructor leaves TaxCompanyID as Nothing.
        ''' </summary>
        Public Sub New(TaxCompanyID As Integer?)
            Me.TaxCompanyID = TaxCompanyID

        End Sub

    End Class

End Namespace
