' Holds one cached WinScreen lookup result, keyed by an optional QuestionID, and derives filtered
' copies of it. SQLParameters turns the QuestionID into the single stored-procedure parameter.
' ApplyLinq builds a new CacheItem that carries this item's cache settings and only the MasterData
' rows matching a requested QuestionID. The Fields module supplies the column names the filter
' reads from each DataRow.
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Constants.Enums

Namespace DAL.Silos.WinScreen
''' <summary>
''' Cache class for the lookup table [WinScreen]
''' </summary>
''' <remarks></remarks>
Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem

    'Auto-generated Getters and Setters
    Public Property QuestionID As Nullable (Of Int32)

    ''' <summary>
    ''' Builds a new list on every read, always holding exactly one input Int parameter named
    ''' "QuestionID" that carries the current QuestionID value.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As System.Collections.Generic.List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Return New System.Collections.Generic.List(Of Microsoft.Data.SqlClient.SqlParameter) From {
                TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("QuestionID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, Me.QuestionID)
            }
        End Get
    End Property

    Public ReadOnly Property LinqParameters() As System.Collections.Generic.List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Dim parameters As New System.Collections.Generic.List(Of Microsoft.Data.SqlClient.SqlParameter)
            parameters.AddRange(Me.SQLParameters)
            Return parameters
        End Get
    End Property

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal QuestionID As Nullable (Of Int32))
        MyBase.new()

        Me.QuestionID = QuestionID
    End Sub

    ''' <summary>
    ''' Applies the linq filtering on the cached datatables rows.  This is only ever called on a clone of the 
    ''' cached items thru the 'GetItemClone' funciton.
    ''' </summary>
    ''' <param name="QuestionID"></param>
    ''' <remarks></remarks>
    Public Shadows Function ApplyLinq(ByVal QuestionID As Nullable (Of Int32)) As CacheItem
        ' The constructor gets this item's own QuestionID, but the next line replaces it with the
        ' requested filter, so the returned item's SQLParameters describe the filter rather than
        ' the source cache.
        Dim cachedItem As New CacheItem(Me.QuestionID) 'Note: instantiating with a clone of the cache parameters
        cachedItem.QuestionID = QuestionID
        cachedItem.CacheItemID = CacheItemID
        cachedItem.CacheExpiryMins = CacheExpiryMins
        cachedItem.ExpiryDateTime = ExpiryDateTime
        cachedItem.ProcName = ProcName
        cachedItem.RootName = RootName
        cachedItem.RootDisplayName = RootDisplayName
        cachedItem.IsMaxRows = IsMaxRows

        ' LinqParameters is read from this item, not from the new one.
        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            Dim CacheLinqResult As IEnumerable(Of System.Data.DataRow) = Nothing

            Try
                ' A Nothing QuestionID lets every row through; otherwise a row is kept only when
                ' its QUESTIONID column equals the requested value.
                CacheLinqResult = MasterData.AsEnumerable.Where(Function(row)
                                                                    Return (cachedItem.QuestionID Is Nothing OrElse (cachedItem.QuestionID IsNot Nothing AndAlso (row.Field(Of Nullable(Of Int32))(Fields.QUESTIONID) = cachedItem.QuestionID)))
                                                                End Function).Select(Function(row) row)
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for WinScreen", ex)
            End Try

            ' Count enumerates the query and runs the predicate over MasterData; CopyToDataTable
            ' then enumerates it again.
            If CacheLinqResult IsNot Nothing AndAlso CacheLinqResult.Count > 0 Then
                ' CopyToDataTable cannot build a table from an empty sequence, hence the guard.
                ' For example, with rows of QUESTIONID 3, 5 and 3, a filter of 3 gives two rows,
                ' Nothing gives all three, and 7 falls to Clone.
                cachedItem.MasterData = CacheLinqResult.CopyToDataTable
            Else
                ' Clone keeps the columns but no rows, so callers get an empty table with the
                ' expected schema.
                cachedItem.MasterData = MasterData.Clone
            End If
        Else
            cachedItem.MasterData = MasterData.Copy()
        End If

        Return cachedItem
    End Function

End Class
''' <summary>
''' Column names used as DataRow field keys; of these, only QUESTIONID is read in this file.
''' </summary>
Public Module Fields
    Public CAPTION As String = "CAPTION"
    Public QUESTIONID As String = "QUESTIONID"
    Public SCREENNAME As String = "SCREENNAME"
    Public SORTORDER As String = "SORTORDER"
    Public WINSCREENID As String = "WINSCREENID"

End Module

End Namespace
