' Extends the shared framework cache item with the two nullable keys of an extension-date lookup.
' The API's Get builds one per request, passes SQLParameters to the stored procedure and compares
' both keys to find a cached match.
Imports TELRAREL.Common.DAL.Helpers.ParameterHelper
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.ExtensionType_ExtensionDate

  Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem

    Public Property ExtensionTypeID As Integer?
    Public Property TaxYear As Integer?


    ' Parameters to call the stored procedure
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        ' A new list is built on every read, so it carries the current key values.
        Return New List(Of SqlParameter) From {
          CreateParameter("ExtensionTypeID", SqlDbType.Int, ParameterDirection.Input, Me.ExtensionTypeID),
          CreateParameter("TaxYear", SqlDbType.Int, ParameterDirection.Input, Me.TaxYear)
        }
      End Get
    End Property

    ' Parameters to filter the data linq from the cache
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        ' Copies the same two parameters into a separate list.
        Dim listSqlParameters As New List(Of SqlParameter)
        listSqlParameters.AddRange(Me.SQLParameters)
        Return listSqlParameters
      End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal ExtensionTypeID As Integer?, ByVal TaxYear As Integer?)
      Me.ExtensionTypeID = ExtensionTypeID
      Me.TaxYear = TaxYear
    End Sub


  End Class

End Namespace
