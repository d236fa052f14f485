' Holds one cached TaxInterest_CodeGen result, keyed by TaxReturnID. ApplyLinq copies the cache
' metadata onto a new item together with its own row set. That row set keeps only active rows when
' IsActive is True, and every row otherwise. The stored procedure gets only TaxReturnID, while
' IsActive is applied in memory. Because of this, one cached load serves both the active-only and
' the all-rows requests.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.TaxInterest_CodeGen
Public Class CacheItem
Inherits TELRAREL.Common.DAL.Framework.CacheItem

    Public Property TaxReturnID As Integer?

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
            }
        End Get
    End Property

    Public Property IsActive As Boolean
    ''' <summary>
    ''' Lists IsActive and then TaxReturnID, so the list always has two entries.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim ret As New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive)
            }
            ret.AddRange(SQLParameters)
            Return ret
        End Get
    End Property

    Public Sub New()
        MyBase.New
    End Sub

    Public Sub New(
        TaxReturnID As Integer?
    )
        Me.TaxReturnID = TaxReturnID
    End Sub

    Public Function ApplyLinq(IsActive As Boolean) As CacheItem

        Dim clone As New CacheItem(TaxReturnID)
        clone.IsActive = IsActive
        clone.CacheItemID = CacheItemID
        clone.CacheExpiryMins = CacheExpiryMins
        clone.ExpiryDateTime = ExpiryDateTime
        clone.ProcName = ProcName
        clone.RootName = RootName
        clone.RootDisplayName = RootDisplayName
        clone.IsMaxRows = IsMaxRows

        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

            Dim filteredRows As IEnumerable(Of DataRow)

            Try
                ' With IsActive False every row passes. With True only rows whose ISACTIVE is True
                ' pass, and a DBNull ISACTIVE makes Field(Of Boolean) throw, which is rewrapped
                ' below.
                filteredRows = (From row As DataRow In MasterData
                                Where If(IsActive, row.Field(Of Boolean)(Fields.ISACTIVE) = True, True)
                                Select row)
                ' ToList runs the deferred query inside the Try, so errors in the filter are
                ' wrapped here and not raised later.
                filteredRows = filteredRows.ToList()
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for TaxInterest_CodeGen", ex)
            End Try
            ' CopyToDataTable throws on an empty sequence, so when no row passes, a Clone with the
            ' schema and no rows is used.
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
