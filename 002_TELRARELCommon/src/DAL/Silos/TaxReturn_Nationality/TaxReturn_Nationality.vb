' Holds cached tax return nationality rows keyed by an optional TaxReturnID, plus the column names
' used to read them. The cache item builds its stored-procedure parameters on demand. ApplyLinq
' hands each caller a separate copy of the cached table. When a WebUID is given, that copy keeps
' only rows whose CLIENTID is among the client IDs the user's row security allows. The Fields
' module supplies the column-name keys that the filter and callers pass to DataRow.Field.
Imports Microsoft.Data
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.TaxReturn_Nationality

    Public Class CacheItem
        Inherits TELRAREL.Common.DAL.Framework.CacheItem

#Region " Properties "

        ' 2025/02/21, AD-7 Populate Tax Year column 
        Public Property TaxReturnID As Integer?
#End Region


#Region " SQLParameters and LinqParameters "

        ' SQL Parameters
        Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)
            Get
                ' Each read builds a new list with new SqlParameter objects, so one CacheItem can
                ' feed several commands. An SqlParameter already in one command's collection
                ' cannot be added to another. A Nothing TaxReturnID is handed to ParameterHelper
                ' unchanged.
                Return New List(Of SqlClient.SqlParameter) From {
                ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
                }
            End Get
        End Property

        ' LINQ Parameters
        Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
            Get
                ' Starts from the SQL parameter set and adds nothing else, so both properties
                ' carry the same single TaxReturnID parameter, built afresh on each read.
                Dim params As New List(Of SqlClient.SqlParameter)
                params.AddRange(SQLParameters)

                Return params
            End Get
        End Property

#End Region

#Region " Constructors "
        Public Sub New()

        End Sub
        ''' <summary>
        ''' Sets only TaxReturnID; ApplyLinq copies the cache metadata onto the new item separately.
        ''' </summary>
        Public Sub New(TaxReturnID As Integer?)

            Me.TaxReturnID = TaxReturnID

        End Sub
#End Region

#Region "ApplyLinq"
        ''' <summary>
        ''' Applies LINQ to the CacheItem according to the parameter values.
        ''' Row security is applied unless WebUID is absent.
        ''' </summary>
        Public Function ApplyLinq(WebUID As Integer?) As CacheItem

            ' Apply Row Security
            Dim rowSecurityClientIDs As New List(Of Integer?)
            ' Reduces the user's row-security entries to their distinct CLIENTID values. Without a
            ' WebUID the list stays empty and is never consulted.
            If WebUID.HasValue Then
                rowSecurityClientIDs = TELRAREL.Common.Helpers.GeneralHelpers.DistinctValues(Of Integer?)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)
            End If

            ' Attempt the LINQ
            Dim dt As DataTable
            If WebUID.HasValue Then
                Dim results As IEnumerable(Of DataRow)
                Try
                    ' Rows with a null CLIENTID always pass, so only rows tied to a client outside
                    ' the user's list are dropped. The WebUID test inside the Where is always true
                    ' in this branch.
                    Dim query = From row In MasterData
                                Where If(WebUID.HasValue AndAlso row.Field(Of Integer?)(Fields.CLIENTID).HasValue, rowSecurityClientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True)
                                Select row
                    results = query
                Catch linqex As Exception
                    Throw New Exception("Linq filtering exception for TaxReturn_Nationality", linqex)
                End Try

                ' CopyToDataTable throws on an empty sequence, so an empty result gets Clone
                ' instead, which keeps the columns with no rows. For example, a user allowed
                ' clients 4 and 9, with every row belonging to client 7, gets a zero-row table
                ' with the same schema.
                If results IsNot Nothing AndAlso results.Count > 0 Then
                    dt = results.CopyToDataTable()
                Else
                    dt = MasterData.Clone() ' No rows found, so set dt as a clone
                End If
            Else
                ' Copy duplicates both schema and rows, so even unfiltered callers get their own
                ' DataRows.
                dt = MasterData.Copy() ' No security so just copy the DataTable
            End If

            ' 2025/02/26 fixing an issue where the calling apps would modify the data in cache
            '   Now each call to LinqApply will return new DataRows based on the CacheItems
            Dim newCacheItem As New CacheItem(TaxReturnID)
            ' Carries over the cached item's ID, expiry, procedure, names and max-rows flag, so
            ' the returned item reports the same metadata while owning only its new table.
            newCacheItem.CacheItemID = CacheItemID
            newCacheItem.CacheExpiryMins = CacheExpiryMins
            newCacheItem.ExpiryDateTime = ExpiryDateTime
            newCacheItem.ProcName = ProcName
            newCacheItem.RootName = RootName
            newCacheItem.RootDisplayName = RootDisplayName
            newCacheItem.IsMaxRows = IsMaxRows
            newCacheItem.MasterData = dt

            Return newCacheItem

        End Function
#End Region


    End Class

    ''' <summary>
    ''' Column names of the nationality result set, used as keys for DataRow.Field lookups such as
    ''' the CLIENTID filter above.
    ''' </summary>
    Public Module Fields

#Region " Property Constants "
        Public GREENCARDYNANSWERID As String = "GREENCARDYNANSWERID"
        Public NATIONALITYCOUNTRY1ID As String = "NATIONALITYCOUNTRY1ID"
        Public NATIONALITYCOUNTRY2ID As String = "NATIONALITYCOUNTRY2ID"
        Public NATIONALITYCOUNTRY3ID As String = "NATIONALITYCOUNTRY3ID"
        Public NATIONALITYTYPEID As String = "NATIONALITYTYPEID"
        Public TAXRETURNID As String = "TAXRETURNID"          ' 2025/03/07, added column
        Public USINCOMEYNANSWERID As String = "USINCOMEYNANSWERID"
        ''' <summary>
        ''' ApplyLinq's row-security filter reads this column.
        ''' </summary>
        Public CLIENTID As String = "CLIENTID"
        Public VISATYPEID As String = "VISATYPEID"
        Public TAXYEAR As String = "TAXYEAR"
        Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
        Public EXPATRIATEDYNANSWERID As String = "EXPATRIATEDYNANSWERID"
        Public LIVEDUSENDDATE As String = "LIVEDUSENDDATE"
        Public LIVEDUSSTARTDATE As String = "LIVEDUSSTARTDATE"
        Public LIVEDUSYNANSWERID As String = "LIVEDUSYNANSWERID"
        Public VERSIONNO As String = "VERSIONNO"
        Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
        Public WINSCREENID As String = "WINSCREENID"
        Public USERDEPENDENTYNANSWERID As String = "USERDEPENDENTYNANSWERID"
        Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
        Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"
        Public ISPROFORMANATIONALITY As String = "ISPROFORMANATIONALITY"
        Public VISATYPETEXT As String = "VISATYPETEXT"    ' 2025/06/24, Bug fix (Telrarel - Nationality > Visa Type is not displayed)
#End Region

    End Module

End Namespace
