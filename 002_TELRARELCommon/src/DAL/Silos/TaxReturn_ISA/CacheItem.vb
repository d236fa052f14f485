' Holds a cached result set of tax-return ISA rows and the single TaxReturnID parameter used to
' fetch it. ApplyLinq produces a per-user copy of the cached rows. Rows are restricted by CLIENTID
' to the clients that row security returns for the given WebUID. The Fields module supplies the
' column names the filter and callers index rows by.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports System.Data

Namespace DAL.Silos.TaxReturn_ISA
    Public Class CacheItem
        Inherits DAL.Framework.CacheItem
        ''' <summary>
        ''' Sent to the stored procedure as the only input parameter; it may be Nothing.
        ''' </summary>
        Public Property TaxReturnID As Integer?
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
            }
            End Get
        End Property

        ''' <summary>
        ''' Returns a new list each time, so callers can add to it without changing SQLParameters.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim Return_LinqParameters As New List(Of SqlParameter)
                Return_LinqParameters.AddRange(SQLParameters)
                Return Return_LinqParameters
            End Get
        End Property

        Public Sub New()

        End Sub

        Public Sub New(
                      TaxReturnID As Integer?
                      )
            Me.TaxReturnID = TaxReturnID

        End Sub


#Region "Apply LINQ"
        ''' <summary>
        ''' Returns a new CacheItem that carries this item's metadata and keeps this item's
        ''' MasterData untouched; without a WebUID the whole table is copied unfiltered.
        ''' </summary>
        Public Function ApplyLinq(WebUID As Integer?) As CacheItem

            Dim CIOut As New CacheItem(TaxReturnID) With {.CacheItemID = CacheItemID, .CacheExpiryMins = CacheExpiryMins, .ExpiryDateTime = ExpiryDateTime, .ProcName = ProcName, .RootName = RootName, .RootDisplayName = RootDisplayName, .IsMaxRows = IsMaxRows}

            Dim Result As IEnumerable(Of DataRow)

#Region "CLIENTID"
            Dim CLIENTID_IDList As New List(Of Integer?)
            If WebUID.HasValue Then
                ' Collects the distinct CLIENTID values from the row-security data for this user;
                ' the filter below keeps rows whose client appears in this list.
                CLIENTID_IDList = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)
            End If
            If WebUID.HasValue Then
                Try
                    ' Keeps a row when its CLIENTID is null or is in the user's list; for example,
                    ' with list {4, 7}, rows with CLIENTID 4, 7 or null stay and a row with 9 is
                    ' dropped.
                    Result = From row As DataRow In MasterData Where If(WebUID.HasValue, If(row.Field(Of Integer?)(Fields.CLIENTID), Nothing), Nothing) Is Nothing OrElse (If(WebUID.HasValue, CLIENTID_IDList.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), Nothing)) Select row
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for TaxReturn_ISA", ex)
                End Try
            Else
                CIOut.MasterData = MasterData.Copy()
                Return CIOut
            End If
#End Region

            ' CopyToDataTable throws on an empty sequence, so when no row survives the table is
            ' cloned instead, giving the same columns with no rows.
            If Result IsNot Nothing AndAlso Result.Count > 0 Then
                CIOut.MasterData = Result.CopyToDataTable
            Else
                CIOut.MasterData = MasterData.Clone()
            End If

            Return CIOut

        End Function
#End Region

    End Class

#Region "Table Constants"
    ''' <summary>
    ''' Column names used with row.Field, matching the columns the procedure returns.
    ''' </summary>
    Public Module Fields
        Public CLIENTID As String = "CLIENTID"
        Public ISANOTES As String = "ISANOTES"
        Public ISATYPEID As String = "ISATYPEID"
        Public ISAYNANSWERID As String = "ISAYNANSWERID"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public TAXYEAR As String = "TAXYEAR"
        Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
        Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
        Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
        Public VERSIONNO As String = "VERSIONNO"
        Public WINSCREENID As String = "WINSCREENID"
        Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
        Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"
    End Module
#End Region

End Namespace
