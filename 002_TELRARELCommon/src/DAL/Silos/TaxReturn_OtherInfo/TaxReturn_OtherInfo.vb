' Narrows a cached tax-return "other info" result set to the rows a given web user may see.
' CacheItem holds the TaxReturnID key, which becomes the only stored-procedure parameter.
' ApplyLinq returns a separate copy whose rows are limited to the client IDs that row security
' grants the user. Fields names the result-set columns, including CLIENTID, which drives that
' filter.
Imports Microsoft.Data
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.TaxReturn_OtherInfo
    Public Class CacheItem
        Inherits TELRAREL.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' TaxReturnID is the key that cached entries are matched on, and it is the only value sent
        ''' to the stored procedure.
        ''' </summary>
        Public Property TaxReturnID As Integer?

        ''' <summary>
        ''' A new list and parameter are built on every read, because an ADO.NET SqlParameter cannot
        ''' belong to more than one command's parameter collection.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Return New List(Of SqlClient.SqlParameter) From {
                    ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
                }
            End Get
        End Property

        ''' <summary>
        ''' Assigning to the property name inside its own getter sets the implicit return value, so
        ''' callers get a fresh list holding the same parameters as SQLParameters.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                LinqParameters = New List(Of SqlClient.SqlParameter)
                LinqParameters.AddRange(SQLParameters)
            End Get
        End Property

        Public Sub New()

        End Sub

        Public Sub New(TaxReturnID As Integer?)
            Me.TaxReturnID = TaxReturnID
        End Sub

        ''' <summary>
        ''' The cached item is never altered here; the caller gets a new CacheItem with the same
        ''' metadata. With a WebUID, rows are kept when CLIENTID is null or belongs to the user: if
        ''' the user is granted clients 5 and 7, rows with CLIENTID 5, 9 and null leave 5 and null.
        ''' </summary>
        Public Function ApplyLinq(WebUID As Integer?) As CacheItem
            Dim cloneCacheItem As CacheItem

            Dim CurrentUserClientIDs As List(Of Integer?)

            cloneCacheItem = New CacheItem(TaxReturnID)
            cloneCacheItem.CacheItemID = CacheItemID
            cloneCacheItem.CacheExpiryMins = CacheExpiryMins
            cloneCacheItem.ExpiryDateTime = ExpiryDateTime
            cloneCacheItem.ProcName = ProcName
            cloneCacheItem.RootName = RootName
            cloneCacheItem.RootDisplayName = RootDisplayName
            cloneCacheItem.IsMaxRows = IsMaxRows

            ' Starts empty so the list is never Nothing.
            CurrentUserClientIDs = New List(Of Integer?)
            If WebUID.HasValue Then
                CurrentUserClientIDs = GeneralHelpers.DistinctValues(Of Integer?)(
                    RENNONOR.DataLayer.RowSecurity.Get(
                        Nothing, WebUID, False, True
                    ).Data, TELRAREL.Common.DAL.Silos.RowSecurity.Fields.CLIENTID)
            End If

            If WebUID.HasValue Then
                Dim rows As IEnumerable(Of DataRow)
                Try
                    rows = From row As DataRow In MasterData
                           Where (
                                            Not WebUID.HasValue OrElse
                                            Not row.Field(Of Integer?)(Fields.CLIENTID).HasValue OrElse
                                            CurrentUserClientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID))
                                        )
                           Select row
                Catch ex As Exception
                    ' pass this Exception back so it reaches the top level error handler and is available in the UI
                    ' because we would normally want LINQ expection handled at the top level because at the low level 
                    ' we don't know where the the cache data is going to be used
                    Throw New Exception("Linq filtering exception for TaxReturn_OtherInfo", ex)
                End Try

                ' CopyToDataTable throws on an empty sequence, so when no row passes, Clone
                ' supplies a table with the same columns and no rows.
                If Not rows Is Nothing AndAlso rows.Count > 0 Then
                    cloneCacheItem.MasterData = rows.CopyToDataTable
                Else
                    cloneCacheItem.MasterData = MasterData.Clone
                End If
            Else
                ' Without a WebUID no filter applies, and Copy duplicates both schema and data so
                ' the caller cannot change the cached table.
                cloneCacheItem.MasterData = MasterData.Copy
            End If

            Return cloneCacheItem
        End Function
    End Class
    Public Module Fields
        Public CLIENTID As String = "CLIENTID"
        Public OTHERINFOTEXT As String = "OTHERINFOTEXT"
        Public OTHERINFOYNANSWERID As String = "OTHERINFOYNANSWERID"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public TAXYEAR As String = "TAXYEAR"
        Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
        Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
        Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
        Public OTHERFILEYNANSWERID As String = "OTHERFILEYNANSWERID"
        Public HASTAXRETURNFILE_OTHERINFO As String = "HASTAXRETURNFILE_OTHERINFO"
        Public VERSIONNO As String = "VERSIONNO"
        Public WINSCREENID As String = "WINSCREENID"
        Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
        Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"
    End Module
End Namespace
