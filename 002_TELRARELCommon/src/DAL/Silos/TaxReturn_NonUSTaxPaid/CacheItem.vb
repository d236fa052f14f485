Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Helpers.ParameterHelper
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxReturn_NonUSTaxPaid

  ''' <summary>
  ''' CacheItem V for TaxReturn_NonUSTaxPaid
  ''' </summary>
  ''' <remarks>N.B. This portion of the CacheItem does not normally require any modification</remarks>
  Public Class CacheItem
    Inherits Framework.CacheItem

    ''' <summary>
    ''' Nullable so a CacheItem can be created without a tax return. This value is the only
    ''' parameter sent to the procedure and the only key used for cache matching.
    ''' </summary>
    Public Property TaxReturnID As Integer?

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        ' A new list and new SqlParameter objects are built on every read, so each command gets
        ' parameters that belong to no other collection.
        Return New List(Of SqlParameter) From {
          CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
          }
      End Get
    End Property

    ''' <summary>
    ''' LinqParameters is the same as SQLParameters but is converted to a LINQable List(Of )
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        ' Returns a separate list, so callers can change it without affecting SQLParameters.
        Dim ParameterList As New List(Of SqlParameter)

        ParameterList.AddRange(SQLParameters)

        Return ParameterList
      End Get
    End Property

    Public Sub New()
      ' parameterless constructor required for deserialization by Hangfire.
      '
      ' otherwise we get
      ' [System.InvalidOperationException: Please provide default constructor to invoke job activator or register instance of JobActivator]
    End Sub

    Public Sub New(ByVal TaxReturnID As Integer?)
      Me.TaxReturnID = TaxReturnID
    End Sub

    ''' <summary>
    ''' Returns a filtered subset of MasterData based on the WebUID passed into RENNONOR.DataLayer.TaxReturn_NonUSTaxPaid.Get()
    ''' </summary>
    Public Function ApplyLinq(ByVal WebUID As Integer?) As CacheItem
      ' Copies the metadata into a new item so the cached instance and its MasterData are never
      ' handed out or changed by filtering.
      Dim clone As New CacheItem(TaxReturnID)
      clone.CacheItemID = CacheItemID
      clone.CacheExpiryMins = CacheExpiryMins
      clone.ExpiryDateTime = ExpiryDateTime
      clone.ProcName = ProcName
      clone.RootName = RootName
      clone.RootDisplayName = RootDisplayName
      clone.IsMaxRows = IsMaxRows

      '
      ' if a WebUID is provided we need to get the UserSiloAreas applicable to current user, now add a variable to contain distinct values for ClientID
      '
      Dim ClientIDs As New List(Of Integer?)

      If WebUID.HasValue Then
        ClientIDs = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)
      End If

      '
      ' apply filtering, if webuid is provided
      '
      If WebUID.HasValue Then
        Dim FilteredData As IEnumerable(Of DataRow)

        ' Rows with a null CLIENTID are kept for every user. Other rows are kept only if their
        ' client is in ClientIDs.
        Try
          '
          ' add the LINQ statement below AFTER the WebUID validation except for lookups where no UserSilo filtering logic is applied
          '
          FilteredData = (From row In MasterData
                          Where If(WebUID.HasValue AndAlso row.Field(Of Integer?)(Fields.CLIENTID).HasValue, ClientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True)
                          Select row)
        Catch ex As Exception
          Throw New Exception("Linq filtering exception for TaxReturn_NonUSTaxPaid", ex)
        End Try

        ' set collection to an empty copy of the structure if no rows
        If FilteredData IsNot Nothing AndAlso FilteredData.Count > 0 Then
          ' CopyToDataTable throws on an empty sequence, so the count check must come first.
          clone.MasterData = FilteredData.CopyToDataTable
        Else
          ' Clone copies only the schema, so a user with no visible rows gets the same columns and
          ' zero rows.
          clone.MasterData = MasterData.Clone
        End If

      Else
        '
        ' set collection as is if no filtering applied
        '
        clone.MasterData = MasterData.Copy
      End If

      Return clone
    End Function

  End Class

End Namespace
