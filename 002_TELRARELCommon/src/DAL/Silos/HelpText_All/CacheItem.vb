' Represents one HelpText_All cache entry: its three lookup criteria, the stored-procedure
' parameters built from them, and the master table that API.Get fills. After API.Get finds or
' loads an entry, it calls ApplyLinq with the caller's criteria. ApplyLinq returns a new item that
' shares this entry's cache ID, expiry and names but holds its own filtered table, so the cached
' rows are left unchanged.
Imports SqlClient = Microsoft.Data.SqlClient

Namespace DAL.Silos.HelpText_All

  Public Class CacheItem
    Inherits Framework.CacheItem

    Property HelpTextID As Integer?
    Property ScreenID As Integer?
    Property HasHelpText As Boolean
    ''' <summary>
    ''' Three parameters, built fresh on each read. HasHelpText is a plain Boolean sent as a bit, so
    ''' a caller who gives no filter sends False, not Nothing.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim ListOut As List(Of SqlClient.SqlParameter) = New List(Of SqlClient.SqlParameter) From {
          DAL.Helpers.ParameterHelper.CreateParameter("HelpTextID", SqlDbType.Int, ParameterDirection.Input, HelpTextID),
          DAL.Helpers.ParameterHelper.CreateParameter("ScreenID", SqlDbType.Int, ParameterDirection.Input, ScreenID),
          DAL.Helpers.ParameterHelper.CreateParameter("HasHelpText", SqlDbType.Bit, ParameterDirection.Input, HasHelpText)
        }
        Return ListOut
      End Get
    End Property
    ''' <summary>
    ''' A separate list holding the same parameters as SQLParameters. ApplyLinq uses only its count
    ''' to choose between filtering and a plain copy.
    ''' </summary>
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
    Public Sub New(HelpTextID As Integer?, ScreenID As Integer?, HasHelpText As Boolean)
      Me.HelpTextID = HelpTextID
      Me.ScreenID = ScreenID
      Me.HasHelpText = HasHelpText
    End Sub

    ''' <summary>
    ''' For example, HelpTextID Nothing, ScreenID 3 and HasHelpText True keep only rows with
    ''' SCREENID 3 and HASHELPTEXT True. With HasHelpText False, the same call keeps every SCREENID
    ''' 3 row.
    ''' </summary>
    Public Function ApplyLinq(HelpTextID As Integer?, ScreenID As Integer?, HasHelpText As Boolean) As CacheItem

      ' The With block overrides the constructor's values with the caller's criteria, while the
      ' cache metadata is copied from this entry.
      Dim NewItem As New CacheItem(Me.HelpTextID, Me.ScreenID, Me.HasHelpText) With {
        .HelpTextID = HelpTextID,
        .ScreenID = ScreenID,
        .HasHelpText = HasHelpText,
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
          ' Nothing or False criteria keep all rows. True keeps rows whose HASHELPTEXT is True,
          ' and Field(Of Boolean) throws if that column is DBNull. ToList runs the query inside
          ' this Try.
          FilteredData = From row In MasterData _
                          Where (If(NewItem.HelpTextID IsNot Nothing, If(NewItem.HelpTextID Is Nothing, False, row.Field(Of Integer?)(Fields.HELPTEXTID) = NewItem.HelpTextID), True)) _
                          AndAlso (If(NewItem.ScreenID IsNot Nothing, If(NewItem.ScreenID Is Nothing, False, row.Field(Of Integer?)(Fields.SCREENID) = NewItem.ScreenID), True)) _
                          AndAlso (If(NewItem.HasHelpText, If(NewItem.HasHelpText, row.Field(Of Boolean)(Fields.HASHELPTEXT), False), True)) _
                          Select row
          FilteredData = FilteredData.ToList()
        Catch exCast As Exception
          ' Wraps any cast or DBNull failure so the caller sees which silo's filter failed, with
          ' the cause kept as InnerException.
          Throw New Exception("Linq filtering exception for HelpText_All", exCast)
        End Try
        If FilteredData IsNot Nothing AndAlso FilteredData.Count > 0 Then
          NewItem.MasterData = FilteredData.CopyToDataTable
        Else
          ' CopyToDataTable throws on an empty sequence, so when nothing matches the result is
          ' Clone: the same columns with zero rows.
          NewItem.MasterData = MasterData.Clone
        End If

      Else
        ' Copy takes both the schema and the rows, so the returned table is separate from the
        ' cached one.
        NewItem.MasterData = MasterData.Copy
      End If

      Return NewItem

    End Function

  End Class

End Namespace
