Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxEmploymentStockOption_NonUSSimpleList

    ''' <summary>
    ''' A cached list of stock-option rows keyed by TaxReturnID that can return a copy filtered to
    ''' the clients a user may see.
    ''' </summary>
    Public Class CacheItem
        Inherits DAL.Framework.CacheItem


#Region " Inputs "

        Public Property TaxReturnID As Integer?

#End Region '


#Region " Standard "

        ''' <summary>
        ''' Builds a new list on each call, so callers can change it without affecting later calls.
        ''' </summary>
        Public ReadOnly Property SQLParameters As Collections.Generic.List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                    Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
                }
            End Get
        End Property

        ''' <summary>
        ''' Returns a new list holding the same parameters as SQLParameters.
        ''' </summary>
        Public ReadOnly Property LinqParameters As Collections.Generic.List(Of SqlParameter)
            Get
                Dim Result As New List(Of SqlParameter)
                Result.AddRange(Me.SQLParameters)

                Return Result
            End Get
        End Property


        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(TaxReturnID As Integer?)
            Me.New()

            Me.TaxReturnID = TaxReturnID
        End Sub


        ''' <summary>
        ''' Returns a new CacheItem with the same cache metadata; MasterData is filtered by row
        ''' security when a WebUID is given, otherwise fully copied.
        ''' </summary>
        Function ApplyLinq(WebUID As Integer?) As CacheItem
            Dim Result As New CacheItem(TaxReturnID) With {
                .CacheItemID = Me.CacheItemID,
                .CacheExpiryMins = Me.CacheExpiryMins,
                .ExpiryDateTime = Me.ExpiryDateTime,
                .ProcName = Me.ProcName,
                .RootName = Me.RootName,
                .RootDisplayName = Me.RootDisplayName,
                .IsMaxRows = Me.IsMaxRows
            }

            'row security filtering
            Dim RSClientIDs As New List(Of Integer?)
            If WebUID.HasValue Then
                ' The client IDs this user may see.
                RSClientIDs = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, Silos.RowSecurity.Fields.CLIENTID)
            End If

            If WebUID.HasValue Then
                Dim spc As IEnumerable(Of DataRow)
                Try
                    ' A row with no CLIENTID is always kept; any other row is kept only if its
                    ' client is in the user's list.
                    spc = From row In Me.MasterData
                        Where
                            If(
                                If(WebUID.HasValue,
                                    (If(row.Field(Of Integer?)(Fields.CLIENTID).HasValue, RSClientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True)),
                                    True),
                                True, False)
                        Select row

                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for TaxEmploymentStockOption_NonUSSimpleList", ex)

                End Try

                ' CopyToDataTable throws on an empty sequence, so when no row matches, Clone gives
                ' the same columns with no rows.
                If spc IsNot Nothing AndAlso spc.Count > 0 Then
                    Result.MasterData = spc.CopyToDataTable

                Else
                    Result.MasterData = Me.MasterData.Clone

                End If

            Else
                ' Copy keeps both the schema and all rows, so the cached table is not shared with
                ' the result.
                Result.MasterData = Me.MasterData.Copy

            End If


            Return Result
        End Function

#End Region '

    End Class

    ''' <summary>
    ''' Column names used to read rows from this list.
    ''' </summary>
    Public Module Fields
        Public CLIENTID As String = "CLIENTID"
        Public TAXEMPLOYMENTSTOCKOPTIONFULLNAME As String = "TAXEMPLOYMENTSTOCKOPTIONFULLNAME"
        Public TAXEMPLOYMENTSTOCKOPTIONID As String = "TAXEMPLOYMENTSTOCKOPTIONID"
        Public TAXRETURNID As String = "TAXRETURNID"
    End Module

End Namespace
