' Keeps the PFIC sale silo's cache correct in two ways: clearing it along with dependent caches
' after writes, and narrowing a cached result to the rows a web user may see. CacheExpiry empties
' the CacheItemList of this silo and of the related list and tax return silos. CacheItem carries
' the TaxPFICSaleID filter and turns it into stored procedure parameters. Its ApplyLinq produces a
' copy of MasterData filtered by row security. The Fields module supplies the column names,
' including the CLIENTID column that the filter reads.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxPFICSale

    Public Class CacheExpiry

        ''' <summary>
        ''' Clears nine cache lists: this silo's own, its list and simple list, and the tax return
        ''' views that include PFIC sale data, so none of them serves rows from before the save.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()
            DAL.Helpers.Extensions.Clear(RENNONOR.DataLayer.TaxPFICSale.CacheItemList)
            DAL.Helpers.Extensions.Clear(RENNONOR.DataLayer.TaxPFICSale_List.CacheItemList)
            DAL.Helpers.Extensions.Clear(RENNONOR.DataLayer.TaxPFICSale_SimpleList.CacheItemList)
            DAL.Helpers.Extensions.Clear(RENNONOR.DataLayer.TaxReturn_PFICSale.CacheItemList)
            DAL.Helpers.Extensions.Clear(RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList)
            DAL.Helpers.Extensions.Clear(RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList)
            DAL.Helpers.Extensions.Clear(RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList)
            DAL.Helpers.Extensions.Clear(RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList)
            DAL.Helpers.Extensions.Clear(RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList)
        End Sub

        ''' <summary>
        ''' Clears exactly the same lists as ExpireSaveRelatedCache, so a silo added to one should
        ''' be added to the other.
        ''' </summary>
        Public Shared Sub ExpireDeleteRelatedCache()
            DAL.Helpers.Extensions.Clear(RENNONOR.DataLayer.TaxPFICSale.CacheItemList)
            DAL.Helpers.Extensions.Clear(RENNONOR.DataLayer.TaxPFICSale_List.CacheItemList)
            DAL.Helpers.Extensions.Clear(RENNONOR.DataLayer.TaxPFICSale_SimpleList.CacheItemList)
            DAL.Helpers.Extensions.Clear(RENNONOR.DataLayer.TaxReturn_PFICSale.CacheItemList)
            DAL.Helpers.Extensions.Clear(RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList)
            DAL.Helpers.Extensions.Clear(RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList)
            DAL.Helpers.Extensions.Clear(RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList)
            DAL.Helpers.Extensions.Clear(RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList)
            DAL.Helpers.Extensions.Clear(RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList)
        End Sub

    End Class  'CacheExpiry

    Public Class CacheItem : Inherits DAL.Framework.CacheItem

        Public Property TaxPFICSaleID As Integer?

        ''' <summary>
        ''' Built afresh on each read, so each caller gets a new list of new SqlParameter objects; a
        ''' Nothing TaxPFICSaleID is handed to CreateParameter as it is.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter) From
                    {
                        DAL.Helpers.ParameterHelper.CreateParameter("TaxPFICSaleID", SqlDbType.Int, ParameterDirection.Input, TaxPFICSaleID)
                        }
                Return parameters
            End Get
        End Property

        ''' <summary>
        ''' Holds the same parameters as SQLParameters, copied into a separate list.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
                parameters.AddRange(SQLParameters)
                Return parameters
            End Get
        End Property


        'empty constructor
        Public Sub New()

        End Sub

        Public Sub New(TaxPFICSaleID As Integer?)
            Me.TaxPFICSaleID = TaxPFICSaleID
        End Sub

        ''' <summary>
        ''' Returns a new item with the same cache metadata but only the rows WebUID may see; this
        ''' item's own MasterData is left as it is.
        ''' </summary>
        Public Function ApplyLinq(WebUID As Integer?) As CacheItem

            Dim rs As New CacheItem(TaxPFICSaleID)

            rs.CacheItemID = CacheItemID
            rs.CacheExpiryMins = CacheExpiryMins
            rs.ExpiryDateTime = ExpiryDateTime
            rs.ProcName = ProcName
            rs.RootName = RootName
            rs.RootDisplayName = RootDisplayName
            rs.IsMaxRows = IsMaxRows

            Dim clientids = New List(Of Integer?)

            If WebUID IsNot Nothing Then
                ' Client IDs come from the row security data for WebUID, reduced to distinct
                ' values.
                clientids = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)
            End If

            If WebUID IsNot Nothing Then

                Dim filteredrows As IEnumerable(Of DataRow)

                Try
                    ' A row is kept when its CLIENTID is null or appears in clientids; e.g. with
                    ' clientids {5, 7}, rows with CLIENTID 5, 9 and null keep 5 and null.
                    filteredrows = From row In MasterData
                                   Where (Not WebUID.HasValue) OrElse (Not row.Field(Of Integer?)(Fields.CLIENTID).HasValue) OrElse (clientids.Contains(row.Field(Of Integer?)(Fields.CLIENTID)))
                                   Select row
                Catch e As Exception
                    Throw New Exception("Linq filtering exception for TaxPFICSale", e)
                End Try

                ' CopyToDataTable throws on an empty sequence, so when nothing matches the result
                ' is an empty Clone with the same columns.
                If filteredrows IsNot Nothing AndAlso filteredrows.Count > 0 Then
                    rs.MasterData = filteredrows.CopyToDataTable
                Else
                    rs.MasterData = MasterData.Clone
                End If

            Else
                'return all items where securing not applicable
                rs.MasterData = MasterData.Copy
            End If

            Return rs

        End Function

    End Class

    ''' <summary>
    ''' These are Public module fields, so the names are assignable variables rather than constants;
    ''' ApplyLinq reads CLIENTID from here to find the client column.
    ''' </summary>
    Public Module Fields

        'Column Names
        Public CLIENTID As String = "CLIENTID"
        Public PURCHASEVALUE As String = "PURCHASEVALUE"
        Public SALEDATE As String = "SALEDATE"
        Public SALENOOFUNITS As String = "SALENOOFUNITS"
        Public SALEVALUE As String = "SALEVALUE"
        Public SOLDINFULLYNANSWERID As String = "SOLDINFULLYNANSWERID"
        Public TAXPFICID As String = "TAXPFICID"
        Public TAXPFICSALEID As String = "TAXPFICSALEID"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
        Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"

        'Calculated column fields
        Public TAXPFICSALEFULLNAME As String = "TAXPFICSALEFULLNAME"
        Public MARKTOMARKET_ISNOTNO As String = "MARKTOMARKET_ISNOTNO"
        Public MARKTOMARKET_ISNO As String = "MARKTOMARKET_ISNO"
        Public TAXPFICFULLNAME As String = "TAXPFICFULLNAME"

    End Module

End Namespace
