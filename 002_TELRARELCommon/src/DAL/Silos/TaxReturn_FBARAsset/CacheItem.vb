' Holds one cached TaxReturn_FBARAsset result, keyed by TaxReturnID on top of the framework cache
' item. SQLParameters turns the key into the procedure's only input parameter. ApplyLinq returns a
' new item with the same metadata. For a known WebUID, its MasterData is limited to rows whose
' client ID the user may see. With no WebUID it gets a full copy of the table.
Imports System.Collections.Concurrent
Imports System.Data.DataTableExtensions
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.RENNONOR

Namespace DAL.Silos.TaxReturn_FBARAsset
    Public Class CacheItem
        Inherits Framework.CacheItem

        ''' <summary>
        ''' Identifies which tax return this cached result belongs to and is sent as the TaxReturnID
        ''' parameter.
        ''' </summary>
        Property TaxReturnID As Integer?

        ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                ' A new list and parameter object are built per read, because a SqlParameter
                ' already attached to one command cannot be added to another.
                Return New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
                }
            End Get
        End Property

        ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                ' Currently copies SQLParameters into a new list without adding any parameters.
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
            ' Cache identity, expiry and display fields are carried over; the query settings stay
            ' on the cached item only.
            result.CacheItemID = CacheItemID
            result.CacheExpiryMins = CacheExpiryMins
            result.ExpiryDateTime = ExpiryDateTime
            result.ProcName = ProcName
            result.RootName = RootName
            result.RootDisplayName = RootDisplayName
            result.IsMaxRows = IsMaxRows

            Dim rowSecurityClientIDs As New List(Of Integer?)
            ' The allowed client IDs are looked up only when the caller supplied a WebUID.
            If WebUID IsNot Nothing Then rowSecurityClientIDs = GeneralHelpers.DistinctValues(Of Integer?)(DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)

            If WebUID IsNot Nothing Then
                Dim items As IEnumerable(Of DataRow)

                Try
                    ' Keeps null-client rows and rows whose CLIENTID is in the allowed list. For
                    ' example, allowed {3} keeps rows with 3 or null and drops a row with 5.
                    items = From row In MasterData
                            Where (If(WebUID IsNot Nothing,
                                    If(row.Field(Of Integer?)(Fields.CLIENTID) IsNot Nothing,
                                    rowSecurityClientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID)),
                                    True),
                                    True))
                            Select row
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for TaxReturn_FBARAsset", ex)
                End Try

                If items IsNot Nothing AndAlso items.Count > 0 Then
                    ' An empty selection cannot go through CopyToDataTable, which throws on no
                    ' rows, so Clone supplies the column layout without data.
                    result.MasterData = items.CopyToDataTable()
                Else
                    result.MasterData = MasterData.Clone
                End If

            Else
                ' A full copy keeps the cached table separate from whatever the caller does with
                ' the result.
                result.MasterData = MasterData.Copy
            End If

            Return result

        End Function


    End Class
End Namespace
