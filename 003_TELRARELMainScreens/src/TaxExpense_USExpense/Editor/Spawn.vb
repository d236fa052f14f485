' Keeps screen-wide cache entries and carries the parameters used to open the editor. Module
' members are shared across the whole application. IsValid checks whether the held cache entries
' can still be used and clears any stale entry. SpawnParameters records optional IDs and sets a
' flag when either ID receives a value.
Imports RalnoRo.WinForms.Interfaces

Namespace TaxExpense_USExpense.Editor

Friend Module SCREENDATA

  Public Property CacheItem As TELRAREL.Common.DAL.Framework.CacheItem
  Public Property ExpenseTypeIDComboBox_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem

  ''' <summary>
  ''' Returns False when there is no main entry. It also returns False, after clearing the entry,
  ''' when the main entry is missing from the store or its expiry has passed. A missing combo entry
  ''' is accepted. A stale combo entry is cleared and also returns False. If the main entry is
  ''' stale, the combo entry is not checked or cleared on that call. An expiry exactly equal to
  ''' Date.Now counts as expired.
  ''' </summary>
  Public Function IsValid() As Boolean

    If CacheItem Is Nothing Then
      Return False
    ElseIf Not RENNONOR.DataLayer.TaxExpense.CacheExists(CacheItem.CacheItemID) _
    OrElse CacheItem.ExpiryDateTime <= Date.Now Then
        CacheItem = Nothing
        Return False
    ElseIf ExpenseTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso
    (Not RENNONOR.DataLayer.ExpenseType.CacheExists(ExpenseTypeIDComboBox_CACHEITEM.CacheItemID) OrElse ExpenseTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        ExpenseTypeIDComboBox_CACHEITEM = Nothing
        Return False
    End If

    Return True

  End Function

End Module

Public Class SpawnParameters
  Implements ISpawnParameters

  Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
  Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

  Public Property TaxExpenseID As Integer?
    Get
      Return Me._TaxExpenseID
    End Get
    Set(value As Integer?)
      Me._TaxExpenseID = value
      ' The flag is only ever raised. Setting the ID back to Nothing leaves HasSpawnCallValue
      ' True, and HasVisibleFilterSpawnCallValue is never touched here.
      If value.HasValue Then
        Me.HasSpawnCallValue = True
      End If
    End Set
  End Property
  Private _TaxExpenseID As Integer? = Nothing

  Public Property TaxReturnID As Integer?
    Get
      Return Me._TaxReturnID
    End Get
    Set(value As Integer?)
      Me._TaxReturnID = value
      If value.HasValue Then
        Me.HasSpawnCallValue = True
      End If
    End Set
  End Property
  Private _TaxReturnID As Integer? = Nothing

End Class

End Namespace
