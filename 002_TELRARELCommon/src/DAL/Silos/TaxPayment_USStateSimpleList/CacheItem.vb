' Holds one cached result of the stored procedure, keyed by the nullable TaxReturnID and built on
' the shared framework cache item. SQLParameters builds the procedure's parameters afresh on each
' read, so each command gets its own parameter objects. ApplyLinq never hands out the cached item
' itself: it returns a new item with the same metadata and a copy of the master table. When a
' WebUID is given, that copy keeps only rows with a null CLIENTID or a CLIENTID found in the
' user's row-security list.
Imports Microsoft.Data.SqlClient
Imports System.Linq
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxPayment_USStateSimpleList

    Public Class CacheItem
        Inherits DAL.Framework.CacheItem

#Region "Declarations"


#End Region

#Region "Properties"

        ''' <summary>
        ''' Null stands for no TaxReturnID; it is sent to the procedure as it is and compared
        ''' exactly when cached items are matched.
        ''' </summary>
        Public Property TaxReturnID As Integer?

        ''' <summary>
        ''' Each read creates new SqlParameter objects, since a SqlParameter can belong to only one
        ''' command's parameter collection at a time.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
                    }
            End Get
        End Property

        ''' <summary>
        ''' Holds the same parameters as SQLParameters, copied into a separate list.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim result As New List(Of SqlParameter)
                result.AddRange(SQLParameters)
                Return result
            End Get
        End Property

#End Region

#Region "Constructor"

        Public Sub New()
            'Constructor
        End Sub

        Public Sub New(TaxReturnID As Integer?)
            'Constructor
            Me.TaxReturnID = TaxReturnID
        End Sub

#End Region

#Region "Public methods"


        Public Function ApplyLinq(WebUID As Integer?) As CacheItem

            ' A new item is built so callers never receive, or change, the cached instance's
            ' table.
            Dim result As New CacheItem(TaxReturnID)

            'Set result to this CacheItem's values
            result.CacheItemID = CacheItemID
            result.CacheExpiryMins = CacheExpiryMins
            result.ExpiryDateTime = ExpiryDateTime
            result.ProcName = ProcName
            result.RootName = RootName
            result.RootDisplayName = RootDisplayName
            result.IsMaxRows = IsMaxRows

            'Row Security: Get the ids of the allowed rows (if required).
            Dim clientIDList As New List(Of Integer?)
            If WebUID.HasValue Then
                ' The allowed client IDs come from this user's row-security data, with duplicates
                ' removed.
                clientIDList = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)
            End If

            'Apply the linq expression to the child data.
            If WebUID.HasValue Then
                'When getting the child data, make sure only data that the user is allowed to see is listed.
                Dim query As IEnumerable(Of DataRow)
                Try
                    ' For example, with allowed IDs {5, 7}, rows with CLIENTID 5, 9 and null leave
                    ' rows 5 and null. The query is deferred, so this Try covers only building it,
                    ' and evaluation happens at Count and CopyToDataTable.
                    query = From row As DataRow In MasterData
                            Where (
                                If(WebUID.HasValue,
                                    If(row.Field(Of Integer?)(Fields.CLIENTID).HasValue,
                                        clientIDList.Contains(row.Field(Of Integer?)(Fields.CLIENTID)),
                                        True),
                                    True)
                                    )
                            Select row
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for TaxPayment_USStateSimpleList", ex)
                End Try

                If query IsNot Nothing AndAlso query.Count > 0 Then
                    result.MasterData = query.CopyToDataTable
                Else
                    ' CopyToDataTable throws on an empty sequence, so an empty result uses Clone,
                    ' which keeps the columns but no rows.
                    result.MasterData = MasterData.Clone
                End If
            Else
                'No need to filter the data any further, so just make a complete copy for it.
                result.MasterData = MasterData.Copy
            End If

            Return result
        End Function

#End Region

    End Class

End Namespace
