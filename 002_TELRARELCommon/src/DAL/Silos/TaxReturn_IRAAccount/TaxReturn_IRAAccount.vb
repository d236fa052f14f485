' Holds one cached result set for a tax-return query keyed by TaxReturnID and builds the
' stored-procedure parameters from that key. ApplyLinq gives each caller a new item that carries
' the cache metadata and a copy of the rows. When a web user ID is given, the copy keeps only rows
' whose CLIENTID is null or is among the client IDs that the user's row security returns. The
' cached MasterData itself is never changed. Fields supplies the column names used to read rows.
Imports Microsoft.Data

Namespace DAL.Silos.TaxReturn_IRAAccount
  Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property TaxReturnID As Integer?

    ''' <summary>
    ''' Rebuilt from the current TaxReturnID on every read, so changing TaxReturnID after
    ''' construction changes the parameters produced afterwards.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim returnValue As New List(Of SqlClient.SqlParameter) From {
          DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
        }

        Return returnValue
      End Get
    End Property

    ''' <summary>
    ''' Returns a new list holding the same parameters as SQLParameters; adding to it does not alter
    ''' SQLParameters.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim returnValue As New List(Of SqlClient.SqlParameter)

        returnValue.AddRange(SQLParameters)

        Return returnValue
      End Get
    End Property


    Public Sub New()

      ' Do nothing

    End Sub

    Public Sub New(TaxReturnID As Integer?)

      Me.TaxReturnID = TaxReturnID

    End Sub

    ''' <summary>
    ''' Builds a new CacheItem with the same key and metadata, so the caller can hold or change the
    ''' result without touching the cached MasterData.
    ''' </summary>
    Public Function ApplyLinq(WebUID As Integer?) As CacheItem

      Dim returnValue As New CacheItem(Me.TaxReturnID) With {
        .CacheItemID = Me.CacheItemID,
        .CacheExpiryMins = Me.CacheExpiryMins,
        .ExpiryDateTime = Me.ExpiryDateTime,
        .ProcName = Me.ProcName,
        .RootName = Me.RootName,
        .RootDisplayName = Me.RootDisplayName,
        .IsMaxRows = Me.IsMaxRows
      }

      Dim filteredClientIDs As New List(Of Integer?)

      ' Row security is queried with no client ID, and the distinct CLIENTID values it returns
      ' form the allow-list for the filter below.
      If WebUID.HasValue Then

        filteredClientIDs = Helpers.GeneralHelpers.DistinctValues(Of Integer?)(Helpers.RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)

      End If

      If WebUID.HasValue Then

        Dim returnedData As IEnumerable(Of DataRow)

        Try

          ' Rows with a null CLIENTID always pass. For example, with allowed IDs {5, 7} and rows
          ' whose CLIENTID is 5, 9 and null, the rows with 5 and null are kept.
          returnedData =
            (From row In Me.MasterData.AsEnumerable()
            Where (WebUID.HasValue = False OrElse row.Field(Of Integer?)(Fields.CLIENTID) Is Nothing OrElse filteredClientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID)))
            Select row)

        Catch ex As Exception

          Throw New Exception("Linq filtering exception for TaxReturn_IRAAccount", ex)

        End Try

        ' CopyToDataTable cannot build a table from an empty sequence, so an empty result uses
        ' Clone, which keeps the column schema with no rows.
        If returnedData IsNot Nothing AndAlso returnedData.Count > 0 Then
          returnValue.MasterData = returnedData.CopyToDataTable
        Else
          returnValue.MasterData = Me.MasterData.Clone
        End If

      Else

        ' Without a WebUID no filter applies, and Copy returns every row in a separate table.
        returnValue.MasterData = MasterData.Copy()

      End If

      Return returnValue

    End Function

  End Class

  ''' <summary>
  ''' Column names of the result set, used with Field(Of T) to read values by name.
  ''' </summary>
  Public Module Fields
    Public CLIENTID As String = "CLIENTID"
    Public IRAACCOUNTYNANSWERID As String = "IRAACCOUNTYNANSWERID"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public TAXYEAR As String = "TAXYEAR"
    Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
    Public IRADATAYNANSWERID As String = "IRADATAYNANSWERID"
    Public HASTAXIRACONTRIBUTION As String = "HASTAXIRACONTRIBUTION"
    Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
    Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
    Public WINSCREENID As String = "WINSCREENID"
    Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
    Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"
  End Module

End Namespace
