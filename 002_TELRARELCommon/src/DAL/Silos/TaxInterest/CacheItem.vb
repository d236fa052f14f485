' Holds one cached TaxInterest result, keyed by TaxInterestID, on top of the base framework cache
' fields. ApplyLinq never hands out the cached table itself. It builds a new item that carries the
' same cache metadata. If a WebUID is given, the rows are limited to the clients that RowSecurity
' allows for that user. If not, the whole table is copied.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxInterest
Public Class CacheItem
Inherits TELRAREL.Common.DAL.Framework.CacheItem

    Public Property TaxInterestID As Integer?

    ''' <summary>
    ''' A new list is built on each read, so each caller gets its own SqlParameter objects holding
    ''' the current TaxInterestID.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter("TaxInterestID", SqlDbType.Int, ParameterDirection.Input, TaxInterestID)
            }
        End Get
    End Property

    ''' <summary>
    ''' No filter parameters are added beyond the stored-procedure ones, so this equals a fresh copy
    ''' of SQLParameters.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim ret As New List(Of SqlParameter)
            ret.AddRange(SQLParameters)
            Return ret
        End Get
    End Property

    Public Sub New()
        MyBase.New
    End Sub

    Public Sub New(
        TaxInterestID As Integer?
    )
        Me.TaxInterestID = TaxInterestID
    End Sub

    Public Function ApplyLinq(
        WebUID As Integer?
    ) As CacheItem

        Dim clone As New CacheItem(TaxInterestID)
        clone.CacheItemID = CacheItemID
        clone.CacheExpiryMins = CacheExpiryMins
        clone.ExpiryDateTime = ExpiryDateTime
        clone.ProcName = ProcName
        clone.RootName = RootName
        clone.RootDisplayName = RootDisplayName
        clone.IsMaxRows = IsMaxRows

        ' When WebUID is Nothing the list stays empty and is never read, because the else branch
        ' copies everything.
        Dim clientIDList As New List(Of Integer?)
        'If user is not CCS, clientIDList will contain a list of clientIDs available to the user'
        If WebUID.HasValue Then
            clientIDList = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)
        End If

        If WebUID.HasValue Then
            Dim filteredRows As IEnumerable(Of DataRow)

            Try
                ' Rows with a null CLIENTID are kept, and the rest must be in the user's list. For
                ' example, with allowed clients {5, 7}, rows with CLIENTID 5 and Nothing are kept
                ' and a row with 9 is dropped.
                filteredRows = (From row As DataRow In MasterData
                                Where If(WebUID.HasValue AndAlso row.Field(Of Integer?)(Fields.CLIENTID).HasValue, clientIDList.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True)
                                Select row)
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for TaxInterest", ex)
            End Try
            ' CopyToDataTable throws on an empty sequence. When no row passes, a schema-only Clone
            ' (columns, no rows) is used instead.
            If filteredRows IsNot Nothing AndAlso filteredRows.Count > 0 Then
                clone.MasterData = filteredRows.CopyToDataTable()
            Else
                clone.MasterData = MasterData.Clone()
            End If
        Else
            'No need to apply security or filtering - simply return a copy of the cached data
            clone.MasterData = MasterData.Copy()
        End If

        Return clone

    End Function

End Class
End Namespace
