' Extends the framework cache entry with the TaxReturnID filter. Each read of SQLParameters calls
' CreateParameter again and returns a new list holding one input Int parameter named TaxReturnID,
' with Nothing passed as it stands. LinqParameters copies that list into another new list. The
' parameterless constructor leaves TaxReturnID Nothing.
Imports Microsoft.Data.SqlClient

Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.TaxSelfEmployment_USList

   Public Class CacheItem
      Inherits TELRAREL.Common.DAL.Framework.CacheItem

      Public Property TaxReturnID As Integer?

      Public ReadOnly Property SQLParameters As List(Of SqlParameter)
         Get
            Return New List(Of SqlParameter) From {ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)}
         End Get
      End Property

      Public ReadOnly Property LinqParameters As List(Of SqlParameter)
         Get
            Dim parameters As New List(Of SqlParameter)
            parameters.AddRange(SQLParameters)
            Return parameters
         End Get
      End Property

#Region " Constructors "

      Public Sub New()
      End Sub

      Public Sub New(ByVal TaxReturnID As Integer?)
         Me.TaxReturnID = TaxReturnID
      End Sub

#End Region

   End Class

End Namespace
