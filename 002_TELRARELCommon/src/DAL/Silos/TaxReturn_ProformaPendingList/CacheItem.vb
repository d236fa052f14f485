' Holds one cached result of the pending pro-forma tax-return list, keyed by tax year, client
' status, tax contact, search text and office. The API's Get uses SQLParameters to fill the cache.
' After a cache hit or a fill, Get calls ApplyLinq to narrow the cached table to the requested
' filters. ApplyLinq returns a new item each time and leaves the shared MasterData unchanged.
Imports TELRAREL.Common.DAL.Framework
Namespace DAL.Silos.TaxReturn_ProformaPendingList
Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem

#Region "Properties"
    Public Property TaxYear As Integer?
    Public Property ClientStatusID As Integer?
    Public Property TaxContactUID As Integer?
    Public Property DBSearchText As String
    Public Property OfficeID As Integer?

    ''' <summary>
    ''' New parameter objects are built on every read. Get reads this list once into Parameters and
    ''' again for the command, and a SqlParameter can belong to only one command's collection.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)
        Get
            Dim Output As New List(Of SqlClient.SqlParameter) From
            {
                Helpers.ParameterHelper.CreateParameter("TaxYear", SqlDbType.Int, ParameterDirection.Input, TaxYear),
                Helpers.ParameterHelper.CreateParameter("ClientStatusID", SqlDbType.Int, ParameterDirection.Input, ClientStatusID),
                Helpers.ParameterHelper.CreateParameter("TaxContactUID", SqlDbType.Int, ParameterDirection.Input, TaxContactUID),
                Helpers.ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText),
                Helpers.ParameterHelper.CreateParameter("OfficeID", SqlDbType.Int, ParameterDirection.Input, OfficeID)
            }
            Return Output
        End Get
    End Property

    Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
        Get
            Dim Output As New List(Of SqlClient.SqlParameter)
            Output.AddRange(Me.SQLParameters)
            Return Output
        End Get
    End Property
#End Region

#Region "Constructors"
    Public Sub New()
        ' For serialization
    End Sub

    Public Sub New(ByVal TaxYear As Integer?, ByVal ClientStatusID As Integer?, ByVal TaxContactUID As Integer?, ByVal DBSearchText As String, ByVal OfficeID As Integer?)
        Me.TaxYear = TaxYear
        Me.ClientStatusID = ClientStatusID
        Me.TaxContactUID = TaxContactUID
        Me.DBSearchText = DBSearchText
        Me.OfficeID = OfficeID
    End Sub
#End Region

#Region "Methods"
    Public Function ApplyLinq(ByVal TaxYear As Integer?, ByVal ClientStatusID As Integer?, ByVal TaxContactUID As Integer?, ByVal OfficeID As Integer?) As CacheItem
        ' ApplyLinq takes no search text, so the output keeps this item's DBSearchText, while the
        ' four other keys are replaced below.
        Dim Output As New CacheItem(Me.TaxYear, Me.ClientStatusID, Me.TaxContactUID, DBSearchText, Me.OfficeID)

        ' Set the incoming parameters in the output structure
        Output.TaxYear = TaxYear
        Output.ClientStatusID = ClientStatusID
        Output.TaxContactUID = TaxContactUID
        Output.OfficeID = OfficeID


        ' Set the original cache item parameters that we can compare against
        Output.CacheItemID = Me.CacheItemID
        ' The metadata is copied so the view can be traced to its cached item, and IsMaxRows still
        ' shows whether Get cut the cached data at MaxRows.
        Output.CacheExpiryMins = Me.CacheExpiryMins
        Output.ExpiryDateTime = Me.ExpiryDateTime
        Output.ProcName = Me.ProcName
        Output.RootName = Me.RootName
        Output.RootDisplayName = Me.RootDisplayName
        Output.IsMaxRows = Me.IsMaxRows

        If Me.LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            Dim Data As IEnumerable(Of DataRow)
            Try
                ' A filter with no value matches every row, while one with a value keeps only rows
                ' whose column equals it. For example, ApplyLinq(Nothing, 3, Nothing, 5) keeps the
                ' rows with CLIENTSTATUSID 3 and OFFICEID 5, for any tax year or contact.
                Data = (From row In MasterData
                        Where If(Output.TaxYear.HasValue, If(Output.TaxYear.HasValue, row.Field(Of Integer?)(Fields.TAXYEAR) = Output.TaxYear, False), True) And
                                If(Output.ClientStatusID.HasValue, If(Output.ClientStatusID.HasValue, row.Field(Of Integer?)(Fields.CLIENTSTATUSID) = Output.ClientStatusID, False), True) And
                                If(Output.TaxContactUID.HasValue, If(Output.TaxContactUID.HasValue, row.Field(Of Integer?)(Fields.TAXCONTACTUID) = Output.TaxContactUID, False), True) And
                                If(Output.OfficeID.HasValue, If(Output.OfficeID.HasValue, row.Field(Of Integer?)(Fields.OFFICEID) = Output.OfficeID, False), True)
                                       Select row)
            Catch Ex As Exception
                Throw New Exception("Linq filtering exception for TaxReturn_ProformaPendingList", Ex)
            End Try
            If Data IsNot Nothing AndAlso Data.Count > 0 Then
                Output.MasterData = Data.CopyToDataTable
            Else
                ' CopyToDataTable throws on an empty sequence, so when no row matches, callers get
                ' an empty table that still has the cached columns.
                Output.MasterData = MasterData.Clone
            End If
            Return Output
        Else
            ' Copy duplicates both schema and rows, so changes to the returned table do not reach
            ' the cache.
            Output.MasterData = MasterData.Copy()
            Return Output
        End If

    End Function
#End Region

End Class
End Namespace
