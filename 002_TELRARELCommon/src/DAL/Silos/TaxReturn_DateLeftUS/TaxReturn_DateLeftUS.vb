' Gives tax-return date-left-US data a cache entry keyed by TaxReturnID and narrows cached rows to
' what a web user may see. CacheItem carries the key, builds the stored-procedure parameter from
' it, and in ApplyLinq copies its cache metadata into a new item whose MasterData is filtered
' against the client IDs allowed for the user. Fields holds the column names used to read those
' rows. The cached MasterData is never handed out directly: ApplyLinq always fills the returned
' item from a copy, a clone or a new table built from selected rows.
Imports SqlClient = Microsoft.Data.SqlClient
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxReturn_DateLeftUS
Public Class CacheItem
    Inherits Framework.CacheItem

    ''' <summary>
    ''' Key for the cached data; Nothing is a valid key and is sent to the procedure as-is.
    ''' </summary>
    Public Property TaxReturnID As Integer?

    ''' <summary>
    ''' Builds a new one-item list on each read, so callers can add it to a command without sharing
    ''' parameter objects between commands.
    ''' </summary>
    Overloads ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Return New List(Of SqlClient.SqlParameter) From {
                Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
            }
        End Get
    End Property

    ''' <summary>
    ''' Returns a separate list holding the same parameters as SQLParameters.
    ''' </summary>
    Overloads ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
        Get
            Dim params As New List(Of SqlClient.SqlParameter)
            params.AddRange(SQLParameters)
            Return params
        End Get
    End Property

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(TaxReturnID As Integer?)
        MyBase.New()
        Me.TaxReturnID = TaxReturnID
    End Sub

    ''' <summary>
    ''' Returns a new item rather than changing this one, so the cached MasterData stays unfiltered
    ''' for later callers.
    ''' </summary>
    Public Function ApplyLinq(WebUID As Integer?) As CacheItem

        Dim outItem As New CacheItem(TaxReturnID) With {
            .CacheItemID = CacheItemID,
            .CacheExpiryMins = CacheExpiryMins,
            .ExpiryDateTime = ExpiryDateTime,
            .ProcName = ProcName,
            .RootName = RootName,
            .RootDisplayName = RootDisplayName,
            .IsMaxRows = IsMaxRows
        }

        Dim CLIENTIDS As New List(Of Integer?)
        If WebUID IsNot Nothing Then
            ' The client IDs this user may see, taken from row security and deduplicated.
            CLIENTIDS = GeneralHelpers.DistinctValues(Of Integer?)(Helpers.RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, Silos.RowSecurity.Fields.CLIENTID)
        End If

        If WebUID IsNot Nothing Then
            Dim rows As IEnumerable(Of DataRow)
            Try
                ' A row is kept if its CLIENTID is null or is in CLIENTIDS; for example, with
                ' allowed IDs {4, 9}, rows with CLIENTID 4 and null are kept and a row with 7 is
                ' dropped.
                rows = (From row In MasterData Where If(WebUID Is Nothing, True, If(row.Field(Of Integer?)(Silos.TaxReturn_DateLeftUS.Fields.CLIENTID) IsNot Nothing, CLIENTIDS.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True))
                         Select row)
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for TaxReturn_DateLeftUS", ex)
            End Try
            If rows IsNot Nothing AndAlso rows.Count > 0 Then
                outItem.MasterData = rows.CopyToDataTable
            Else
                ' CopyToDataTable cannot build a table from zero rows, so Clone is used instead to
                ' return an empty table with the same columns.
                outItem.MasterData = MasterData.Clone
            End If
        Else
            ' With no user, the full cached table is returned as an independent copy.
            outItem.MasterData = MasterData.Copy
        End If
        Return outItem
    End Function


End Class

''' <summary>
''' Column names for reading MasterData rows.
''' </summary>
Public Module Fields
    Public CLIENTID As String = "CLIENTID"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public USDEPARTUREDATE As String = "USDEPARTUREDATE"
    Public USRETURNYNANSWERID As String = "USRETURNYNANSWERID"
    Public USDEPARTURETEXT As String = "USDEPARTURETEXT"
    Public USRETURNDATE As String = "USRETURNDATE"
    Public TAXYEAR As String = "TAXYEAR"
    Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
    Public SPOUSEUSDEPARTUREDATE As String = "SPOUSEUSDEPARTUREDATE"
    Public SPOUSEUSRETURNDATE As String = "SPOUSEUSRETURNDATE"
    Public SPOUSEUSRETURNYNANSWERID As String = "SPOUSEUSRETURNYNANSWERID"
    Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
    Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
    Public WINSCREENID As String = "WINSCREENID"
    Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
    Public INCLSPOUSE_ISNO As String = "INCLSPOUSE_ISNO"
    Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"
    Public LIVEDINUSYNANSWERID As String = "LIVEDINUSYNANSWERID"
    Public SPOUSELIVEDINUSYNANSWERID As String = "SPOUSELIVEDINUSYNANSWERID"
    Public ISPROFORMALIVEDINUS As String = "ISPROFORMALIVEDINUS"
    Public ISPROFORMASPOUSELIVEDINUS As String = "ISPROFORMASPOUSELIVEDINUS"
    Public VERSIONNO As String = "VERSIONNO"
End Module

End Namespace
