' Holds one cached help-text result keyed by a nullable screen control ID, and builds per-request
' views from it. SQLParameters turns the key into a single stored-procedure parameter. ApplyLinq
' returns a new item that carries this item's cache metadata and a filtered copy of its
' MasterData.
Imports SqlClient = Microsoft.Data.SqlClient

Namespace DAL.Silos.HelpText

  Public Class CacheItem
    Inherits Framework.CacheItem

    Property ScreenControlID As Integer?
    ''' <summary>
    ''' Built fresh on every read from the current ScreenControlID, so a changed key changes the
    ''' parameter that is sent.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim ListOut As List(Of SqlClient.SqlParameter) = New List(Of SqlClient.SqlParameter) From {DAL.Helpers.ParameterHelper.CreateParameter("ScreenControlID", SqlDbType.Int, ParameterDirection.Input, ScreenControlID)}
        Return ListOut
      End Get
    End Property
    Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
      Get
        Dim ListOut As New List(Of SqlClient.SqlParameter)
        ListOut.AddRange(SQLParameters())
        Return ListOut
      End Get
    End Property

    Public Sub New()
      'This constructor is required to be here for serialise/deserialise functionality
    End Sub
    Public Sub New(ScreenControlID As Integer?)
      Me.ScreenControlID = ScreenControlID
    End Sub

    Public Function ApplyLinq(ScreenControlID As Integer?) As CacheItem

      ' The With block replaces the constructor's ID with the caller's ID, while the cache ID,
      ' expiry and names come from this entry.
      Dim NewItem As New CacheItem(Me.ScreenControlID) With {
        .ScreenControlID = ScreenControlID,
        .CacheItemID = Me.CacheItemID,
        .CacheExpiryMins = Me.CacheExpiryMins,
        .ExpiryDateTime = Me.ExpiryDateTime,
        .ProcName = Me.ProcName,
        .RootName = Me.RootName,
        .RootDisplayName = Me.RootDisplayName,
        .IsMaxRows = Me.IsMaxRows
      }

      If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
        Dim FilteredData As IEnumerable(Of DataRow)
        Try
          ' A Nothing ID keeps every row, while an ID of 7 keeps only rows whose SCREENCONTROLID
          ' is 7.
          FilteredData = (From row In MasterData Where (If(NewItem.ScreenControlID IsNot Nothing, If(NewItem.ScreenControlID Is Nothing, False, row.Field(Of Integer?)(Fields.SCREENCONTROLID) = NewItem.ScreenControlID), True))).Select(Function(row) row)
        Catch exCast As Exception
          Throw New Exception("Linq filtering exception for HelpText", exCast)
        End Try
        If FilteredData IsNot Nothing AndAlso FilteredData.Count > 0 Then
          NewItem.MasterData = FilteredData.CopyToDataTable
        Else
          ' CopyToDataTable throws when it gets no rows, so an empty match returns Clone instead:
          ' the same columns with zero rows.
          NewItem.MasterData = MasterData.Clone
        End If
      Else
        NewItem.MasterData = MasterData.Copy
      End If

      Return NewItem

    End Function

  End Class

End Namespace
