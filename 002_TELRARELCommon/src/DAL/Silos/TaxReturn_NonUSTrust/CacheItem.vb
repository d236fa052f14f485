' Holds one cached result set for the TaxReturn_NonUSTrust data, keyed by an optional TaxReturnID,
' and turns that key into the SQL parameter list used to run its query. ApplyLinq makes a per-user
' copy of the item. It copies the cache settings onto a fresh item, then fills its MasterData with
' only the rows whose CLIENTID the web user may see under row security, or with a full copy when
' no WebUID is given.
Namespace DAL.Silos.TaxReturn_NonUSTrust

#Region " CacheItem "

    '----------------------------------------------------------------------------------------------------------------------------
    ' Class : CacheItem
    '----------------------------------------------------------------------------------------------------------------------------
    Public Class CacheItem : Inherits Framework.CacheItem

#Region " Public Properties "

        '****f* CacheItem/TaxReturnID
        ' FUNCTION
        '   Declares the local property
        '******
        Public Property TaxReturnID As Nullable(Of Integer)

        '****p* CacheItem/SQLParameters
        ' FUNCTION
        '   Extracts the dependencies of this class to individual SQL Parameters
        '******
        Public ReadOnly Property SQLParameters() As List(Of Microsoft.Data.SqlClient.SqlParameter)
            Get
                ' Builds a new list on each read, holding a single Int input parameter; a Nothing
                ' TaxReturnID is handed to CreateParameter unchanged.
                Return New List(Of Microsoft.Data.SqlClient.SqlParameter) From {
                        DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)}
            End Get
        End Property

        '****p* CacheItem/LinqParameters
        ' FUNCTION
        '   Returns linq Parameters as defined in the DAL
        '******
        Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
            Get
                ' Copies the SQLParameters entries into another list; no further parameters are
                ' added here.
                Dim ret As New List(Of Microsoft.Data.SqlClient.SqlParameter)
                ret.AddRange(SQLParameters)
                Return ret
            End Get
        End Property

#End Region

#Region " Constructors "

        '****m* CacheItem/CacheItem.New.Default
        ' FUNCTION
        '   Blank constructor
        '******
        Public Sub New()

        End Sub

        '****m* CacheItem/CacheItem.New.Overload
        ' FUNCTION
        '   Constructor taking all parameters for the DAL
        '******
        Public Sub New(TaxReturnID As Nullable(Of Integer))
            Me.TaxReturnID = TaxReturnID
        End Sub

#End Region

#Region " Public Methods "

        '****m* CacheItem/ApplyLinq
        ' FUNCTION
        '   Applies any relevant row security linq logic. It also populates the 
        '   cache item parameters, such as key, expiryDateTime etc
        '******
        Public Function ApplyLinq(WebUID As Nullable(Of Integer)) As CacheItem

            ' The result is a new item, so the cached MasterData is never filtered in place; every
            ' cache setting is carried across before the data is set.
            Dim applyLinqCacheItem As New CacheItem(TaxReturnID)
            applyLinqCacheItem.CacheItemID = CacheItemID
            applyLinqCacheItem.CacheExpiryMins = CacheExpiryMins
            applyLinqCacheItem.ExpiryDateTime = ExpiryDateTime
            applyLinqCacheItem.ProcName = ProcName
            applyLinqCacheItem.RootName = RootName
            applyLinqCacheItem.RootDisplayName = RootDisplayName
            applyLinqCacheItem.IsMaxRows = IsMaxRows

            ' Allowed client IDs are the distinct CLIENTID values from this user's row security
            ' data; the list stays empty when WebUID is Nothing.
            Dim RowSecurityClientID As New List(Of Nullable(Of Integer))
            If WebUID.HasValue Then
                RowSecurityClientID = Helpers.GeneralHelpers.DistinctValues(Of Nullable(Of Integer))(Helpers.RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)
            End If

            If WebUID.HasValue Then
                Dim q As IEnumerable(Of DataRow)
                Try
                    ' Rows with a null CLIENTID are always kept; the others survive only if their
                    ' CLIENTID is in the allowed list. For example, with allowed IDs {4, 7}, rows
                    ' with CLIENTID 4, 7 or null pass and a row with 9 is dropped.
                    q = From row In MasterData Where If(WebUID.HasValue AndAlso row.Field(Of Nullable(Of Integer))(Fields.CLIENTID).HasValue, RowSecurityClientID.Contains(row.Field(Of Nullable(Of Integer))(Fields.CLIENTID)), True) Select row
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for TaxReturn_NonUSTrust", ex)
                End Try
                ' CopyToDataTable throws on an empty sequence, so when no row passes, Clone
                ' supplies an empty table with the same columns instead.
                If q IsNot Nothing AndAlso q.Count > 0 Then
                    applyLinqCacheItem.MasterData = q.CopyToDataTable
                Else
                    applyLinqCacheItem.MasterData = MasterData.Clone
                End If
            Else
                ' Without a WebUID nothing is filtered; Copy duplicates both schema and rows, so
                ' the caller still gets its own table.
                applyLinqCacheItem.MasterData = MasterData.Copy
            End If

            Return applyLinqCacheItem

        End Function

#End Region

    End Class

#End Region

End Namespace
