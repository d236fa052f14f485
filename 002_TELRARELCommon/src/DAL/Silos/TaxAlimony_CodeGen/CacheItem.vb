' Extends the framework cache item with a TaxReturnID key and four Boolean filter flags for the
' TaxAlimony_CodeGen result set. SQLParameters builds the stored-procedure parameter from
' TaxReturnID, and LinqParameters puts the four flags ahead of it. ApplyLinq is called on a loaded
' item and returns a new item that copies its metadata and holds only the rows passing the set
' flags.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.TaxAlimony_CodeGen
Public Class CacheItem : Inherits Framework.CacheItem
    ''' <summary> Mandatory parameter for all caches </summary>
    Property TaxReturnID As Integer?

    ''' <summary>
    ''' A new list and parameter are built on each read, so adding them to one SqlCommand never ties
    ''' a shared parameter object to it.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {ParameterHelper.CreateParameter(NameOf(TaxReturnID), SqlDbType.Int, ParameterDirection.Input, [TaxReturnID])}
        End Get
    End Property

    ' *** declare cache filtering conditions to be set at runtime ***
    Public Property IsPaid As Boolean
    Public Property IsReceived As Boolean
    Public Property IsActive As Boolean
    Public Property IsNotActive As Boolean

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim lp As New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter(NameOf(IsPaid), SqlDbType.Bit, ParameterDirection.Input, IsPaid),
                ParameterHelper.CreateParameter(NameOf(IsReceived), SqlDbType.Bit, ParameterDirection.Input, IsReceived),
                ParameterHelper.CreateParameter(NameOf(IsActive), SqlDbType.Bit, ParameterDirection.Input, IsActive),
                ParameterHelper.CreateParameter(NameOf(IsNotActive), SqlDbType.Bit, ParameterDirection.Input, IsNotActive)
            }
            lp.AddRange(SQLParameters)
            Return lp
        End Get
    End Property

    Public Sub New()
        ' *** Just required in the case of CacheItem being used as a collection in Linq queries
    End Sub

    Public Sub New(TaxReturnID As Integer?)
        Me.TaxReturnID = TaxReturnID
    End Sub

    Public Function ApplyLinq(IsPaid As Boolean,
                              IsReceived As Boolean,
                              IsActive As Boolean,
                              IsNotActive As Boolean
                              ) As CacheItem

        Const Caller As String = NameOf(ApplyLinq)
        ' The copy keeps CacheItemID, expiry, names and IsMaxRows, but not QueryTimeout, MaxRows
        ' or Parameters.
        Dim ec As New CacheItem([TaxReturnID]) With {
                    .IsPaid = IsPaid,
                    .IsReceived = IsReceived,
                    .IsActive = IsActive,
                    .IsNotActive = IsNotActive,
                    .CacheItemID = CacheItemID,
                    .CacheExpiryMins = CacheExpiryMins,
                    .ExpiryDateTime = ExpiryDateTime,
                    .ProcName = ProcName,
                    .RootName = RootName,
                    .RootDisplayName = RootDisplayName,
                    .IsMaxRows = IsMaxRows
                }

        'applt the linq parameters into a rowset subset
        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            Dim selectedrows As IEnumerable(Of DataRow)
            Try
                ' A False flag makes its clause true for every row, while a True flag requires
                ' that row's Boolean column to be True. For example, IsPaid=True with the others
                ' False keeps only rows where ISPAID is True. A DBNull in a checked column makes
                ' Field(Of Boolean) throw, and that is wrapped below.
                selectedrows = From row In MasterData
                               Where
                               (Not ec.IsPaid OrElse (ec.IsPaid AndAlso row.Field(Of Boolean)(Fields.ISPAID))) AndAlso
                               (Not ec.IsReceived OrElse (ec.IsReceived AndAlso row.Field(Of Boolean)(Fields.ISRECEIVED))) AndAlso
                               (Not ec.IsActive OrElse (ec.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE))) AndAlso
                               (Not ec.IsNotActive OrElse (ec.IsNotActive AndAlso row.Field(Of Boolean)(Fields.ISNOTACTIVE)))
                               Select row
                ' ToList runs the deferred query inside the Try, so failures are wrapped here
                ' instead of surfacing at Count below.
                selectedrows = selectedrows.ToList()
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for TaxAlimony_CodeGen", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so no matches yields a Clone, which has
            ' the same columns and no rows.
            If selectedrows IsNot Nothing AndAlso selectedrows.Count > 0 Then
                ec.MasterData = selectedrows.CopyToDataTable
            Else
                ec.MasterData = MasterData.Clone
            End If
        Else
            ' Copy duplicates schema and rows, so the returned item never shares a DataTable with
            ' the cached one.
            ec.MasterData = MasterData.Copy
        End If
        Return ec
    End Function

End Class
End Namespace
