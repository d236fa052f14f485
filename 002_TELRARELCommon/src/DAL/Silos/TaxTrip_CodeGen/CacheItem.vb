' Holds one cached result set for the TaxTrip_CodeGen procedure, keyed by TaxReturnID, and derives
' filtered views of it in memory. SQLParameters supplies the database call's only parameter.
' LinqParameters adds the IsSpouse and IsTaxPayer flags, which ApplyLinq applies instead of
' querying again. ApplyLinq builds a fresh item that carries the source's cache metadata and a new
' table, so the source's unfiltered MasterData is left as it was.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxTrip_CodeGen
Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem

    Private _TaxReturnID As Integer?
    Property TaxReturnID As Integer?
        Get
            Return _TaxReturnID
        End Get
        Set(value As Integer?)
            _TaxReturnID = value
        End Set
    End Property

    ''' <summary>
    ''' Rebuilt on every read, so it always reflects the current TaxReturnID.
    ''' </summary>
    ReadOnly Property SQLParameters() As List(Of SqlParameter)
        Get
            Dim result = New List(Of SqlParameter)
            result.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
            Return result
        End Get
    End Property

    Private _IsSpouse As Boolean
    Property IsSpouse As Boolean
        Get
            Return _IsSpouse
        End Get
        Set(value As Boolean)
            _IsSpouse = value
        End Set
    End Property

    Private _IsTaxPayer As Boolean
    Property IsTaxPayer As Boolean
        Get
            Return _IsTaxPayer
        End Get
        Set(value As Boolean)
            _IsTaxPayer = value
        End Set
    End Property

    ReadOnly Property LinqParameters() As List(Of SqlParameter)
        Get
            Dim result = New List(Of SqlParameter) From {ParameterHelper.CreateParameter("IsSpouse", SqlDbType.Bit, ParameterDirection.Input, IsSpouse), ParameterHelper.CreateParameter("IsTaxPayer", SqlDbType.Bit, ParameterDirection.Input, IsTaxPayer)}
            result.AddRange(SQLParameters)
            Return result
        End Get
    End Property

    Sub New()
        MyBase.New()
    End Sub

    Sub New(TaxReturnID As Integer?)
        MyBase.New()
        Me.TaxReturnID = TaxReturnID
    End Sub

    ''' <summary>
    ''' A false flag places no restriction, while a true flag keeps only rows whose matching column
    ''' is True; e.g. IsSpouse=True, IsTaxPayer=False keeps the spouse rows whatever their
    ''' ISTAXPAYER value.
    ''' </summary>
    Function ApplyLinq(IsSpouse As Boolean, IsTaxPayer As Boolean) As CacheItem
        Dim result = New CacheItem(TaxReturnID)
        result.IsSpouse = IsSpouse
        result.IsTaxPayer = IsTaxPayer
        result.CacheItemID = CacheItemID
        result.CacheExpiryMins = CacheExpiryMins
        result.ExpiryDateTime = ExpiryDateTime
        result.ProcName = ProcName
        result.RootName = RootName
        result.RootDisplayName = RootDisplayName
        result.IsMaxRows = IsMaxRows

        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            Dim data As IEnumerable(Of DataRow)
            Try
                data = From row As DataRow In MasterData Where (Not IsSpouse OrElse If(IsSpouse, row.Field(Of Boolean)(Fields.ISSPOUSE) = True, False)) AndAlso (Not IsTaxPayer OrElse If(IsTaxPayer, row.Field(Of Boolean)(Fields.ISTAXPAYER) = True, False))
                ' Forces the deferred query to run inside the Try, so an error raised while
                ' reading a row's Boolean column is wrapped here rather than surfacing later.
                data = data.ToList()
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for TaxTrip_CodeGen", ex)
            End Try

            ' CopyToDataTable fails on an empty sequence, so when nothing matches, an empty table
            ' with the same columns is returned instead.
            If data IsNot Nothing AndAlso data.Count > 0 Then
                result.MasterData = data.CopyToDataTable
            Else
                result.MasterData = MasterData.Clone
            End If
        Else
            result.MasterData = MasterData.Copy  'There are no linq parameters that will affect the resulting data table so don't clone just copy
        End If

        Return result
    End Function


End Class
End Namespace
