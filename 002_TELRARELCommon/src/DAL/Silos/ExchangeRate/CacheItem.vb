Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.ExchangeRate
''' <summary>
'''  Represents a class representing a data cache item for the ExchangeRate datacache
''' </summary>
Public Class CacheItem
    Inherits DAL.Framework.CacheItem


    ''' <summary>
    ''' Filter value for the CALENDARYEAR column; Nothing matches every year in ApplyLinq.
    ''' </summary>
    Public Property CalendarYear As Integer?

    Public Property CurrencyID As Integer?

    Public Property LastUpdatedDateFrom As Date?

    Public Property FilterExchangeRateSourceID As Integer?

    ''' <summary>
    ''' A new list of new parameters is built on every read, because an SqlParameter can belong to
    ''' only one command's parameter collection at a time.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim output As New List(Of SqlParameter)
            output.Add(Common.DAL.Helpers.ParameterHelper.CreateParameter("CalendarYear", SqlDbType.Int, ParameterDirection.Input, CalendarYear))
            output.Add(Common.DAL.Helpers.ParameterHelper.CreateParameter("CurrencyID", SqlDbType.Int, ParameterDirection.Input, CurrencyID))
            output.Add(Common.DAL.Helpers.ParameterHelper.CreateParameter("LastUpdatedDateFrom", SqlDbType.Date, ParameterDirection.Input, LastUpdatedDateFrom))
            output.Add(Common.DAL.Helpers.ParameterHelper.CreateParameter("FilterExchangeRateSourceID", SqlDbType.Int, ParameterDirection.Input, FilterExchangeRateSourceID))
            Return output
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim output As New List(Of SqlParameter)
            output.AddRange(SQLParameters)
            Return output
        End Get
    End Property

    ''' <summary>
    ''' Default constructor for an ExchangeRate cache item
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Constructor for an ExchangeRate cache item with its filter values
    ''' </summary>
    ''' <param name="CalendarYear"></param>
    ''' <param name="CurrencyID"></param>
    ''' <param name="LastUpdatedDateFrom"></param>
    ''' <param name="FilterExchangeRateSourceID"></param>
    ''' <remarks></remarks>
    Public Sub New(CalendarYear As Integer?, CurrencyID As Integer?, LastUpdatedDateFrom As Date?, FilterExchangeRateSourceID As Integer?)
        MyBase.New()
        Me.CalendarYear = CalendarYear
        Me.CurrencyID = CurrencyID
        Me.LastUpdatedDateFrom = LastUpdatedDateFrom
        Me.FilterExchangeRateSourceID = FilterExchangeRateSourceID
    End Sub

    ''' <summary>
    ''' Creates a copy of the object, then loads the copy's data with a filtered (LINQ) dataset from this instance's master data
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ApplyLinq(CalendarYear As Integer?, CurrencyID As Integer?) As CacheItem

        'create a copy of the object
        Dim item As New CacheItem(Me.CalendarYear, Me.CurrencyID, LastUpdatedDateFrom, FilterExchangeRateSourceID)
        'overwrite the properties with the passed-in linq parameters
        item.CalendarYear = CalendarYear
        ' Only CalendarYear and CurrencyID filter the rows; LastUpdatedDateFrom and
        ' FilterExchangeRateSourceID are carried over from this item and never applied to
        ' MasterData.
        item.CurrencyID = CurrencyID

        'and this instance's properties
        item.CacheItemID = CacheItemID
        ' The copy keeps this item's id, expiry and procedure, so it is identified and expires as
        ' the source item does.
        item.CacheExpiryMins = CacheExpiryMins
        item.ExpiryDateTime = ExpiryDateTime
        item.ProcName = ProcName
        item.RootName = RootName
        item.RootDisplayName = RootDisplayName
        item.IsMaxRows = IsMaxRows

        'now attempt to filter the data if there are any linqparameters
        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

            'do the actual filtering
            Dim RowsSelection As IEnumerable(Of DataRow)
            Try
                ' The query is deferred. Rows and row.Field are read only when Count and
                ' CopyToDataTable enumerate it below, so errors from reading a column are raised
                ' there.
                RowsSelection = (From row As DataRow In MasterData
                         Where If(item.CalendarYear Is Nothing, True, row.Field(Of Integer?)(Fields.CALENDARYEAR) = item.CalendarYear) _
                         AndAlso If(item.CurrencyID Is Nothing, True, row.Field(Of Integer?)(Fields.CURRENCYID) = item.CurrencyID)
                         Select row)
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for ExchangeRate", ex)
            End Try

            'some rows found
            If RowsSelection IsNot Nothing AndAlso RowsSelection.Count > 0 Then
                ' CopyToDataTable throws on an empty sequence, hence the Count check. Clone keeps
                ' the columns but no rows, so an empty result still has the schema.
                item.MasterData = RowsSelection.CopyToDataTable
            Else

                'no rows were found
                item.MasterData = MasterData.Clone
            End If
            'no parameters were passed so just copy the master data to the new object.  It's a cloned object anyway so not a big deal to copy
        Else
            ' Copy takes the schema and rows, so edits to the new item's table do not reach this
            ' item's MasterData.
            item.MasterData = MasterData.Copy
        End If

        Return item

    End Function


End Class
End Namespace
