' Holds one cached TaxReturn_FBAR result and adds a TaxReturnID key to the framework cache item.
' The key becomes the single stored-procedure parameter. ApplyLinq builds the per-user view
' returned to callers: a new item with the same metadata whose MasterData keeps only rows the
' user's row-security client IDs allow.
Imports System.Data.DataTableExtensions
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.RENNONOR

Namespace DAL.Silos.TaxReturn_FBAR
    Public Class CacheItem
        Inherits Framework.CacheItem

        ''' <summary>
        ''' Key that API.Get matches against when searching the cache.
        ''' </summary>
        Property TaxReturnID As Integer?

        ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                ' A new list and parameter are built on each read, because a SqlParameter can
                ' belong to only one command's parameter collection at a time.
                Return New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
                }
            End Get
        End Property

        ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                ' Holds the same parameters as SQLParameters, in a separate list.
                Dim result As New List(Of SqlParameter)
                result.AddRange(SQLParameters)
                Return result
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(ByVal TaxReturnID As Integer?)
            Me.TaxReturnID = TaxReturnID
        End Sub

        Function ApplyLinq(ByVal WebUID As Integer?) As CacheItem

            '-----------------------------------------------------------------------
            'Application specific Row Security Linq filtering
            'Note that Linq is in-memory querying of the in-memory cache data NOT db querying
            'User Data Linq filtering throws excpn (access denied) if called from web-app with userdata undetermined
            '-----------------------------------------------------------------------

            Dim result As New CacheItem(TaxReturnID)
            ' Identity and display metadata are copied across; QueryTimeout, MaxRows and
            ' Parameters are not.
            result.CacheItemID = Me.CacheItemID
            result.CacheExpiryMins = Me.CacheExpiryMins
            result.ExpiryDateTime = Me.ExpiryDateTime
            result.ProcName = Me.ProcName
            result.RootName = Me.RootName
            result.RootDisplayName = Me.RootDisplayName
            result.IsMaxRows = Me.IsMaxRows

            Dim rowSecurityClientIDs As New List(Of Integer?)
            ' Allowed client IDs are fetched only when a WebUID is given.
            If WebUID IsNot Nothing Then rowSecurityClientIDs = GeneralHelpers.DistinctValues(Of Integer?)(DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)

            If WebUID IsNot Nothing Then
                Dim items As IEnumerable(Of DataRow)

                Try
                    ' Rows with a null CLIENTID are kept, and other rows only if their client ID
                    ' is allowed. For example, with allowed IDs {7, 9}, rows with 7 or null stay
                    ' and a row with 8 is dropped.
                    items = From row In MasterData
                            Where (If(WebUID IsNot Nothing,
                                    If(row.Field(Of Integer?)(Fields.CLIENTID) IsNot Nothing,
                                    rowSecurityClientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID)),
                                    True),
                                    True))
                            Select row
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for TaxReturn_FBAR", ex)
                End Try

                If items IsNot Nothing AndAlso items.Count > 0 Then
                    ' CopyToDataTable throws on an empty sequence, so the Else branch uses Clone
                    ' to return the schema with no rows.
                    result.MasterData = items.CopyToDataTable()
                Else
                    result.MasterData = MasterData.Clone
                End If

            Else
                ' Without a WebUID the whole table is copied, so changes made by the caller do not
                ' reach the cached data.
                result.MasterData = MasterData.Copy
            End If

            Return result

        End Function

    End Class
End Namespace
