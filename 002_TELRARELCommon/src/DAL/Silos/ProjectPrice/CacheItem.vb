' Holds one cached project price result set along with the filter values that produced it, and
' derives narrower result sets from it in memory. The filter properties become SQLParameters when
' the data is fetched. ApplyLinq later reuses the cached MasterData to answer other filters
' without another query. A Nothing filter matches every row, and HasPrice restricts rows only when
' True.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Constants.Enums
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.ProjectPrice

  Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem

    Public Property CalendarYear As Integer?
    Public Property CurrencyID As Integer?
    Public Property ProjectComplexityID As Integer?
    Public Property ProjectTypeID As Integer?
    Public Property HasPrice As Boolean

    ''' <summary>
    ''' Builds a new parameter list on every read, with the five filters in a fixed order; Nothing
    ''' filters are passed to ParameterHelper as they are.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Return New List(Of SqlParameter) From {ParameterHelper.CreateParameter("CalendarYear", SqlDbType.Int, ParameterDirection.Input, Me.CalendarYear), _
                                               ParameterHelper.CreateParameter("CurrencyID", SqlDbType.Int, ParameterDirection.Input, Me.CurrencyID), _
                                               ParameterHelper.CreateParameter("ProjectComplexityID", SqlDbType.Int, ParameterDirection.Input, Me.ProjectComplexityID), _
                                               ParameterHelper.CreateParameter("ProjectTypeID", SqlDbType.Int, ParameterDirection.Input, Me.ProjectTypeID), _
                                               ParameterHelper.CreateParameter("HasPrice", SqlDbType.Bit, ParameterDirection.Input, Me.HasPrice)}
      End Get
    End Property

    ''' <summary>
    ''' Returns a separate list holding the same parameter objects, so a caller can add to it
    ''' without touching SQLParameters.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim ret As New List(Of SqlParameter)
        ret.AddRange(SQLParameters)
        Return ret
      End Get
    End Property

    Public Sub New()
      MyBase.New()
    End Sub

    Public Sub New(ByVal CalendarYear As Integer?, ByVal CurrencyID As Integer?, ByVal ProjectComplexityID As Integer?, ByVal ProjectTypeID As Integer?, ByVal HasPrice As Boolean)
      Me.CalendarYear = CalendarYear
      Me.CurrencyID = CurrencyID
      Me.ProjectComplexityID = ProjectComplexityID
      Me.ProjectTypeID = ProjectTypeID
      Me.HasPrice = HasPrice
    End Sub

    Public Function ApplyLinq(ByVal CalendarYear As Integer?, ByVal CurrencyID As Integer?, ByVal ProjectComplexityID As Integer?, ByVal ProjectTypeID As Integer?, ByVal HasPrice As Boolean) As CacheItem

      Dim ret As New CacheItem(Me.CalendarYear, Me.CurrencyID, Me.ProjectComplexityID, Me.ProjectTypeID, Me.HasPrice)

      ' The requested filters replace the ones copied from this item, and the rows below are
      ' filtered by these new values.
      ret.CalendarYear = CalendarYear
      ret.CurrencyID = CurrencyID
      ret.ProjectComplexityID = ProjectComplexityID
      ret.ProjectTypeID = ProjectTypeID
      ret.HasPrice = HasPrice

      ' Bookkeeping is copied from the source, so the derived item carries the same cache
      ' identity, expiry and procedure details.
      ret.CacheItemID = Me.CacheItemID
      ret.CacheExpiryMins = Me.CacheExpiryMins
      ret.ExpiryDateTime = Me.ExpiryDateTime
      ret.ProcName = Me.ProcName
      ret.RootName = Me.RootName
      ret.RootDisplayName = Me.RootDisplayName
      ret.IsMaxRows = Me.IsMaxRows

      If Not Me.LinqParameters Is Nothing AndAlso Me.LinqParameters.Count > 0 Then
        Dim selectRows As IEnumerable(Of DataRow)
        Try
          'Where Statement
          selectRows = (From row In MasterData
                        Where (Not ret.CalendarYear.HasValue OrElse (ret.CalendarYear.HasValue AndAlso row.Field(Of Integer?)(Fields.CALENDARYEAR) = ret.CalendarYear)) AndAlso _
                              (Not ret.CurrencyID.HasValue OrElse (ret.CurrencyID.HasValue AndAlso row.Field(Of Integer?)(Fields.CURRENCYID) = ret.CurrencyID)) AndAlso _
                              (Not ret.ProjectComplexityID.HasValue OrElse (ret.ProjectComplexityID.HasValue AndAlso row.Field(Of Integer?)(Fields.PROJECTCOMPLEXITYID) = ret.ProjectComplexityID)) AndAlso _
                              (Not ret.ProjectTypeID.HasValue OrElse (ret.ProjectTypeID.HasValue AndAlso row.Field(Of Integer?)(Fields.PROJECTTYPEID) = ret.ProjectTypeID)) AndAlso _
                              (Not ret.HasPrice OrElse (ret.HasPrice AndAlso row.Field(Of Boolean)(Fields.HASPRICE)))
                        Select row)
          ' Forces the query to run inside the Try, so a missing column or cast failure is raised
          ' here and wrapped.
          selectRows = selectRows.ToList()
        Catch ex As Exception
          Throw New Exception("Linq filtering exception for ProjectPrice", ex)
        End Try

        If Not selectRows Is Nothing AndAlso selectRows.Count > 0 Then
          ret.MasterData = selectRows.CopyToDataTable()
        Else
          ' CopyToDataTable throws on an empty sequence, so when nothing matches the result is an
          ' empty table with the source schema.
          ret.MasterData = MasterData.Clone
        End If
      Else
        ret.MasterData = MasterData.Copy 'No filtering takes place
      End If

      Return ret

    End Function

  End Class

End Namespace
