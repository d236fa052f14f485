' Holds one cached result for a single property improvement, keyed by its nullable ID, on top of
' the shared framework cache item. SQLParameters turns the key into the stored-procedure
' parameter. ApplyLinq returns a per-user copy of the cached rows. It filters MasterData by the
' client IDs that the row-security data gives for a web user, so the shared cached item itself is
' never narrowed.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.DataRowExtensions
Imports TELRAREL.Common.BLL
Imports TELRAREL.Common.Helpers.Code
Imports TELRAREL.Common.Helpers.Code.General
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Silos.TaxCapitalGainPropertyImprovement
Imports TELRAREL.Common.DAL.Helpers.ParameterHelper
Imports SqlClient = Microsoft.Data.SqlClient

#Region "CacheItem"
Namespace DAL.Silos.TaxCapitalGainPropertyImprovement
    ''' <summary>
    ''' The base class supplies MasterData, the expiry settings and the proc/root metadata used
    ''' below.
    ''' </summary>
    Public Class CacheItem
        Inherits Common.DAL.Framework.CacheItem

#Region "Properties"
        ''' <summary>
        ''' Nothing is passed through as the parameter value, so the key may be left unset.
        ''' </summary>
        Public Property TaxCapitalGainPropertyImprovementID As Integer?

        ''' <summary>
        ''' Each read calls CreateParameter again, giving a one-item list with the ID as an Int
        ''' input parameter.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim params As New List(Of SqlClient.SqlParameter) From
                    {
                        CreateParameter("TaxCapitalGainPropertyImprovementID", SqlDbType.Int, ParameterDirection.Input, TaxCapitalGainPropertyImprovementID)
                    }
                Return params
            End Get
        End Property

        ''' <summary>
        ''' Returns a new list holding the same parameters as SQLParameters; no extra filter
        ''' parameters are added here.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim params As New List(Of SqlClient.SqlParameter)
                params.AddRange(SQLParameters)
                Return params
            End Get
        End Property
#End Region

#Region "Constructors"
        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal TaxCapitalGainPropertyImprovementID As Integer?)
            MyBase.New()
            Me.TaxCapitalGainPropertyImprovementID = TaxCapitalGainPropertyImprovementID
        End Sub
#End Region

#Region "LINQ"
        ''' <summary>
        ''' Builds a new item carrying the same key and metadata, so callers can filter without
        ''' touching the cached original.
        ''' </summary>
        Public Function ApplyLinq(ByVal WebUID As Integer?) As CacheItem
            '
            ' create new item
            ' 
            Dim Item = New CacheItem(TaxCapitalGainPropertyImprovementID:=TaxCapitalGainPropertyImprovementID)
            '
            ' copy over meta data
            ' 
            Item.CacheItemID = CacheItemID
            Item.CacheExpiryMins = CacheExpiryMins
            Item.ExpiryDateTime = ExpiryDateTime
            Item.ProcName = ProcName
            Item.RootName = RootName
            Item.RootDisplayName = RootDisplayName
            Item.IsMaxRows = IsMaxRows
            '
            ' apply WebUID filter   
            '
            Dim MyWebUIDClientIDs As New List(Of Integer?)
            ' The allowed client IDs are the distinct CLIENTID values in the row-security data for
            ' this web user; with no WebUID the list stays empty and is never used.
            If WebUID.HasValue Then
                MyWebUIDClientIDs = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, Silos.RowSecurity.Fields.CLIENTID)
            End If
            '
            ' apply user and module access filters
            ' 
            If WebUID.HasValue Then
                Dim ixs As IEnumerable(Of DataRow)
                Try
                    ' Keeps a row when its CLIENTID is null or is in the user's list; for example,
                    ' with allowed IDs {5, 7}, rows with CLIENTID 5, 9 and null keep 5 and null.
                    ixs = From row In MasterData
                          Where If(WebUID.HasValue, If((row).Field(Of Integer?)(Fields.CLIENTID).HasValue, MyWebUIDClientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True), True)
                          Select row
                Catch ex As Exception
                    ' Wraps the error so the message names this silo, with the cause kept as the
                    ' inner exception.
                    Throw New Exception(message:="Linq filtering exception for TaxCapitalGainPropertyImprovement", innerException:=ex)
                End Try
                '
                ' apply Linq expression if there are row matches
                ' 
                If ixs IsNot Nothing AndAlso ixs.Count > 0 Then
                    ' CopyToDataTable needs at least one row, which is why the empty case is
                    ' handled separately.
                    Item.MasterData = ixs.CopyToDataTable
                Else
                    '
                    ' apply Linq expression for no row matches
                    ' 
                    Item.MasterData = MasterData.Clone
                End If
            Else
                ' With no user given, the item gets a full copy of the schema and rows,
                ' unfiltered.
                Item.MasterData = MasterData.Copy
            End If
            '
            ' return new item
            ' 
            Return Item
        End Function


#End Region

    End Class
End Namespace
#End Region
