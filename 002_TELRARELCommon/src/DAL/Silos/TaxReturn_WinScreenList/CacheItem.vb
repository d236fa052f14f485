' Holds one cached TaxReturn_WinScreenList result set, keyed by nullable TaxReturnID and
' QuestionID on top of the shared Framework.CacheItem fields. The API's Get sends SQLParameters to
' the stored procedure, stores the rows as MasterData, then returns ApplyLinq's filtered copy
' rather than the cached table itself.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.TaxReturn_WinScreenList
Public Class CacheItem
  Inherits Framework.CacheItem
  Public Property TaxReturnID As Int32?

  Public Property QuestionID As Int32?

  ' Does not include OrderBy or WHERE parameters!!
  Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
    Get
      ' A new list is built on every read, so later changes to either ID show up in the next
      ' parameter set; the names must match the procedure's parameters.
      Return New List(Of SqlParameter) From {
          ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, Me.TaxReturnID),
          ParameterHelper.CreateParameter("QuestionID", SqlDbType.Int, ParameterDirection.Input, Me.QuestionID)
          }
    End Get
  End Property

  Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
    Get
      Dim list As New List(Of SqlParameter)
      list.AddRange(SQLParameters)
      Return list
    End Get
  End Property

  ''' <summary>
  ''' Constructor
  ''' </summary>
  Public Sub New()
  End Sub

  ''' <summary>
  ''' Alt Constructor
  ''' </summary>
  ''' <param name="TaxReturnID"></param>
  ''' <param name="QuestionID"></param>
  Public Sub New(TaxReturnID As Int32?,
                 QuestionID As Int32?)
    Me.TaxReturnID = TaxReturnID

    Me.QuestionID = QuestionID

  End Sub

  Public Function ApplyLinq(
    QuestionID As Int32?) As CacheItem

    ' The copy keeps the cache metadata but takes QuestionID from the argument, so a cached item
    ' with no QuestionID can serve a request for one question.
    Dim filteredItem As CacheItem = New CacheItem(TaxReturnID, Me.QuestionID)
    filteredItem.QuestionID = QuestionID
    filteredItem.CacheItemID = CacheItemID
    filteredItem.CacheExpiryMins = CacheExpiryMins
    filteredItem.ExpiryDateTime = ExpiryDateTime
    filteredItem.ProcName = ProcName
    filteredItem.RootName = RootName
    filteredItem.RootDisplayName = RootDisplayName
    filteredItem.IsMaxRows = IsMaxRows

    If Not (LinqParameters Is Nothing) AndAlso LinqParameters.Count > 0 Then
      Dim results As IEnumerable(Of DataRow)
      Try
        ' With a QuestionID of 5, only rows whose QUESTIONID field equals 5 are kept; with
        ' Nothing, every row passes.
        results = From row In MasterData.AsEnumerable
                  Where If(filteredItem.QuestionID IsNot Nothing, (row.Field(Of Int32?)(Fields.QUESTIONID) = filteredItem.QuestionID), True)
                  Select row
      Catch ex As Exception
        Throw New Exception("Linq filtering exception for TaxReturn_WinScreenList", ex)
      End Try
      ' CopyToDataTable throws on an empty sequence, so no match falls back to Clone, which keeps
      ' the columns but no rows.
      If Not results Is Nothing AndAlso results.Count > 0 Then
        filteredItem.MasterData = results.CopyToDataTable
      Else
        filteredItem.MasterData = MasterData.Clone
      End If
    Else
      filteredItem.MasterData = MasterData.Copy
    End If

    Return filteredItem

  End Function

End Class
End Namespace
