' Holds a cached result table for US partnership tax returns, keyed by an optional TaxReturnID,
' and produces per-user copies of it. The ID is exposed as an int SQL parameter list for the data
' layer. ApplyLinq builds a fresh CacheItem, copies the base cache metadata onto it, and fills its
' MasterData with either a full copy or only the rows whose client the given web user may see,
' matching columns by the names in Fields.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers.RENNONOR.DataLayer
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_USPartnership
  Public Class CacheItem
    Inherits Framework.CacheItem

#Region " Class Specific "

    Private _TaxReturnID As Integer?
    ''' <summary>
    ''' [int]
    ''' </summary>
    ''' <value>System.Nullable(Of Integer)</value>
    ''' <returns>System.Nullable(Of Integer)</returns>
    ''' <remarks>sql type: [int]</remarks>
    Public Property TaxReturnID() As Integer?
      Get
        Return _TaxReturnID
      End Get
      Set(value As Integer?)
        _TaxReturnID = value
      End Set
    End Property

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        ' A new list is built on every Get, so callers can change it without affecting later
        ' calls.
        Return New List(Of SqlParameter) From {
          ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
        }
      End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim params As New List(Of SqlParameter)
        ' Holds the same parameters as SQLParameters, in a separate list instance.
        params.AddRange(Me.SQLParameters)
        Return params
      End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(TaxReturnID As Integer?)
      Me.TaxReturnID = TaxReturnID
    End Sub

    Public Function ApplyLinq(WebUID As Integer?) As CacheItem
      ' Only TaxReturnID passes through the constructor; the inherited cache settings must be
      ' copied one by one below, or the result would lose its expiry and procedure details.
      Dim cacheItem As New CacheItem(Me.TaxReturnID)

      'the auto-generated properties
      cacheItem.CacheItemID = Me.CacheItemID
      cacheItem.CacheExpiryMins = Me.CacheExpiryMins
      cacheItem.ExpiryDateTime = Me.ExpiryDateTime
      cacheItem.ProcName = Me.ProcName
      cacheItem.RootName = Me.RootName
      cacheItem.RootDisplayName = Me.RootDisplayName
      cacheItem.IsMaxRows = Me.IsMaxRows

      'here, if there is a logged in user, remove any rows the user does not have permission to see

      Dim userClientIDs As New List(Of Integer?)
      ' The distinct CLIENTID values of the table returned for this WebUID become the set of
      ' clients the user may see.
      If WebUID IsNot Nothing Then
        Dim WebUsers_ClientToken As DataTable = Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data
        userClientIDs = GeneralHelpers.DistinctValues(Of Integer?)(WebUsers_ClientToken, RowSecurity.Fields.CLIENTID)
      End If

      ' Copy duplicates both schema and rows, so changes to the returned table never reach the
      ' cached MasterData.
      If WebUID Is Nothing Then
        'no logged in user, return everything
        cacheItem.MasterData = Me.MasterData.Copy()
      Else
        'user is logged in, they only have visibility of their clients' rows
        Dim query As IEnumerable(Of DataRow)
        Try
          ' Rows with a null CLIENTID are always kept. For example, with allowed clients {5, 7},
          ' rows with CLIENTID 5, 9 and null leave 5 and null.
          query = (
            From row In Me.MasterData
            Where If(
              (WebUID Is Nothing) OrElse (row.Field(Of Integer?)(Fields.CLIENTID) Is Nothing),
              True,
              userClientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID))
              )
            Select row
            )
        Catch ex As Exception
          'for some reason if we get an exception - Bkn-64417, put the linq button in and the page wont load at all.
          Throw New Exception("Linq filtering exception for TaxReturn_USPartnership", ex)
        End Try

        ' CopyToDataTable throws on an empty sequence, so when no row matches, Clone gives an
        ' empty table that keeps the same columns.
        If query IsNot Nothing AndAlso query.Count > 0 Then
          cacheItem.MasterData = query.CopyToDataTable
        Else
          cacheItem.MasterData = Me.MasterData.Clone
        End If
      End If

      Return cacheItem
    End Function

#End Region 'class specific

  End Class

  ''' <summary>
  ''' Column names used to read MasterData rows; the filter in ApplyLinq depends on CLIENTID.
  ''' </summary>
  Public Module Fields
    Public CLIENTID As String = "CLIENTID"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public USPARTNERSHIPYNANSWERID As String = "USPARTNERSHIPYNANSWERID"
    Public HASTAXRETURNFILE_USPARTNERSHIP As String = "HASTAXRETURNFILE_USPARTNERSHIP"
    Public TAXYEAR As String = "TAXYEAR"
    Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
    Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
    Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
    Public WINSCREENID As String = "WINSCREENID"
    Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
    Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"
    Public USPARTNERSHIPSCHEDULEK1AVAILABILITYTYPEID As String = "USPARTNERSHIPSCHEDULEK1AVAILABILITYTYPEID"
    Public VERSIONNO As String = "VERSIONNO"
  End Module
End Namespace
