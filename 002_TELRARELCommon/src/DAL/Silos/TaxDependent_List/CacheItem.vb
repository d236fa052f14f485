' Holds the TaxReturnID key for the TaxDependent_List cache and turns it into the single Int input
' parameter that API.Get sends to usp_GetTaxDependent_List. The shared expiry, data and status
' members come from the inherited framework CacheItem.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Data

Namespace DAL.Silos.TaxDependent_List
Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem

#Region "Properties"
    Public Property TaxReturnID() As System.Nullable(Of Integer)
#End Region

#Region "Derived Properties"
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            ' return a list of SQL Parameters for this Cache Item
            Return New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
            }
        End Get
    End Property

    ''' <summary>
    ''' Builds a new list on each call holding the same parameter as SQLParameters; this silo adds
    ''' no extra filter columns.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            ' returns a list of parameter objects for Linq filtering
            Dim retVal As List(Of SqlParameter) = New List(Of SqlParameter)
            retVal.AddRange(SQLParameters)
            Return retVal
        End Get
    End Property
#End Region

#Region "Constructors"
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal TaxReturnID As System.Nullable(Of Integer))
        Me.TaxReturnID = TaxReturnID
    End Sub
#End Region

End Class
End Namespace
