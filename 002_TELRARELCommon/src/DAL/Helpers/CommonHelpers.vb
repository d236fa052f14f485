Imports Microsoft.Data.SqlClient

Namespace DAL.Helpers
''' <summary>
''' Inside the DAL namespaces "Helpers" means DAL.Helpers, so data-layer code that writes
''' Helpers.RENNONOR.X or Helpers.GeneralHelpers.X reaches the Common.Helpers modules through these
''' two forwarders. They are nested in a module (not declared in the namespace itself), so a file
''' that imports both Helpers namespaces still binds a bare RENNONOR / GeneralHelpers to the real
''' module.
''' </summary>
Friend Module CommonHelpers

    ''' <summary>
    ''' Each member reads or writes the Common.Helpers.RENNONOR member of the same name and keeps no
    ''' state of its own. A value set through this forwarder is therefore the same value the real
    ''' module sees.
    ''' </summary>
    Friend NotInheritable Class RENNONOR

        ''' <summary>
        ''' The silos' Get methods use this service for the security lookup and for each procedure's
        ''' query timeout, cache expiry and maximum row count.
        ''' </summary>
        Public Shared ReadOnly Property DataLayer As AppDBService
            Get
                Return Common.Helpers.RENNONOR.DataLayer
            End Get
        End Property

        ' The hourglass and max-rows callbacks are written both as calls (ShowDALHourGlass(),
        ' HandleDALIsMaxRows(item)) and as delegates (ShowDALHourGlass?.Invoke()): a call runs the
        ' callback and leaves nothing to invoke, while HandleDALIsMaxRows without an item hands the
        ' delegate itself back.
        Public Shared Function ShowDALHourGlass() As Common.Helpers.RENNONOR.ShowDALHourGlassDelegate
            ' The ?. skips the call when no callback has been assigned, so the forwarder does
            ' nothing instead of throwing.
            Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
            Return Nothing
        End Function

        Public Shared Function HideDALHourGlass() As Common.Helpers.RENNONOR.HideDALHourGlassDelegate
            ' Like ShowDALHourGlass, this does nothing when no callback is assigned.
            Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            Return Nothing
        End Function

        Public Shared Function HandleDALIsMaxRows(Optional item As Framework.CacheItem = Nothing) As Common.Helpers.RENNONOR.HandleDALIsMaxRowsDelegate
            ' Without an item, the stored delegate (which may be Nothing) is returned, so the
            ' caller can test it or invoke it itself.
            If item Is Nothing Then Return Common.Helpers.RENNONOR.HandleDALIsMaxRows
            ' With an item, the callback runs here and Nothing is returned, so a chained ?.Invoke
            ' on the result does not run the callback a second time.
            Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(item)
            Return Nothing
        End Function

        ''' <summary>
        ''' API.Get sets this to Date.Now at the start of every call, before any security check, so
        ''' refused calls also count as activity.
        ''' </summary>
        Public Shared Property LastActivityDateTime As Date
            Get
                Return Common.Helpers.RENNONOR.LastActivityDateTime
            End Get
            Set(value As Date)
                Common.Helpers.RENNONOR.LastActivityDateTime = value
            End Set
        End Property

        Public Shared Property IsRefreshMenuCount As Boolean
            Get
                Return Common.Helpers.RENNONOR.IsRefreshMenuCount
            End Get
            Set(value As Boolean)
                Common.Helpers.RENNONOR.IsRefreshMenuCount = value
            End Set
        End Property

        ''' <summary>
        ''' When this is True, API.Get refuses any call without a WebUID and returns an "Access
        ''' Denied" result without reading the cache or the database.
        ''' </summary>
        Public Shared ReadOnly Property IsRowSecurity As Boolean
            Get
                Return Common.Helpers.RENNONOR.IsRowSecurity
            End Get
        End Property

        Public Shared ReadOnly Property IsWeb As Boolean
            Get
                Return Common.Helpers.RENNONOR.IsWeb
            End Get
        End Property

        Public Shared ReadOnly Property HasChangeLog As Boolean
            Get
                Return Common.Helpers.RENNONOR.HasChangeLog
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Each overload passes both arguments on unchanged. The typed signatures keep a nullable
    ''' Integer, Date and so on bound to the matching typed overload of the real module rather than
    ''' to the Object one.
    ''' </summary>
    Friend NotInheritable Class GeneralHelpers

        ''' <summary>
        ''' API.Get uses this overload to compare a cached item's ID with the requested ID.
        ''' </summary>
        Public Shared Function ExactMatch(a As Integer?, b As Integer?) As Boolean
            Return Common.Helpers.GeneralHelpers.ExactMatch(a, b)
        End Function
        Public Shared Function ExactMatch(a As Long?, b As Long?) As Boolean
            Return Common.Helpers.GeneralHelpers.ExactMatch(a, b)
        End Function
        Public Shared Function ExactMatch(a As Decimal?, b As Decimal?) As Boolean
            Return Common.Helpers.GeneralHelpers.ExactMatch(a, b)
        End Function
        Public Shared Function ExactMatch(a As Double?, b As Double?) As Boolean
            Return Common.Helpers.GeneralHelpers.ExactMatch(a, b)
        End Function
        Public Shared Function ExactMatch(a As Boolean?, b As Boolean?) As Boolean
            Return Common.Helpers.GeneralHelpers.ExactMatch(a, b)
        End Function
        Public Shared Function ExactMatch(a As Date?, b As Date?) As Boolean
            Return Common.Helpers.GeneralHelpers.ExactMatch(a, b)
        End Function
        Public Shared Function ExactMatch(a As String, b As String) As Boolean
            Return Common.Helpers.GeneralHelpers.ExactMatch(a, b)
        End Function
        ''' <summary>
        ''' This overload takes any pair of arguments that fits none of the typed overloads above.
        ''' </summary>
        Public Shared Function ExactMatch(a As Object, b As Object) As Boolean
            Return Common.Helpers.GeneralHelpers.ExactMatch(a, b)
        End Function

        Public Shared Function SafeRows(tbl As DataTable, index As Integer) As DataRow
            Return Common.Helpers.GeneralHelpers.SafeRows(tbl, index)
        End Function
        Public Shared Function IsEmpty(tbl As DataTable) As Boolean
            Return Common.Helpers.GeneralHelpers.IsEmpty(tbl)
        End Function
        Public Shared Function IsNotEmpty(tbl As DataTable) As Boolean
            Return Common.Helpers.GeneralHelpers.IsNotEmpty(tbl)
        End Function
        ''' <summary>
        ''' Address.ApplyLinq uses this overload to collect the CLIENTID values from a user's
        ''' RowSecurity rows.
        ''' </summary>
        Public Shared Function DistinctValues(Of T)(tbl As DataTable, columnName As String) As List(Of T)
            Return Common.Helpers.GeneralHelpers.DistinctValues(Of T)(tbl, columnName)
        End Function
        ''' <summary>
        ''' This non-generic form always returns nullable Integers, whatever T the caller would
        ''' otherwise pick.
        ''' </summary>
        Public Shared Function DistinctValues(tbl As DataTable, columnName As String) As List(Of Integer?)
            Return Common.Helpers.GeneralHelpers.DistinctValues(tbl, columnName)
        End Function
        Public Shared Function Filter(tbl As DataTable, columnName As String, value As Object) As DataTable
            Return Common.Helpers.GeneralHelpers.Filter(tbl, columnName, value)
        End Function

    End Class

    ' Helpers.ExactMatch(a, b), as some silos write it.
    Public Function ExactMatch(a As Integer?, b As Integer?) As Boolean
        ' At module level only the Integer?, Boolean?, Date?, String and Object overloads exist.
        ' Long, Decimal and Double comparisons are reached through Helpers.GeneralHelpers.
        Return Common.Helpers.GeneralHelpers.ExactMatch(a, b)
    End Function
    Public Function ExactMatch(a As Boolean?, b As Boolean?) As Boolean
        Return Common.Helpers.GeneralHelpers.ExactMatch(a, b)
    End Function
    Public Function ExactMatch(a As Date?, b As Date?) As Boolean
        Return Common.Helpers.GeneralHelpers.ExactMatch(a, b)
    End Function
    Public Function ExactMatch(a As String, b As String) As Boolean
        Return Common.Helpers.GeneralHelpers.ExactMatch(a, b)
    End Function
    Public Function ExactMatch(a As Object, b As Object) As Boolean
        Return Common.Helpers.GeneralHelpers.ExactMatch(a, b)
    End Function

End Module
End Namespace
