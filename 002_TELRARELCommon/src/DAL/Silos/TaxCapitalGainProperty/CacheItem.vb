' Holds one cached TaxCapitalGainProperty result set, keyed by a nullable property ID that becomes
' the only stored-procedure input parameter. ApplyLinq builds a new cache item from this one. It
' copies the cache and query metadata, plus a copy of MasterData that is filtered by client for
' the user when one is given. Every branch assigns a new DataTable, so the cached table is not
' changed by filtering.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Enums
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL

Namespace DAL.Silos.TaxCapitalGainProperty
  Public Class CacheItem
    Inherits Framework.CacheItem


    Public Property TaxCapitalGainPropertyID As Integer?

    ''' <summary>
    ''' Builds a new list on every read, holding one Int input parameter named
    ''' TaxCapitalGainPropertyID that carries the current property value.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Dim _SQLParameters As New List(Of SqlParameter)
        With _SQLParameters
          .Add(ParameterHelper.CreateParameter("TaxCapitalGainPropertyID", SqlDbType.Int, ParameterDirection.Input, TaxCapitalGainPropertyID))
        End With

        Return _SQLParameters
      End Get
    End Property

    ''' <summary>
    ''' Holds the same parameters as SQLParameters but in a separate list, so adding to it leaves
    ''' SQLParameters' own result untouched.
    ''' </summary>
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

    Public Sub New(TaxCapitalGainPropertyID As Integer?)
      Me.TaxCapitalGainPropertyID = TaxCapitalGainPropertyID
    End Sub

    ''' <summary>
    ''' With no WebUID every row is copied unfiltered. Otherwise only rows whose CLIENTID is null or
    ''' among the user's permitted client IDs are kept.
    ''' </summary>
    Public Function ApplyLinq(WebUID As Integer?) As CacheItem

      Dim CI As CacheItem

      ' Do security filtering
      Dim ClientIDList As List(Of Integer?)

      ' Instantiate result cache item
      CI = New CacheItem(TaxCapitalGainPropertyID)
      With CI
        .CacheItemID = Me.CacheItemID
        .CacheExpiryMins = Me.CacheExpiryMins
        .ExpiryDateTime = Me.ExpiryDateTime

        .ProcName = Me.ProcName
        .RootName = Me.RootName
        .RootDisplayName = Me.RootDisplayName
        .IsMaxRows = Me.IsMaxRows

        '' Work out whether any sub-filtering has to be applied
        '' Then apply if necessary
        '' Integer fields

        ClientIDList = New List(Of Integer?)


        If WebUID.HasValue Then
          ' The permitted client IDs are the distinct CLIENTID values in the row-security data for
          ' this WebUID.
          ClientIDList = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)

        End If
        If WebUID.HasValue Then
          ' Filtering required
          Dim qrMasterData As IEnumerable(Of DataRow)

          Try
            ' Example: permitted IDs {5, 7} and rows with CLIENTID 5, 9 and null keep the 5 row
            ' and the null row.
            qrMasterData = From row In Me.MasterData
                             Where If(WebUID Is Nothing,
                                      True,
                                      If(row.Field(Of Integer?)(Fields.CLIENTID) Is Nothing,
                                         True,
                                         ClientIDList.Contains(row.Field(Of Integer?)(Fields.CLIENTID)))
                             )
                             Select row

          Catch ex As Exception
            Throw New Exception("Linq filtering exception for TaxCapitalGainProperty", ex)

          End Try

          ' CopyToDataTable cannot build a table from zero rows, so an empty result gets Clone
          ' instead, which keeps the columns but no rows.
          If Not qrMasterData Is Nothing AndAlso qrMasterData.Count > 0 Then
            ' Copy filtered result to the result cache item
            CI.MasterData = qrMasterData.CopyToDataTable
          Else
            CI.MasterData = Me.MasterData.Clone
          End If
        Else
          ' No filtering required, all data copied
          CI.MasterData = Me.MasterData.Copy
        End If


      End With
      Return CI
    End Function


  End Class
End Namespace
