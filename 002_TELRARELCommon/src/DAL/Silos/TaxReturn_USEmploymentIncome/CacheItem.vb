' Holds one cached result set for a single TaxReturnID, on top of the inherited
' Framework.CacheItem members such as MasterData, CacheItemID and ExpiryDateTime. API.Get compares
' TaxReturnID to pick a cached item, runs SQLParameters against the stored procedure to fill
' MasterData, then calls ApplyLinq. ApplyLinq hands the caller a separate item whose table is a
' row-security-filtered copy, so the cached table itself is never changed.
Imports Microsoft.Data

Namespace DAL.Silos.TaxReturn_USEmploymentIncome
    Public Class CacheItem
        Inherits Framework.CacheItem

        ''' <summary>
        ''' Nothing is a valid key: API.Get matches it with ExactMatch, and it is sent to the
        ''' procedure as the TaxReturnID parameter value.
        ''' </summary>
        Public Property TaxReturnID As Integer? = Nothing


        Public Sub New()
        End Sub

        Public Sub New(TaxReturnID As Integer?)
            Me.TaxReturnID = TaxReturnID
        End Sub

        ''' <summary>
        ''' A new list and a new SqlParameter are built on each read, because a SqlParameter can
        ''' belong to only one SqlParameterCollection at a time; API.Get reads this property twice.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Return New List(Of SqlClient.SqlParameter) From {
                        DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
                       }
            End Get
        End Property

        ''' <summary>
        ''' Returns a separate list that currently holds the same single TaxReturnID parameter as
        ''' SQLParameters.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim result As New List(Of SqlClient.SqlParameter)
                result.AddRange(SQLParameters)
                Return result
            End Get
        End Property

        ''' <summary>
        ''' Apply LINQ filtering flagged for RowSecurity if ith has been applied
        ''' </summary>
        ''' <param name="WebUID"></param>
        ''' <returns></returns>
        Public Function ApplyLinq(WebUID As Integer?) As CacheItem

            ' The result is a new item, so the filtering below fills result.MasterData and leaves
            ' this item's cached MasterData as it is.
            Dim result As New CacheItem(TaxReturnID)

            'Copy CacheItem Properties
            result.CacheItemID = CacheItemID
            result.CacheExpiryMins = CacheExpiryMins
            result.ExpiryDateTime = ExpiryDateTime
            result.ProcName = ProcName
            result.RootName = RootName
            result.RootDisplayName = RootDisplayName
            result.IsMaxRows = IsMaxRows

            ' Stays empty when WebUID is Nothing; otherwise it holds the distinct CLIENTID values
            ' that RowSecurity returns for that user.
            Dim rowSecurityClientIDs As New List(Of Integer?)
            If WebUID IsNot Nothing Then
                rowSecurityClientIDs = Common.Helpers.GeneralHelpers.DistinctValues _
                    (Of Integer?) _
                        (Common.Helpers.RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)
            End If


            'Filter the data; either retrieve RowSecured records or clone based upon the parameters
            '=======================================================================================

            'ROWSECURITY
            If WebUID IsNot Nothing Then
                Dim tempFilteredRows As IEnumerable(Of DataRow)
                Try
                    'attemp to execute a linq statement which could fail because of Filter provided
                    Dim tempRowsEnumerable As EnumerableRowCollection(Of DataRow) = From row In MasterData
                                                                                    Where (WebUID.HasValue = False _
                                                                                    OrElse (row.Field(Of Integer?)(Fields.CLIENTID) Is Nothing OrElse
                                                       rowSecurityClientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID))))
                    ' The query is deferred, so the rows are only evaluated when Count and
                    ' CopyToDataTable run below. A row is kept if its CLIENTID is null or is in
                    ' the allowed list; for example, with allowed IDs {5, 7}, rows with CLIENTID
                    ' 5, 9 and null keep 5 and null.
                    tempFilteredRows = From row In tempRowsEnumerable Select row
                Catch ex As Exception
                    'catch the linq exception here and log meaningful info for troubleshooting
                    Throw New Exception("Linq filtering exception for TaxReturn_USEmploymentIncome", ex)
                End Try
                ' The Count check is needed because CopyToDataTable throws on an empty sequence;
                ' when no rows pass, Clone gives a table with the schema and no rows.
                If tempFilteredRows IsNot Nothing AndAlso tempFilteredRows.Count > 0 Then
                    result.MasterData = tempFilteredRows.CopyToDataTable
                Else
                    result.MasterData = MasterData.Clone
                End If
            Else
                ' Without a WebUID, no row filtering applies, and Copy gives the caller its own
                ' copy of the schema and all the data.
                result.MasterData = MasterData.Copy
            End If

            Return result

        End Function


    End Class

End Namespace
