' Holds one TaxPropertyImprovement_CodeGen result set, cached per TaxReturnID. ApplyLinq narrows
' it by TaxPropertyID on each request. SQLParameters carries only TaxReturnID to the stored
' procedure. LinqParameters adds TaxPropertyID in front of that. ApplyLinq copies the cache
' metadata into a new item, records the requested TaxPropertyID on it and fills its MasterData
' from matching rows. The cached table is never modified.
Imports TELRAREL.Common.DAL.Silos.RowSecurity
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxPropertyImprovement_CodeGen

    Public Class CacheItem

        Inherits Framework.CacheItem
        ''' <summary>
        ''' The cache key. API.Get matches stored entries on this value alone.
        ''' </summary>
        Public Property TaxReturnID As Integer?
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
                }
            End Get
        End Property
        ''' <summary>
        ''' Set only on the copies ApplyLinq returns; never sent to the database.
        ''' </summary>
        Public Property TaxPropertyID As Integer?
        ''' <summary>
        ''' Always holds two parameters, TaxPropertyID then TaxReturnID, so the test in ApplyLinq is
        ''' always true.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim lp As New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("TaxPropertyID", SqlDbType.Int, ParameterDirection.Input, TaxPropertyID)
                }
                lp.AddRange(SQLParameters)

                Return lp
            End Get
        End Property
        Public Sub New()
            'needed for XML serialization
        End Sub
        Public Sub New(TaxReturnID As Integer?)
            Me.TaxReturnID = TaxReturnID
        End Sub

        ''' <summary>
        ''' Builds a new item rather than filtering in place, so one cached entry can serve
        ''' different TaxPropertyID requests.
        ''' </summary>
        Public Function ApplyLinq(TaxPropertyID As Integer?) As CacheItem

            Dim c As CacheItem = New CacheItem(Me.TaxReturnID) With {
                .CacheItemID = Me.CacheItemID,
                .CacheExpiryMins = Me.CacheExpiryMins,
                .ExpiryDateTime = Me.ExpiryDateTime,
                .ProcName = Me.ProcName,
                .RootName = Me.RootName,
                .RootDisplayName = Me.RootDisplayName,
                .IsMaxRows = Me.IsMaxRows
            }
            c.TaxPropertyID = TaxPropertyID

            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                Dim rowFilterClause As IEnumerable(Of DataRow)

                Try
                    rowFilterClause = (
                        From row As DataRow In Me.MasterData
                        Where _
                            (If(c.TaxPropertyID Is Nothing, True, row.Field(Of Integer?)(Fields.TAXPROPERTYID) = c.TaxPropertyID))
                        Select row
                    )
                Catch ex As Exception
                    Throw New Exception($"Linq filtering exception for TaxPropertyImprovement_CodeGen", ex)
                End Try

                ' CopyToDataTable throws when no rows match, so an empty result instead gets a
                ' schema-only Clone.
                If rowFilterClause IsNot Nothing AndAlso rowFilterClause.Count > 0 Then
                    c.MasterData = rowFilterClause.CopyToDataTable
                Else
                    c.MasterData = Me.MasterData.Clone()
                End If

            Else
                c.MasterData = Me.MasterData.Copy
            End If

            Return c

        End Function
    End Class

End Namespace
