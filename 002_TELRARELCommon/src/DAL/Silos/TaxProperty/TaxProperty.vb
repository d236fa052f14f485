' Holds one cached result set keyed by a nullable TaxPropertyID, and derives from it per-user
' copies limited by row security. The key supplies the single stored-procedure parameter through
' SQLParameters, and the base class holds the loaded rows in MasterData. ApplyLinq reads
' MasterData and returns a new item carrying the same cache metadata but its own table, so later
' edits by a caller never reach the cached rows. The Fields module supplies the column names used
' to read those rows.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.SPCaller
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.TransferObjects
Imports TELRAREL.Common.TransferObjects.ExecutingContext
Imports TELRAREL.Common.TransferObjects.Framework

Namespace DAL.Silos.TaxProperty

    Public Class CacheItem

        Inherits Framework.CacheItem

        Property TaxPropertyID As Integer?

        ''' <summary>
        ''' A new list is built on every read, holding one Int input parameter named TaxPropertyID
        ''' that carries the current key value.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                    Helpers.ParameterHelper.CreateParameter("TaxPropertyID", SqlDbType.Int, ParameterDirection.Input, TaxPropertyID)
                }
            End Get
        End Property

        ''' <summary>
        ''' Holds only the SQL parameters. The client filter in ApplyLinq adds no parameter of its
        ''' own.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)

            Get

                Dim params As New List(Of SqlParameter)

                params.AddRange(SQLParameters)

                Return params

            End Get

        End Property

        Public Sub New()
        End Sub

        Public Sub New(TaxPropertyID As Integer?)
            Me.TaxPropertyID = TaxPropertyID
        End Sub

        Public Function ApplyLinq(WebUID As Integer?) As CacheItem

            ' The copy keeps the key and all cache metadata but leaves MasterData unset until one
            ' of the branches below fills it with a new table.
            Dim item As New CacheItem(TaxPropertyID)

            item.CacheItemID = CacheItemID
            item.CacheExpiryMins = CacheExpiryMins
            item.ExpiryDateTime = ExpiryDateTime
            item.ProcName = ProcName
            item.RootName = RootName
            item.RootDisplayName = RootDisplayName
            item.IsMaxRows = IsMaxRows

            Dim clientIDs As New List(Of Integer?)

            If WebUID.HasValue Then
                ' Only the distinct CLIENTID values from the row-security data for this web user
                ' are kept; these are the clients whose rows the user may see.
                clientIDs = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)
            End If

            If WebUID.HasValue Then

                Dim data As IEnumerable(Of DataRow)

                Try

                    ' A row is kept when its CLIENTID is null or is in the user's list. For
                    ' example, with allowed IDs {5, 7}, rows with CLIENTID 5, 9 and null keep 5
                    ' and null and drop 9.
                    data = From row In MasterData
                           Where Not WebUID.HasValue OrElse Not row.Field(Of Integer?)(Fields.CLIENTID).HasValue OrElse clientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID))
                           Select row

                Catch ex As Exception

                    Throw New Exception("Linq filtering exception for TaxProperty", ex)

                End Try

                ' Counting and CopyToDataTable each run the query over MasterData.
                If data IsNot Nothing AndAlso data.Count > 0 Then

                    item.MasterData = data.CopyToDataTable

                Else

                    ' When no row passes, Clone returns the same columns with no rows, so callers
                    ' still get a usable schema rather than nothing.
                    item.MasterData = MasterData.Clone

                End If

            Else

                ' With no web user there is no filtering, and every row is copied into a new
                ' table.
                item.MasterData = MasterData.Copy

            End If

            Return item

        End Function

    End Class

    ''' <summary>
    ''' Column names used as keys when reading rows. Only CLIENTID is read in this file, by the
    ''' filter in ApplyLinq.
    ''' </summary>
    Public Module Fields
        Public CONVERTTORENTDATE As String = "CONVERTTORENTDATE"
        Public CURRENTVALUE As String = "CURRENTVALUE"
        Public LANDVALUE As String = "LANDVALUE"
        Public OTHERINCOMEAMT As String = "OTHERINCOMEAMT"
        Public OWNERSHIPPERCENT As String = "OWNERSHIPPERCENT"
        Public PROPERTYADDRESSID As String = "PROPERTYADDRESSID"
        Public PURCHASEPRICE As String = "PURCHASEPRICE"
        Public RENTAMT As String = "RENTAMT"
        Public RENTDAYS As String = "RENTDAYS"
        Public RESIDENTDAYS As String = "RESIDENTDAYS"
        Public SHAREDOWNERSHIPYNANSWERID As String = "SHAREDOWNERSHIPYNANSWERID"
        Public TAXPROPERTYID As String = "TAXPROPERTYID"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public PROPERTYSHORTADDRESS As String = "PROPERTYSHORTADDRESS"
        Public CURRENCYID As String = "CURRENCYID"
        Public OTHERRELATIONSHIPTEXT As String = "OTHERRELATIONSHIPTEXT"
        Public TAXRELATIONSHIPID As String = "TAXRELATIONSHIPID"
        Public PROPERTYFULLADDRESS As String = "PROPERTYFULLADDRESS"
        Public CLIENTID As String = "CLIENTID"
        Public EVERRENTEDYNANSWERID As String = "EVERRENTEDYNANSWERID"
        Public COUNTRYID_ISUK As String = "COUNTRYID_ISUK"
        Public PROPERTYIMPROVEMENTYNANSWERID As String = "PROPERTYIMPROVEMENTYNANSWERID"
        Public TSJTYPEID As String = "TSJTYPEID"
        Public PROPERTYEXPENSEDOCYNANSWERID As String = "PROPERTYEXPENSEDOCYNANSWERID"
        Public VERSIONNO As String = "VERSIONNO"
        Public HASBEENRENTED As String = "HASBEENRENTED"
        Public INCLSPOUSE_ISNO As String = "INCLSPOUSE_ISNO"
        Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
        Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
        Public PROPERTYEXPENSEYNANSWERID As String = "PROPERTYEXPENSEYNANSWERID"
        Public ISVERSION1 As String = "ISVERSION1"
        Public HASNOPROPERTYADDRESSID As String = "HASNOPROPERTYADDRESSID"
        Public HASPROPERTYADDRESSID As String = "HASPROPERTYADDRESSID"
        Public USDCURRENTVALUE As String = "USDCURRENTVALUE"
        Public USDLANDVALUE As String = "USDLANDVALUE"
        Public USDOTHERINCOMEAMT As String = "USDOTHERINCOMEAMT"
        Public USDPURCHASEPRICE As String = "USDPURCHASEPRICE"
        Public USDRENTAMT As String = "USDRENTAMT"
        Public PRIORYEAROTHERINCOMEAMTUSD As String = "PRIORYEAROTHERINCOMEAMTUSD"
        Public PRIORYEARRENTAMTUSD As String = "PRIORYEARRENTAMTUSD"
        Public HASPROFORMADATA As String = "HASPROFORMADATA"
        Public HASBEENRENTEDANDNOPROFORMADATA As String = "HASBEENRENTEDANDNOPROFORMADATA"
        Public EXCHANGERATE As String = "EXCHANGERATE"
        Public PURCHASEDATE As String = "PURCHASEDATE"
        Public COMPOSITECONVERTTORENTEXCHANGERATEDATETEXT As String = "COMPOSITECONVERTTORENTEXCHANGERATEDATETEXT"
        Public COMPOSITEPURCHASEEXCHANGERATEDATETEXT As String = "COMPOSITEPURCHASEEXCHANGERATEDATETEXT"
        Public EXCHANGERATETEXT As String = "EXCHANGERATETEXT"
    End Module

End Namespace
