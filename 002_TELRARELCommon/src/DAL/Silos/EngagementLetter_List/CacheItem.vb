' Holds the five optional integer filters for one engagement letter list lookup and turns them
' into stored procedure input parameters through SQLParameters. ApplyLinq derives a second cache
' item from an existing one by filtering its in-memory MasterData on AdminUID, ClientID and
' TaxContactUID, without another database call. CalendarYear and FilterEngagementLetterStatusID
' are copied over and never used to filter rows. MasterData must already hold a loaded DataTable
' before ApplyLinq is called.
Imports System.Collections.Concurrent
Imports System.Data.SqlTypes
Imports System.Linq
Imports System.Xml
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Constants

Namespace DAL.Silos.EngagementLetter_List

Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem

#Region "Parameters"

    Private _AdminUID As Integer?
    ''' <summary>
    ''' A value of Nothing means no filter on this column when rows are filtered in ApplyLinq.
    ''' </summary>
    Public Property AdminUID() As Integer?
        Get
            Return _AdminUID
        End Get
        Set(ByVal value As Integer?)
            _AdminUID = value
        End Set
    End Property
    Private _CalendarYear As Integer?
    Public Property CalendarYear() As Integer?
        Get
            Return _CalendarYear
        End Get
        Set(ByVal value As Integer?)
            _CalendarYear = value
        End Set
    End Property
    Private _ClientID As Integer?
    Public Property ClientID() As Integer?
        Get
            Return _ClientID
        End Get
        Set(ByVal value As Integer?)
            _ClientID = value
        End Set
    End Property
    Private _FilterEngagementLetterStatusID As Integer?
    Public Property FilterEngagementLetterStatusID() As Integer?
        Get
            Return _FilterEngagementLetterStatusID
        End Get
        Set(ByVal value As Integer?)
            _FilterEngagementLetterStatusID = value
        End Set
    End Property
    Private _TaxContactUID As Integer?
    Public Property TaxContactUID() As Integer?
        Get
            Return _TaxContactUID
        End Get
        Set(ByVal value As Integer?)
            _TaxContactUID = value
        End Set
    End Property

#End Region

#Region "Properties"

    ''' <summary>
    ''' A new list is built on each read, with one Int input parameter per filter property in a
    ''' fixed order.
    ''' </summary>
    Public Overloads ReadOnly Property SQLParameters() As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From _
            { _
                ParameterHelper.CreateParameter("AdminUID", SqlDbType.Int, ParameterDirection.Input, AdminUID), _
                ParameterHelper.CreateParameter("CalendarYear", SqlDbType.Int, ParameterDirection.Input, CalendarYear), _
                ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID), _
                ParameterHelper.CreateParameter("FilterEngagementLetterStatusID", SqlDbType.Int, ParameterDirection.Input, FilterEngagementLetterStatusID), _
                ParameterHelper.CreateParameter("TaxContactUID", SqlDbType.Int, ParameterDirection.Input, TaxContactUID) _
            }
        End Get
    End Property

    ''' <summary>
    ''' Returns a fresh list holding the same five parameters as SQLParameters, so it always has
    ''' five entries and ApplyLinq always takes its filtering branch.
    ''' </summary>
    Public Overloads ReadOnly Property LinqParameters() As List(Of SqlParameter)
        Get
            Dim Parameters As New List(Of SqlParameter)
            Parameters.AddRange(SQLParameters)
            Return Parameters
        End Get
    End Property

#End Region

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal AdminUID As Integer?, ByVal CalendarYear As Integer?, ByVal ClientID As Integer?, ByVal FilterEngagementLetterStatusID As Integer?, ByVal TaxContactUID As Integer?)
        MyBase.New()
        Me.AdminUID = AdminUID
        Me.CalendarYear = CalendarYear
        Me.ClientID = ClientID
        Me.FilterEngagementLetterStatusID = FilterEngagementLetterStatusID
        Me.TaxContactUID = TaxContactUID
    End Sub

    ''' <summary>
    ''' Returns a new item whose three filters are the arguments given, replacing this item's
    ''' values; this item and its MasterData are not changed.
    ''' </summary>
    Public Overloads Function ApplyLinq(ByVal AdminUID As Integer?, ByVal ClientID As Integer?, ByVal TaxContactUID As Integer?) As CacheItem
        Dim newCacheItem As New CacheItem(Me.AdminUID, Me.CalendarYear, Me.ClientID, Me.FilterEngagementLetterStatusID, Me.TaxContactUID)
        newCacheItem.AdminUID = AdminUID
        newCacheItem.ClientID = ClientID
        newCacheItem.TaxContactUID = TaxContactUID
        ' The cache id, expiry and proc metadata are carried over so the derived item describes
        ' the same cached result as its source.
        newCacheItem.CacheItemID = CacheItemID
        newCacheItem.CacheExpiryMins = CacheExpiryMins
        newCacheItem.ExpiryDateTime = ExpiryDateTime
        newCacheItem.ProcName = ProcName
        newCacheItem.RootName = RootName
        newCacheItem.RootDisplayName = RootDisplayName
        newCacheItem.IsMaxRows = IsMaxRows

        'Filter based on the linq parameters
        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            Dim FilteredRows As IEnumerable(Of DataRow)
            Try
                ' Each clause is True when its filter is Nothing; otherwise it compares that row
                ' column with the filter. For example, AdminUID 5 with ClientID and TaxContactUID
                ' Nothing keeps only rows whose ADMINUID is 5. The query runs lazily, when
                ' FilteredRows.Count is read below.
                FilteredRows = From row In MasterData _
                Where _
                (If(newCacheItem.AdminUID Is Nothing, True, (If(newCacheItem.AdminUID Is Nothing, False, (row.Field(Of Integer?)(Fields.ADMINUID) = newCacheItem.AdminUID))))) AndAlso _
                (If(newCacheItem.ClientID Is Nothing, True, (If(newCacheItem.ClientID Is Nothing, False, (row.Field(Of Integer?)(Fields.CLIENTID) = newCacheItem.ClientID))))) AndAlso _
                (If(newCacheItem.TaxContactUID Is Nothing, True, (If(newCacheItem.TaxContactUID Is Nothing, False, (row.Field(Of Integer?)(Fields.TAXCONTACTUID) = newCacheItem.TaxContactUID))))) _
                Select row

            Catch ex As Exception
                Throw New Exception("Linq filtering exception for EngagementLetter_List", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so when no rows match, Clone is used
            ' instead to give an empty table with the same columns.
            If FilteredRows IsNot Nothing AndAlso FilteredRows.Count > 0 Then
                newCacheItem.MasterData = FilteredRows.CopyToDataTable()
            Else
                newCacheItem.MasterData = MasterData.Clone()
            End If
        Else
            ' Copy keeps both the schema and every row, so later changes to the new table do not
            ' reach this item's data.
            newCacheItem.MasterData = MasterData.Copy()
        End If

        Return newCacheItem
    End Function

End Class

End Namespace
