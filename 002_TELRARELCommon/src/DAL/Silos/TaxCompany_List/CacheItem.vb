' Holds the single key, TaxReturnID, for a cached TaxCompany_List result and turns it into
' stored-procedure parameters. The data, expiry and row-limit fields come from the inherited
' DAL.Framework.CacheItem.
Namespace DAL.Silos.TaxCompany_List

    Partial Public Class CacheItem : Inherits DAL.Framework.CacheItem

        ''' <summary>
        ''' Get compares this value with ExactMatch when choosing a cached item, and sends it as the
        ''' procedure's only parameter on a miss.
        ''' </summary>
        Public Property TaxReturnID As Integer?

        ''' <summary>
        ''' Builds a new list on every read, so each command can take its own parameter objects.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
            Get
                Return New List(Of Microsoft.Data.SqlClient.SqlParameter) From
                    {
                    DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
                    }

            End Get

        End Property

        ''' <summary>
        ''' A separate copy of SQLParameters that callers can extend without affecting it.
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

        Public Sub New(TaxReturnID As Integer?)
            Me.TaxReturnID = TaxReturnID

        End Sub

    End Class

End Namespace
