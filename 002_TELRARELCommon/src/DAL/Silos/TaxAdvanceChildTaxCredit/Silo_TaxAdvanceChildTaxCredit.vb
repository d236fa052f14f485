' Holds cached result sets for one advance child tax credit record and filters them per web user.
' CacheExpiry empties the in-memory lists of this silo and of the related tax return silos, so
' later reads query the database again. CacheItem carries the record ID as a stored-procedure
' parameter and can return a per-user copy of its rows. Fields names the result columns, and
' CLIENTID is the one that filter uses.
Imports System.Data
Imports System.Reflection
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Models
Imports Microsoft.Data.SqlClient
Imports Newtonsoft.Json

Namespace DAL.Silos.TaxAdvanceChildTaxCredit

    Public Class CacheExpiry
        ''' <summary>
        ''' Empties nine cache lists, covering this record's own list, its list views and the tax
        ''' return question, screen and credit lists, so data derived from a saved record is fetched
        ''' fresh.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()
            RENNONOR.DataLayer.TaxAdvanceChildTaxCredit.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxAdvanceChildTaxCredit_List.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxAdvanceChildTaxCredit_SimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_AdvanceChildTaxCredit.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()
        End Sub

        ''' <summary>
        ''' Clears the same nine lists as the save path, so a deleted record leaves no cached rows
        ''' behind.
        ''' </summary>
        Public Shared Sub ExpireDeleteRelatedCache()
            RENNONOR.DataLayer.TaxAdvanceChildTaxCredit.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxAdvanceChildTaxCredit_List.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxAdvanceChildTaxCredit_SimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_AdvanceChildTaxCredit.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()
        End Sub

    End Class

    Public Class CacheItem
        Inherits Framework.CacheItem

#Region "Query Params"
        Property TaxAdvanceChildTaxCreditID As Integer?

        ''' <summary>
        ''' Built anew on each read from the current TaxAdvanceChildTaxCreditID, so changing the ID
        ''' changes the next query's parameter.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("TaxAdvanceChildTaxCreditID", SqlDbType.Int, ParameterDirection.Input, TaxAdvanceChildTaxCreditID)
                }
            End Get
        End Property
        ''' <summary>
        ''' Returns its own list holding the same parameters, so adding to it does not change what
        ''' SQLParameters returns.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim params As New List(Of SqlParameter)
                params.AddRange(SQLParameters)
                Return params
            End Get
        End Property
#End Region

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(TaxAdvanceChildTaxCreditID As Integer?)
            MyBase.New()
            Me.TaxAdvanceChildTaxCreditID = TaxAdvanceChildTaxCreditID
        End Sub

        ''' <summary>
        ''' Returns a new CacheItem with the same metadata and a separate table of rows. For a given
        ''' web user, the rows are limited to those whose CLIENTID is among the client IDs the
        ''' row-security lookup returns for that user.
        ''' </summary>
        Public Function ApplyLinq(ByVal WebUID As Integer?) As CacheItem

            Dim filteredCacheItem = New CacheItem(TaxAdvanceChildTaxCreditID) With {
                .CacheItemID = CacheItemID,
                .CacheExpiryMins = CacheExpiryMins,
                .ExpiryDateTime = ExpiryDateTime,
                .ProcName = ProcName,
                .RootName = RootName,
                .RootDisplayName = RootDisplayName,
                .IsMaxRows = IsMaxRows
            }

            Dim customerIDs As New List(Of Integer?)

            If WebUID.HasValue Then
                customerIDs = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, Silos.RowSecurity.Fields.CLIENTID)
            End If

            If WebUID.HasValue Then

                Dim filteredRows As IEnumerable(Of DataRow)

                Try
                    ' Rows with a null CLIENTID are kept for every user. For example, with allowed
                    ' IDs {4, 9}, rows with CLIENTID 4 or null stay and a row with CLIENTID 7 is
                    ' dropped.
                    filteredRows = From row In MasterData.AsEnumerable
                                   Where If(WebUID.HasValue AndAlso row.Field(Of Integer?)(Fields.CLIENTID).HasValue, customerIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True)
                                   Select row
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for TaxAdvanceChildTaxCredit", ex)
                End Try

                ' CopyToDataTable needs at least one row, so an empty result falls back to Clone,
                ' which gives the same columns with no rows.
                If filteredRows IsNot Nothing AndAlso filteredRows.Count > 0 Then
                    filteredCacheItem.MasterData = filteredRows.CopyToDataTable
                Else
                    filteredCacheItem.MasterData = MasterData.Clone()
                End If

            Else

                ' With no web user no filter applies, and Copy duplicates both schema and rows so
                ' the caller cannot alter the cached table.
                filteredCacheItem.MasterData = MasterData.Copy()

            End If

            Return filteredCacheItem

        End Function

    End Class

    Public Module Fields
        ''' <summary>
        ''' Column-name constants for the result set; ApplyLinq filters on CLIENTID.
        ''' </summary>
        Public CLIENTID As String = "CLIENTID"
        Public CREDITAMT As String = "CREDITAMT"
        Public CREDITDATE As String = "CREDITDATE"
        Public TAXADVANCECHILDTAXCREDITFULLNAME As String = "TAXADVANCECHILDTAXCREDITFULLNAME"
        Public TAXADVANCECHILDTAXCREDITID As String = "TAXADVANCECHILDTAXCREDITID"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
        Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
    End Module

End Namespace
