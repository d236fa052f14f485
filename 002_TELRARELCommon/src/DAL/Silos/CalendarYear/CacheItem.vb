' Describes one cached CalendarYear result set. It holds nine Boolean flags and a nullable
' TaxReturnID, which SQLParameters turns into stored procedure parameters. ApplyLinq derives a
' filtered copy from a cached item: it takes new flag values, carries over the cache metadata and
' TaxReturnID from the source item, and keeps only the MasterData rows whose column is True for
' every flag set to True. The source item's MasterData is read but never changed, so one cached
' table can serve many flag combinations.
Imports Microsoft.Data

Namespace DAL.Silos.CalendarYear

  Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem

#Region "Input Parameters"

    'Input parameters.
    Public Property IsTaxFileYear As Boolean
    ''' <summary>
    ''' A flag set to True makes ApplyLinq drop rows whose matching column is not True, while False
    ''' places no constraint on that column.
    ''' </summary>
    Public Property IsTaxYear As Boolean
    Public Property IsCurrentOrPast As Boolean
    Public Property HasTaxThreshold As Boolean
    Public Property IsPast As Boolean
    Public Property IsLeaveYear As Boolean
    Public Property IsNextOrCurrentOrPast As Boolean
    ''' <summary>
    ''' Sent as an Int parameter and carried into filtered copies from the source item, but never
    ''' used to filter rows.
    ''' </summary>
    Public Property TaxReturnID As Integer?
    Public Property IsExchangeRateYear As Boolean
    Public Property IsNext2OrCurrentOrPast As Boolean

    ''' <summary>
    ''' The SQL parameters - used for executing the SQL query.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
      Get
        ' Builds new SqlParameter objects on every read, in the same order each time, and the
        ' names must match the stored procedure's parameter names.
        Dim ParameterList = New List(Of SqlClient.SqlParameter) From {
        DAL.Helpers.ParameterHelper.CreateParameter("IsTaxFileYear", SqlDbType.Bit, ParameterDirection.Input, IsTaxFileYear), _
        DAL.Helpers.ParameterHelper.CreateParameter("IsTaxYear", SqlDbType.Bit, ParameterDirection.Input, IsTaxYear), _
        DAL.Helpers.ParameterHelper.CreateParameter("IsCurrentOrPast", SqlDbType.Bit, ParameterDirection.Input, IsCurrentOrPast), _
        DAL.Helpers.ParameterHelper.CreateParameter("HasTaxThreshold", SqlDbType.Bit, ParameterDirection.Input, HasTaxThreshold), _
        DAL.Helpers.ParameterHelper.CreateParameter("IsPast", SqlDbType.Bit, ParameterDirection.Input, IsPast), _
        DAL.Helpers.ParameterHelper.CreateParameter("IsLeaveYear", SqlDbType.Bit, ParameterDirection.Input, IsLeaveYear), _
        DAL.Helpers.ParameterHelper.CreateParameter("IsNextOrCurrentOrPast", SqlDbType.Bit, ParameterDirection.Input, IsNextOrCurrentOrPast), _
        DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID), _
        DAL.Helpers.ParameterHelper.CreateParameter("IsExchangeRateYear", SqlDbType.Bit, ParameterDirection.Input, IsExchangeRateYear), _
        DAL.Helpers.ParameterHelper.CreateParameter("IsNext2OrCurrentOrPast", SqlDbType.Bit, ParameterDirection.Input, IsNext2OrCurrentOrPast)}
        Return ParameterList
      End Get
    End Property
    ''' <summary>
    ''' The Linq parameters - used for row by row filtering
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
      Get
        ' Because SQLParameters builds new objects on each read, this list never shares
        ' SqlParameter instances with a list obtained from another read.
        Dim LinqList As New List(Of SqlClient.SqlParameter)
        LinqList.AddRange(SQLParameters)
        Return LinqList
      End Get
    End Property

#End Region

    ''' <summary>
    ''' Base constructor.
    ''' </summary>
    Public Sub New()
      ' Leaves every flag False and TaxReturnID Nothing, the defaults for Boolean and Integer?.
      MyBase.New()
    End Sub

    ''' <summary>
    ''' Constructor based on input parameters.
    ''' </summary>
    Public Sub New(IsTaxFileYear As Boolean, IsTaxYear As Boolean, IsCurrentOrPast As Boolean, HasTaxThreshold As Boolean, IsPast As Boolean, IsLeaveYear As Boolean, IsNextOrCurrentOrPast As Boolean, TaxReturnID As Integer?, IsExchangeRateYear As Boolean, IsNext2OrCurrentOrPast As Boolean)
      MyBase.New()
      Me.IsTaxFileYear = IsTaxFileYear
      Me.IsTaxYear = IsTaxYear
      Me.IsCurrentOrPast = IsCurrentOrPast
      Me.HasTaxThreshold = HasTaxThreshold
      Me.IsPast = IsPast
      Me.IsLeaveYear = IsLeaveYear
      Me.IsNextOrCurrentOrPast = IsNextOrCurrentOrPast
      Me.TaxReturnID = TaxReturnID
      Me.IsExchangeRateYear = IsExchangeRateYear
      Me.IsNext2OrCurrentOrPast = IsNext2OrCurrentOrPast
    End Sub

    ''' <summary>
    ''' Applies linq filtering and returns a single filtered cache item.
    ''' </summary>
    Public Function ApplyLinq(IsTaxFileYear As Boolean, IsTaxYear As Boolean, IsCurrentOrPast As Boolean, HasTaxThreshold As Boolean, IsPast As Boolean, IsLeaveYear As Boolean, IsNextOrCurrentOrPast As Boolean, IsExchangeRateYear As Boolean, IsNext2OrCurrentOrPast As Boolean) As CacheItem

      ' Of the values copied from this item, only TaxReturnID survives, because every flag is
      ' overwritten by the arguments just below.
      Dim CopyCacheItem = New CacheItem(Me.IsTaxFileYear, Me.IsTaxYear, Me.IsCurrentOrPast, Me.HasTaxThreshold, Me.IsPast, Me.IsLeaveYear, Me.IsNextOrCurrentOrPast, TaxReturnID, Me.IsExchangeRateYear, Me.IsNext2OrCurrentOrPast)

      'Input parameters to be filtered.
      CopyCacheItem.IsTaxFileYear = IsTaxFileYear
      CopyCacheItem.IsTaxYear = IsTaxYear
      CopyCacheItem.IsCurrentOrPast = IsCurrentOrPast
      CopyCacheItem.HasTaxThreshold = HasTaxThreshold
      CopyCacheItem.IsPast = IsPast
      CopyCacheItem.IsLeaveYear = IsLeaveYear
      CopyCacheItem.IsNextOrCurrentOrPast = IsNextOrCurrentOrPast
      CopyCacheItem.IsExchangeRateYear = IsExchangeRateYear
      CopyCacheItem.IsNext2OrCurrentOrPast = IsNext2OrCurrentOrPast

      'Standard cached data parameters.
      CopyCacheItem.CacheItemID = CacheItemID
      ' Cache metadata is carried over so the filtered copy reports the same identity, expiry and
      ' max-rows state as the cached item.
      CopyCacheItem.CacheExpiryMins = CacheExpiryMins
      CopyCacheItem.ExpiryDateTime = ExpiryDateTime
      CopyCacheItem.ProcName = ProcName
      CopyCacheItem.RootName = RootName
      CopyCacheItem.RootDisplayName = RootDisplayName
      CopyCacheItem.IsMaxRows = IsMaxRows

      'Retrieve the master data.
      If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

        'Retrieve the filtered data - non filtered fields cannot be linqed.
        Dim data As IEnumerable(Of DataRow)
        Try
          ' Each flag check reduces to rejecting the row when the flag is True and the row's
          ' column is not True. For example, IsTaxYear True with IsPast False keeps a row with
          ' ISTAXYEAR True and ISPAST False, but rejects a row with ISTAXYEAR False. A DBNull in a
          ' checked column makes Field(Of Boolean) throw, which the Catch wraps, while the columns
          ' of unset flags are never read.
          data = MasterData.AsEnumerable.Where(Function(row)
                                                 If CopyCacheItem.IsTaxFileYear AndAlso Not (CopyCacheItem.IsTaxFileYear AndAlso (row.Field(Of Boolean)(Fields.ISTAXFILEYEAR) = True)) Then Return False
                                                 If CopyCacheItem.IsTaxYear AndAlso Not (CopyCacheItem.IsTaxYear AndAlso (row.Field(Of Boolean)(Fields.ISTAXYEAR) = True)) Then Return False
                                                 If CopyCacheItem.IsCurrentOrPast AndAlso Not (CopyCacheItem.IsCurrentOrPast AndAlso (row.Field(Of Boolean)(Fields.ISCURRENTORPAST) = True)) Then Return False
                                                 If CopyCacheItem.HasTaxThreshold AndAlso Not (CopyCacheItem.HasTaxThreshold AndAlso (row.Field(Of Boolean)(Fields.HASTAXTHRESHOLD) = True)) Then Return False
                                                 If CopyCacheItem.IsPast AndAlso Not (CopyCacheItem.IsPast AndAlso (row.Field(Of Boolean)(Fields.ISPAST) = True)) Then Return False
                                                 If CopyCacheItem.IsLeaveYear AndAlso Not (CopyCacheItem.IsLeaveYear AndAlso (row.Field(Of Boolean)(Fields.ISLEAVEYEAR) = True)) Then Return False
                                                 If CopyCacheItem.IsNextOrCurrentOrPast AndAlso Not (CopyCacheItem.IsNextOrCurrentOrPast AndAlso (row.Field(Of Boolean)(Fields.ISNEXTORCURRENTORPAST) = True)) Then Return False
                                                 If CopyCacheItem.IsExchangeRateYear AndAlso Not (CopyCacheItem.IsExchangeRateYear AndAlso (row.Field(Of Boolean)(Fields.ISEXCHANGERATEYEAR) = True)) Then Return False
                                                 If CopyCacheItem.IsNext2OrCurrentOrPast AndAlso Not (CopyCacheItem.IsNext2OrCurrentOrPast AndAlso (row.Field(Of Boolean)(Fields.ISNEXT2ORCURRENTORPAST) = True)) Then Return False
                                                 ' With all flags set to False, every row is kept.
                                                 Return True
                                               End Function).Select(Function(row) _
                                               row).ToList()
        Catch ex As Exception
          ' ToList forces the query to run inside the Try, so errors raised while reading row
          ' fields reach this wrap, with the original kept as the inner exception.
          Throw New Exception("Linq filtering exception for CalendarYear", ex)
        End Try

        'Filtered data.
        If data IsNot Nothing AndAlso data.Count > 0 Then CopyCacheItem.MasterData = data.CopyToDataTable Else CopyCacheItem.MasterData = MasterData.Clone
      Else
        ' Copy gives the result its own schema and rows, leaving the cached table untouched.
        CopyCacheItem.MasterData = MasterData.Copy
      End If
      ' When no row passes, the copy holds an empty clone of the schema, so callers get a table
      ' with the expected columns but no rows rather than Nothing.
      Return CopyCacheItem
    End Function

  End Class

End Namespace
