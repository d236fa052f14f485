' Clears the cached result lists for tax property expenses, together with the lists marked as
' their dependants and dependents, and defines the cached result item keyed by a tax property
' expense ID. The two Shared expiry routines clear the same fifteen lists in the same order, so a
' save and a delete invalidate exactly the same caches. CacheItem builds the stored procedure
' parameter for its key. Its ApplyLinq method gives callers a row-security-filtered copy of
' MasterData rather than the cached table itself.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Silos
Imports SqlClient = Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxPropertyExpense

    Public Class CacheExpiry

        ''' <summary>
        ''' Clears every cached item in each listed list, not just the items for the saved record,
        ''' so none of these lists can serve rows from before the save. The lists and their order
        ''' match ExpireDeleteRelatedCache.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()
        
            'Dependants
            RENNONOR.DataLayer.TaxProperty.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxProperty_CodeGen.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxProperty_GridList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxProperty_SimpleList.CacheItemList.Clear()
            
            'Self here
            RENNONOR.DataLayer.TaxPropertyExpense.CacheItemList.Clear()
            
            'Dependents
            RENNONOR.DataLayer.TaxPropertyExpense_CodeGen.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxPropertyExpense_FullList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxPropertyExpense_List.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_PropertyExpense.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()
            RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList.Clear()
        End Sub
            
        ''' <summary>
        ''' Clears the same lists as ExpireSaveRelatedCache. A change to the dependency set in one
        ''' routine needs the same change in the other to keep save and delete consistent.
        ''' </summary>
        Public Shared Sub ExpireDeleteRelatedCache()
        
            'Dependants
            RENNONOR.DataLayer.TaxProperty.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxProperty_CodeGen.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxProperty_GridList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxProperty_SimpleList.CacheItemList.Clear()
            
            'Self here
            RENNONOR.DataLayer.TaxPropertyExpense.CacheItemList.Clear()
            
            'Dependents
            RENNONOR.DataLayer.TaxPropertyExpense_CodeGen.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxPropertyExpense_FullList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxPropertyExpense_List.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_PropertyExpense.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()
            RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList.Clear()
        End Sub
            
    End Class
    
            ''' <summary>
            ''' One cached result set, keyed by TaxPropertyExpenseID, which is also the only stored
            ''' procedure parameter.
            ''' </summary>
            Public Class CacheItem
            Inherits Framework.CacheItem
        
            Private _TaxPropertyExpenseID As Integer?
            Public Property TaxPropertyExpenseID As Integer?
                Get
                Return _TaxPropertyExpenseID
                End Get
                Set(value As Integer?)
                    _TaxPropertyExpenseID = value
                End Set
                End Property
            
            ''' <summary>
            ''' Builds a new list on each read, holding one Int input parameter named
            ''' TaxPropertyExpenseID; a Nothing key is passed to ParameterHelper as it is.
            ''' </summary>
            Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
                Get
                Return New List(Of SqlClient.SqlParameter) From {
        ParameterHelper.CreateParameter("TaxPropertyExpenseID", SqlDbType.Int, ParameterDirection.Input, TaxPropertyExpenseID)
}
                End Get
            End Property
            
    ''' <summary>
    ''' Returns a fresh list with the same parameters as SQLParameters; this item adds no extra
    ''' in-memory filter parameters.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim SQLParams = New List(Of SqlClient.SqlParameter)
            SQLParams.AddRange(SQLParameters)
            Return SQLParams
        End Get
    End Property
            Public Sub New()

        End Sub
        
            Public Sub New(TaxPropertyExpenseID As Integer?)
        Me.TaxPropertyExpenseID = TaxPropertyExpenseID
    End Sub
            
            ''' <summary>
            ''' Returns a new CacheItem that carries this item's metadata and its own copy of the
            ''' rows, so callers never hold the cached DataTable. With a WebUID, a row is kept when
            ''' its CLIENTID is null or is among the user's allowed CLIENTIDs. For example, if 5 and
            ''' 7 are allowed and the rows have CLIENTID 5, 9 and null, the 5 and null rows are
            ''' kept. Without a WebUID, every row is copied.
            ''' </summary>
            Public Function ApplyLinq(WebUID As Integer?) As CacheItem
            Dim FilteredRows As IEnumerable(Of Data.DataRow)
            Dim TempCacheItem As New CacheItem(TaxPropertyExpenseID) With
            {
                .CacheItemID = CacheItemID,
                .CacheExpiryMins = CacheExpiryMins,
                .ExpiryDateTime = ExpiryDateTime,
                .ProcName = ProcName,
                .RootName = RootName,
                .RootDisplayName = RootDisplayName,
                .IsMaxRows = IsMaxRows
            }

            Dim AC_RowIDs As New List(Of Integer?)
            
            'Apply row security
            If WebUID IsNot Nothing Then
                ' The allow list is made of the distinct CLIENTID values in the row-security data
                ' for this user; it stays empty when WebUID is Nothing.
                AC_RowIDs = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)
            End If

            If WebUID IsNot Nothing Then
                'Conflict checking required for this object (or one of its children)
                Try
                FilteredRows = From row In Me.MasterData
                            Where
                            If(WebUID IsNot Nothing,
                            If(row.Field(Of Integer?)(Fields.CLIENTID) Is Nothing, True, AC_RowIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID))), True)
                            Select row
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for TaxPropertyExpense", ex)
                End Try
                ' CopyToDataTable throws on an empty sequence, so an empty result is built with
                ' Clone, which keeps the cached columns but no rows.
                If FilteredRows IsNot Nothing AndAlso FilteredRows.Count > 0 Then
                    TempCacheItem.MasterData = FilteredRows.CopyToDataTable
                Else
                    TempCacheItem.MasterData = Me.MasterData.Clone
                End If
            Else
                ' Copy duplicates both schema and rows, so edits to the returned table leave the
                ' cached one untouched.
                TempCacheItem.MasterData = Me.MasterData.Copy
            End If

            Return TempCacheItem

        End Function
            
End Class
End Namespace
