' Adds a TaxReturnID key to Framework.CacheItem and turns it into the stored procedure's
' parameter. API.Get compares TaxReturnID when searching the cache and reads SQLParameters when
' loading.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.GeneralHelpers
Imports TELRAREL.Common.Helpers.RENNONOR
Imports TELRAREL.Common.DAL.Framework

Namespace DAL.Silos.TaxDividend_NonUSList
Public Class CacheItem
    Inherits Framework.CacheItem

#Region "Properties"
    Public Property TaxReturnID As Integer?
#End Region

#Region "Properties - non serialized"
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            ' Rebuilt on every read, calling CreateParameter again; a Nothing TaxReturnID is
            ' handed to CreateParameter as it is.
            Return New List(Of SqlParameter) From
            {
                ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
            }
        End Get
    End Property
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim linqParameterList As New List(Of SqlParameter)
            ' Holds the same parameters as SQLParameters, in a fresh list of its own.
            linqParameterList.AddRange(SQLParameters)
            Return linqParameterList
        End Get
    End Property
#End Region

#Region "Constructors"
    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(TaxReturnID As Integer?)
        MyBase.New()
        Me.TaxReturnID = TaxReturnID
    End Sub
#End Region

End Class
End Namespace
