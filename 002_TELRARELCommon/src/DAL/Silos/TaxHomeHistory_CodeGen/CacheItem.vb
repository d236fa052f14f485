' Holds the TaxReturnID argument for one stored-procedure load plus two flag filters, and builds
' narrowed copies of a loaded result. SQLParameters turns TaxReturnID into the query's parameter
' list, and LinqParameters puts the IsSpouse and IsTaxPayer flags in front of those. ApplyLinq is
' called on a master item whose MasterData is already loaded. It leaves that item untouched and
' returns a new item that carries the master's cache metadata but holds only the rows passing the
' flags.
Imports System.ComponentModel.DataAnnotations
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data

Namespace DAL.Silos.TaxHomeHistory_CodeGen

  Public Class CacheItem
    Inherits Framework.CacheItem

    '==================================================
    'Base extended columns
    '==================================================

    Public Property TaxReturnID As Integer?


    '==================================================
    'SQL query and relevant parameters
    '==================================================

    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
      Get
        ' Built anew on every read, so each caller gets its own list; TaxReturnID may be Nothing
        ' because the property is nullable.
        Dim parameterList As New List(Of SqlClient.SqlParameter)
        parameterList.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
        Return parameterList
      End Get
    End Property

    '==================================================
    'LINQ filters and relevant parameters
    '==================================================

    Public Property IsSpouse As Boolean

    Public Property IsTaxPayer As Boolean

    ''' <summary>
    ''' The two flag parameters come first, then the SQL ones, giving three entries in all.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim parameterList As New List(Of SqlClient.SqlParameter)
        parameterList.Add(ParameterHelper.CreateParameter("IsSpouse", SqlDbType.Bit, ParameterDirection.Input, IsSpouse))
        parameterList.Add(ParameterHelper.CreateParameter("IsTaxPayer", SqlDbType.Bit, ParameterDirection.Input, IsTaxPayer))
        parameterList.AddRange(SQLParameters)

        Return parameterList
      End Get
    End Property

    '==================================================
    'Base manual codings
    '==================================================


    '==================================================
    'Manual codings
    '==================================================

    '==================================================
    'Constructors / finalisers etc
    '==================================================
    Sub New()
      MyBase.New()

    End Sub

    Sub New(TaxReturnID As Integer?)
      MyBase.New()
      Me.TaxReturnID = TaxReturnID
    End Sub

    ''' <summary>
    ''' A False flag imposes no condition, and a True flag keeps only rows whose matching column is
    ''' True; both conditions apply together. For example, IsSpouse True with IsTaxPayer False keeps
    ''' every row with ISSPOUSE set, whatever ISTAXPAYER holds.
    ''' </summary>
    Public Function ApplyLinq(IsSpouse As Boolean, IsTaxPayer As Boolean) As CacheItem
      'writing a new item so linq to get relevant data from the master copy

      Dim item = New CacheItem(Me.TaxReturnID)
      item.IsSpouse = IsSpouse
      item.IsTaxPayer = IsTaxPayer

      ' The filtered item takes the master's ID, expiry, procedure and row-limit state, so it
      ' reports the same identity and lifetime.
      item.CacheItemID = Me.CacheItemID
      item.CacheExpiryMins = Me.CacheExpiryMins
      item.ExpiryDateTime = Me.ExpiryDateTime
      item.ProcName = Me.ProcName
      item.RootName = Me.RootName
      item.RootDisplayName = Me.RootDisplayName
      item.IsMaxRows = Me.IsMaxRows

      If Not IsNothing(LinqParameters) Then
        If LinqParameters.Count > 0 Then
          'linq stuff
          Dim dr As IEnumerable(Of DataRow)
          Try

            dr = From row In MasterData
                       Where
                        (Not IsSpouse OrElse (IsSpouse AndAlso row.Field(Of Boolean)(Fields.ISSPOUSE))) AndAlso
                        (Not IsTaxPayer OrElse (IsTaxPayer AndAlso row.Field(Of Boolean)(Fields.ISTAXPAYER)))
                        Select row
            ' Materialising here makes a failure reading a column, such as a null or non-Boolean
            ' value, surface inside the Try so it gets wrapped.
            dr = dr.ToList()

          Catch ex As Exception
            Throw New Exception("Linq filtering exception for TaxHomeHistory_CodeGen", ex)
          End Try

          ' CopyToDataTable cannot build a table from an empty sequence, so when nothing matches,
          ' the master's schema is cloned with no rows.
          If dr IsNot Nothing AndAlso dr.Count > 0 Then
            item.MasterData = dr.CopyToDataTable
          Else
            item.MasterData = MasterData.Clone
          End If
        Else
          item.MasterData = MasterData.Copy
        End If
      Else
        item.MasterData = MasterData.Copy
      End If
      Return item
    End Function

    '==================================================
    'Custom codings
    '==================================================

  End Class

End Namespace
