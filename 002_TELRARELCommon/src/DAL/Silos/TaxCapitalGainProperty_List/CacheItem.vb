' Holds one cached result of usp_GetTaxCapitalGainProperty_List, keyed by a nullable tax return ID
' that API.Get sends as the only stored-procedure parameter. The class is declared Partial, so
' other declarations of it in this namespace and assembly merge into it. Both parameter properties
' build fresh lists on every read.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Enums
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL

Namespace DAL.Silos.TaxCapitalGainProperty_List
  Partial Public Class CacheItem
    Inherits Framework.CacheItem


    ''' <summary>
    ''' API.Get reuses a cached item only when GeneralHelpers.ExactMatch finds that this value
    ''' matches the requested ID.
    ''' </summary>
    Public Property TaxReturnID As Integer?

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Dim _SQLParameters As New List(Of SqlParameter)
        With _SQLParameters
          .Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
        End With

        Return _SQLParameters
      End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim _LinqParameters As New List(Of SqlParameter)
        _LinqParameters.AddRange(SQLParameters)

        Return _LinqParameters
      End Get
    End Property



    Public Sub New()
      MyBase.New()
    End Sub

    Public Sub New(TaxReturnID As Integer?)
      Me.TaxReturnID = TaxReturnID
    End Sub


  End Class
End Namespace
