Option Strict On
Option Explicit On
Option Infer On

Imports TELRAREL.Common.DAL.Helpers.ParameterHelper
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Linq.DALLinqF


Namespace DAL.Silos.TaxDependentProvider_CodeGen
  ''' <summary>
  ''' Cached result set keyed by TaxReturnID. The filter values are set only on the copy that
  ''' ApplyLinq returns.
  ''' </summary>
  Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem

#Region "Properties"
    '############################################################################

    Public Property TaxReturnID As Integer?
    ''' <summary>
    ''' Only TaxReturnID goes to the stored procedure. The other properties are applied in memory.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Return New List(Of SqlParameter) From {
          CreateParameter("TaxReturnID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, TaxReturnID)
        }
      End Get
    End Property

    Public Property IsActive As Boolean

    Public Property IsNotActive As Boolean

    Public Property TSJTypeID As Integer?

    ''' <summary>
    ''' The three filter parameters plus the TaxReturnID parameter, four in all.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim kvl As New List(Of SqlParameter) From {
          CreateParameter("IsActive", System.Data.SqlDbType.Bit, System.Data.ParameterDirection.Input, IsActive),
          CreateParameter("IsNotActive", System.Data.SqlDbType.Bit, System.Data.ParameterDirection.Input, IsNotActive),
          CreateParameter("TSJTypeID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, TSJTypeID)
        }
        kvl.AddRange(SQLParameters)
        Return kvl
      End Get
    End Property

#End Region

#Region "Methods"
    '############################################################################

    ''' <summary>
    ''' Instantiate a cacheitem to pass across the wire - parameterless is more efficient but the constuctor is already there in the file below
    ''' </summary>
    ''' <remarks>Parameterless instantiation should be the standard</remarks>
    Sub New()
    End Sub

    ''' <summary>
    ''' Sproc params passed in  -  must be an overload of the new() 
    ''' </summary>
    Sub New(TaxReturnID As Integer?)
      Me.TaxReturnID = TaxReturnID
    End Sub


    ''' <summary>
    ''' Returns a new item and leaves Me.MasterData unchanged.
    ''' </summary>
    Public Function ApplyLinq(IsActive As Boolean _
      , IsNotActive As Boolean _
      , TSJTypeID As Integer? _
    ) As CacheItem

      Dim filteredList As CacheItem

      ' create 2 copy
      filteredList = New CacheItem(TaxReturnID:=TaxReturnID)

      ' 1.) copy
      filteredList.IsActive = IsActive
      filteredList.IsNotActive = IsNotActive
      filteredList.TSJTypeID = TSJTypeID
      ' 2.) analyse
      '### general properties
      filteredList.CacheItemID = Me.CacheItemID
      filteredList.CacheExpiryMins = Me.CacheExpiryMins
      filteredList.ExpiryDateTime = Me.ExpiryDateTime
      filteredList.ProcName = Me.ProcName
      filteredList.RootName = Me.RootName
      filteredList.RootDisplayName = Me.RootDisplayName
      filteredList.IsMaxRows = Me.IsMaxRows
      If Not Me.LinqParameters Is Nothing AndAlso Me.LinqParameters.Count > 0 Then
        Dim dra As IEnumerable(Of DataRow)
        Try

          ' IsActive True keeps only rows whose ISACTIVE is True, and IsNotActive does the same
          ' with ISNOTACTIVE. Both False keeps every row. A TSJTypeID of Nothing keeps all rows;
          ' otherwise a row must be equal, and a null TSJTYPEID never matches. Field(Of Boolean)
          ' throws on DBNull once a flag is set. ToList runs the query inside this Try.
          dra = From row In MasterData
                Where Not (filteredList.IsActive AndAlso (Not filteredList.IsActive OrElse Not row.Field(Of Boolean)(Fields.ISACTIVE))) AndAlso Not (filteredList.IsNotActive AndAlso (Not filteredList.IsNotActive OrElse Not row.Field(Of Boolean)(Fields.ISNOTACTIVE))) AndAlso (filteredList.TSJTypeID Is Nothing OrElse (filteredList.TSJTypeID.HasValue AndAlso row.Field(Of Integer?)(Fields.TSJTYPEID) = filteredList.TSJTypeID))
                Select row
          dra = dra.ToList()
        Catch ex As Exception
          Throw New Exception("Linq filtering exception for TaxDependentProvider_CodeGen", ex)
        End Try
        '############################################################################

        ' at least 1 entity returned
        If Not dra Is Nothing AndAlso dra.Count > 0 Then
          ' CopyToDataTable throws on an empty sequence, hence the Count check and the Clone,
          ' which keeps the schema with no rows.
          filteredList.MasterData = dra.CopyToDataTable()
        Else
          ' reflect no rows returned
          filteredList.MasterData = Me.MasterData.Clone
        End If
      Else
        filteredList.MasterData = Me.MasterData.Copy
      End If
      Return filteredList
    End Function


#End Region

  End Class

  ''' <summary>
  ''' Column names of the usp_GetTaxDependentProvider_CodeGen result. ISACTIVE, ISNOTACTIVE and
  ''' TSJTYPEID are read by the ApplyLinq filter.
  ''' </summary>
  Public Module Fields


    Public CCHTAXCOUNTRYCODE As String = "CCHTAXCOUNTRYCODE"
    Public ISNOTUS As String = "ISNOTUS"
    Public ISUSCORPORATION As String = "ISUSCORPORATION"
    Public ISUSINDIVIDUAL As String = "ISUSINDIVIDUAL"
    Public PAGENO As String = "PAGENO"
    Public POSTCODE As String = "POSTCODE"
    Public PROVIDERNAME As String = "PROVIDERNAME"
    Public PROVIDERREF As String = "PROVIDERREF"
    Public STREETADDRESS As String = "STREETADDRESS"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public TOTALUSDEXPENSEAMT As String = "TOTALUSDEXPENSEAMT"
    Public TOWN As String = "TOWN"
    Public USSTATECODE As String = "USSTATECODE"
    Public ISACTIVE As String = "ISACTIVE"
    Public ISNOTACTIVE As String = "ISNOTACTIVE"
    Public TSJTYPEID As String = "TSJTYPEID"
    Public TAXDEPENDENTPROVIDERID As String = "TAXDEPENDENTPROVIDERID"
    Public ISUS As String = "ISUS"

  End Module
End Namespace
