' Cache entry for the HasTaxReturn lookup, keyed by an optional tax year that API.Get compares
' against cached entries. Each read of SQLParameters builds a new list with a new TaxYear
' parameter. A SqlParameter can belong to only one command's collection, so each caller gets its
' own parameter objects.
Imports TELRAREL.Common.Helpers.Constants.Enums
Imports TELRAREL.Common.DAL.Constants.Enums
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.Constants
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.CCHTaxReturnImportLog_HasTaxReturn

  Public Class CacheItem : Inherits Framework.CacheItem

    Public Property TaxYear As Integer?

    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
      Get
        Dim SQLParams As New List(Of SqlParameter)
        SQLParams.Add(ParameterHelper.CreateParameter("TaxYear", SqlDbType.Int, ParameterDirection.Input, TaxYear))
        Return SQLParams
      End Get
    End Property

    ''' <summary>
    ''' Holds the same parameters as SQLParameters, copied into a new list.
    ''' </summary>
    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
      Get
        Dim LinqParams As New List(Of SqlParameter)
        LinqParams.AddRange(SQLParameters)
        Return LinqParams
      End Get
    End Property

    Public Sub New()

    End Sub

    Public Sub New(ByVal TaxYear As Integer?)
      Me.TaxYear = TaxYear
    End Sub

  End Class

End Namespace
