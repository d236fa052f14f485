' Holds one cached result of the non-US employment income query, keyed by a nullable TaxReturnID,
' and makes per-caller views of it. SQLParameters turns the key into the parameter list API.Get
' sends to the stored procedure. ApplyLinq, which Get calls last, copies the item's settings into
' a new item whose MasterData is a full copy of the rows or a copy limited to the user's permitted
' clients.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxReturn_NonUSEmploymentIncome
    
    Public Class CacheItem
          Inherits DAL.Framework.CacheItem

        Public Property TaxReturnID As System.Nullable(Of Integer) 
        
        ''' <summary>
        ''' Rebuilt on each read: one Int input parameter named TaxReturnID, created by
        ''' ParameterHelper from the current key.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    
                Get
                    Dim lst As New List(Of SQLParameter)
                    lst.Add(ParameterHelper.CreateParameter("TaxReturnID", (SqlDbType.Int), (ParameterDirection.Input), TaxReturnID))
                    Return lst
                End Get
                
        End Property
    
        ''' <summary>
        ''' A new list filled from a fresh read of SQLParameters, so it holds the same single
        ''' parameter.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
    
                Get
                    Dim lst As New List(Of SQLParameter)
                    lst.AddRange(SQLParameters)
                    Return lst
                End Get
                
        End Property
    
        Public Sub New()
            MyBase.New()
        End Sub
    
        Public Sub New(ByVal TaxReturnID As System.Nullable(Of Integer))
            Me.TaxReturnID = TaxReturnID
        End Sub
        
    
        ''' <summary>
        ''' Always builds a new item, so API.Get never hands out the cached instance. Only the
        ''' settings copied below carry over.
        ''' </summary>
        Public Function ApplyLinq(ByVal WebUID As System.Nullable(Of Integer)) As CacheItem
            Dim retItem As New CacheItem(TaxReturnID)
            retItem.CacheItemID  = CacheItemID 
            retItem.CacheExpiryMins = CacheExpiryMins
            retItem.ExpiryDateTime = ExpiryDateTime
            retItem.ProcName = ProcName
            retItem.RootName = RootName
            retItem.RootDisplayName = RootDisplayName
            retItem.IsMaxRows = IsMaxRows
        
            'User permitted row level security
            Dim allowedClientIDs As New List(Of System.Nullable(Of Integer))
            ' Distinct CLIENTID values from the user's row-security data; without a WebUID the
            ' list stays empty and is not used.
            If WebUID.HasValue Then allowedClientIDs = GeneralHelpers.DistinctValues(Of System.Nullable(Of Integer))(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)

            If WebUID.HasValue Then
        
                Dim drs As IEnumerable(Of DataRow)
                Try
                    ' A row with a null CLIENTID is kept, and any other row only if its client is
                    ' in the allowed list. For example, allowed {3} keeps rows with 3 or NULL and
                    ' drops 8.
                    drs = From row In MasterData Where _
                        If(WebUID.HasValue AndAlso row.Field(Of System.Nullable(Of Integer))(Fields.CLIENTID) IsNot Nothing, allowedClientIDs.Contains(row.Field(Of System.Nullable(Of Integer))(Fields.CLIENTID)), True) Select row
                        
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for TaxReturn_NonUSEmploymentIncome", ex)
                End Try
        
                ' CopyToDataTable throws when there are no rows, so an empty match uses Clone,
                ' giving the same columns with no rows.
                If drs IsNot Nothing AndAlso drs.Count > 0 Then
                    retItem.MasterData = drs.CopyToDataTable
                Else
                    retItem.MasterData = MasterData.Clone
                End If
        
            Else
                ' No web user means no filtering: schema and all rows are copied.
                retItem.MasterData = MasterData.Copy
            End If
        
            Return retItem
        End Function
    
    End Class
    
End Namespace
