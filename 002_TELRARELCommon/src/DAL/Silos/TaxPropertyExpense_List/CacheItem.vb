Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Helpers.ParameterHelper

Namespace DAL.Silos.TaxPropertyExpense_List
Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem

#Region "Declarations"

    Private _TaxPropertyID As Integer?
    Public Property TaxPropertyID() As Integer?
        Get
            Return Me._TaxPropertyID
        End Get
        Set(ByVal value As Integer?)
            Me._TaxPropertyID = value
        End Set
    End Property

    Private _TaxReturnID As Integer?
    Public Property TaxReturnID() As Integer?
        Get
            Return Me._TaxReturnID
        End Get
        Set(ByVal value As Integer?)
            Me._TaxReturnID = value
        End Set
    End Property

#End Region

#Region "Properties"

    ' SQLParameters property to return a generic list of SqlParameter objects based on your parameter declarations above.
    ' This property becomes very important when you expose your Linq filtering parameters (as per the next property) to ensure
    ' you expose the same parameters which Linq filters on to SQL.
    Public ReadOnly Property SQLParameters() As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            ' Parameter names come from the property names, so renaming either property also
            ' renames the parameter sent to the stored procedure.
            Return New List(Of Microsoft.Data.SqlClient.SqlParameter) From {
                CreateParameter(NameOf(TaxPropertyID), System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, TaxPropertyID),
                CreateParameter(NameOf(TaxReturnID), System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, TaxReturnID)
        }
        End Get
    End Property

    ' LinqParameters property to store those parameters which should be matched up against corresponding column values when filtering by Linq.
    ' We expect to Linq Filter on SPROC parameter matches, to filter out those rows which Linq will not otherwise have filtered out.
    Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Dim ParamList As New List(Of Microsoft.Data.SqlClient.SqlParameter)
            ' This list mirrors SQLParameters, so it always holds two entries and ApplyLinq always
            ' takes its filtering branch.
            ParamList.AddRange(Me.SQLParameters)
            Return ParamList
        End Get
    End Property

#End Region

#Region "Constructors"

    ' Parameterless constructor declared for the cases where an instance of this class is created and the
    ' values assigned to it directly.
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal TaxPropertyID As Integer?,
                   ByVal TaxReturnID As Integer?)
        MyBase.New()

        Me.TaxPropertyID = TaxPropertyID
        Me.TaxReturnID = TaxReturnID
    End Sub

#End Region


    ''' <summary>
    ''' Returns a new cache item with only the rows for the given property, or all rows when the
    ''' argument is Nothing. The source item's table is not changed.
    ''' </summary>
    Public Overloads Function ApplyLinq(ByVal TaxPropertyID As Integer?) As CacheItem
        Dim FilteredCacheItem As New CacheItem(Me.TaxPropertyID,
                                               Me.TaxReturnID)
        With FilteredCacheItem
            ' Replaces the property ID copied from this item with the filter value, so the
            ' result's parameters describe its rows. TaxReturnID stays as in the source.
            .TaxPropertyID = TaxPropertyID
            .CacheItemID = Me.CacheItemID
            .CacheExpiryMins = Me.CacheExpiryMins
            .ExpiryDateTime = Me.ExpiryDateTime
            .ProcName = Me.ProcName
            .RootName = Me.RootName
            .RootDisplayName = Me.RootDisplayName
            .IsMaxRows = Me.IsMaxRows

            If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
                ' Inside the query, TaxPropertyID is the method argument, not the property. A row
                ' with a null TAXPROPERTYID gives a null comparison and is dropped when a filter
                ' value is given.
                Dim LinqCacheItemData As IEnumerable(Of DataRow)
                Try
                    ' Filter your data on each of the values of each Linq parameter.
                    LinqCacheItemData = From row In Me.MasterData
                                        Where (If(TaxPropertyID Is Nothing, True, row.Field(Of Integer?)(Fields.TAXPROPERTYID) = TaxPropertyID))
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for TaxPropertyExpense_List", ex)
                End Try

                ' CopyToDataTable throws on an empty sequence, so no match falls back to Clone:
                ' same columns, no rows.
                If Not LinqCacheItemData Is Nothing AndAlso LinqCacheItemData.Count > 0 Then
                    .MasterData = LinqCacheItemData.CopyToDataTable
                Else
                    .MasterData = Me.MasterData.Clone
                End If
            Else
                .MasterData = Me.MasterData.Copy
            End If
        End With
        Return FilteredCacheItem
    End Function

End Class
End Namespace
