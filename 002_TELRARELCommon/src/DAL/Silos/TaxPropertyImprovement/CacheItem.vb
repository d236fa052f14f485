' Holds one cached TaxPropertyImprovement result set, keyed by TaxPropertyImprovementID. It also
' narrows that result to the clients a web user may see. SQLParameters turns the key into the
' stored-procedure input. ApplyLinq copies the cache metadata into a new item and fills its
' MasterData from a filtered copy, leaving this instance's table untouched. The filter asks
' RowSecurity for the user's permitted CLIENTID values. A row passes if its CLIENTID is null or in
' that set.
Imports TELRAREL.Common.DAL.Silos.RowSecurity
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxPropertyImprovement

    Public Class CacheItem

        Inherits Framework.CacheItem
        ''' <summary>
        ''' The only key of this cache entry, and the sole value sent to the stored procedure.
        ''' </summary>
        Public Property TaxPropertyImprovementID As Integer?
        ''' <summary>
        ''' A new list is built on each read, so every caller gets its own SqlParameter objects.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("TaxPropertyImprovementID", SqlDbType.Int, ParameterDirection.Input, TaxPropertyImprovementID)
                }
            End Get
        End Property
        ''' <summary>
        ''' Adds nothing beyond SQLParameters; the client filter in ApplyLinq comes from the WebUID
        ''' argument, not from these parameters.
        ''' </summary>
        Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
            Get
                Dim lp As New List(Of SqlParameter)
                lp.AddRange(SQLParameters)

                Return lp
            End Get
        End Property
        Public Sub New()
            'needed for XML serialization
        End Sub
        Public Sub New(TaxPropertyImprovementID As Integer?)
            Me.TaxPropertyImprovementID = TaxPropertyImprovementID
        End Sub

        ''' <summary>
        ''' Returns a new CacheItem whose MasterData is a separate table. Callers may change the
        ''' result without touching the cached rows.
        ''' </summary>
        Public Function ApplyLinq(WebUID As Integer?) As CacheItem

            Dim c As CacheItem = New CacheItem(Me.TaxPropertyImprovementID) With {
                .CacheItemID = Me.CacheItemID,
                .CacheExpiryMins = Me.CacheExpiryMins,
                .ExpiryDateTime = Me.ExpiryDateTime,
                .ProcName = Me.ProcName,
                .RootName = Me.RootName,
                .RootDisplayName = Me.RootDisplayName,
                .IsMaxRows = Me.IsMaxRows
            }

            Dim clientIDs As List(Of Integer?) = New List(Of Integer?)
            If WebUID.HasValue Then
                ' The list of permitted CLIENTID values comes from the RowSecurity silo for this
                ' WebUID, reduced to distinct values.
                clientIDs = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)
            End If

            If WebUID.HasValue Then
                Dim rowFilterClause As IEnumerable(Of DataRow)

                Try
                    ' Rows with a null CLIENTID are kept for every user. For example, if clientIDs
                    ' is {3, 5}, rows with CLIENTID 3, 5 or null stay and a row with 8 is dropped.
                    rowFilterClause = (
                        From row As DataRow In Me.MasterData
                        Where If(WebUID.HasValue AndAlso row.Field(Of Integer?)(Fields.CLIENTID).HasValue, clientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True)
                        Select row
                    )
                Catch ex As Exception
                    Throw New Exception($"Linq filtering exception for TaxPropertyImprovement", ex)
                End Try

                ' CopyToDataTable throws on an empty sequence, so the row count is checked first.
                If rowFilterClause IsNot Nothing AndAlso rowFilterClause.Count > 0 Then
                    c.MasterData = rowFilterClause.CopyToDataTable
                Else
                    ' Clone copies the schema without rows, so a user with no permitted rows gets
                    ' an empty table with the right columns.
                    c.MasterData = Me.MasterData.Clone()
                End If

            Else
                ' With no WebUID, no security filter is applied and every cached row is copied.
                c.MasterData = Me.MasterData.Copy
            End If

            Return c

        End Function
    End Class

End Namespace
