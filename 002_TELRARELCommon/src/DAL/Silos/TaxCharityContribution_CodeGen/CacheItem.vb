' Carries one cached result of the TaxCharityContribution_CodeGen query, keyed by TaxReturnID, and
' turns it into filtered copies. SQLParameters supplies the stored procedure's only input, while
' ApplyLinq applies the two fair-market-value flags in memory to a new CacheItem so the cached
' MasterData stays untouched.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Helpers.ParameterHelper

Namespace DAL.Silos.TaxCharityContribution_CodeGen

    Public Class CacheItem
        Inherits TELRAREL.Common.DAL.Framework.CacheItem

        Public Property TaxReturnID As Integer?

        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                ' Built fresh on every read, so each caller gets SqlParameter objects it can add
                ' to its own command.
                Return New List(Of SqlParameter) From {CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)}
            End Get
        End Property

        Public Property IsFairMarketValue5000OrLess As Boolean

        Public Property IsFairMarketValueGreatThan5000 As Boolean

        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                ' Holds the two flags as bit parameters followed by the TaxReturnID parameter from
                ' SQLParameters.
                Dim parameters As New List(Of SqlParameter) From {CreateParameter("IsFairMarketValue5000OrLess", SqlDbType.Bit, ParameterDirection.Input, IsFairMarketValue5000OrLess), CreateParameter("IsFairMarketValueGreatThan5000", SqlDbType.Bit, ParameterDirection.Input, IsFairMarketValueGreatThan5000)}
                parameters.AddRange(SQLParameters)
                Return parameters
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(ByVal TaxReturnID As Integer?)
            Me.TaxReturnID = TaxReturnID
        End Sub

        ''' <summary>
        ''' QueryTimeout, MaxRows and Parameters are not copied to the new item.
        ''' </summary>
        Public Function ApplyLinq(ByVal IsFairMarketValue5000OrLess As Boolean, ByVal IsFairMarketValueGreatThan5000 As Boolean) As CacheItem
            Dim newItem As New CacheItem(TaxReturnID)
            newItem.IsFairMarketValue5000OrLess = IsFairMarketValue5000OrLess
            newItem.IsFairMarketValueGreatThan5000 = IsFairMarketValueGreatThan5000
            newItem.CacheItemID = CacheItemID
            newItem.CacheExpiryMins = CacheExpiryMins
            newItem.ExpiryDateTime = ExpiryDateTime
            newItem.ProcName = ProcName
            newItem.RootName = RootName
            newItem.RootDisplayName = RootDisplayName
            newItem.IsMaxRows = IsMaxRows

            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                Dim rows As IEnumerable(Of DataRow)
                Try
                    ' A flag that is False imposes nothing and its column is never read; a True
                    ' flag keeps only rows whose matching Boolean column is True. Example:
                    ' 5000OrLess True and GreatThan5000 False keeps rows with
                    ' ISFAIRMARKETVALUE5000ORLESS set, while both True needs both columns True.
                    rows = From row In MasterData.AsEnumerable()
                           Where (Not newItem.IsFairMarketValue5000OrLess OrElse (newItem.IsFairMarketValue5000OrLess AndAlso row.Field(Of Boolean)(Fields.ISFAIRMARKETVALUE5000ORLESS))) AndAlso
                                 (Not newItem.IsFairMarketValueGreatThan5000 OrElse (newItem.IsFairMarketValueGreatThan5000 AndAlso row.Field(Of Boolean)(Fields.ISFAIRMARKETVALUEGREATTHAN5000)))
                           Select row
                    ' ToList runs the query here, so a DBNull or missing column, which Field(Of
                    ' Boolean) cannot read, surfaces as the wrapped exception below.
                    rows = rows.ToList()
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for TaxCharityContribution_CodeGen", ex)
                End Try
                If rows IsNot Nothing AndAlso rows.Count() > 0 Then
                    newItem.MasterData = rows.CopyToDataTable()
                Else
                    ' Clone keeps the columns with no rows, so an empty match still has the
                    ' schema.
                    newItem.MasterData = MasterData.Clone()
                End If
            Else
                newItem.MasterData = MasterData.Copy()
            End If
            Return newItem
        End Function

    End Class

End Namespace
