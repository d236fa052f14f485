' Cache entry for the non-US stock-option list, keyed by TaxReturnID. API.Get compares cached
' entries by this key and sends it as the stored procedure's only parameter.
Imports System.Collections.Generic
Imports System.Data
Imports TELRAREL.Common.Constants
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers.ParameterHelper
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.RENNONOR.DataLayer
Imports Microsoft.Data.SqlClient
Namespace DAL.Silos.TaxEmploymentStockOption_NonUSList
Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property TaxReturnID As Integer?

    ''' <summary>
    ''' A new list is built on every read, so each SqlCommand receives parameter objects that no
    ''' other collection owns.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
                CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
            }
        End Get
    End Property

    ''' <summary>
    ''' Holds the same single parameter as SQLParameters, in a separate list.
    ''' </summary>
    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
        Get
            Dim result As New List(Of SqlParameter)

            result.AddRange(SQLParameters)

            Return result
        End Get
    End Property

    Public Sub New()
        MyBase.New
    End Sub

    Public Sub New(TaxReturnID As Integer?)
        MyBase.New

        Me.TaxReturnID = TaxReturnID

    End Sub
End Class
End Namespace
