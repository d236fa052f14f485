' Keeps cache-item handles for a tax-company editor screen and its lookup combo boxes in shared
' module properties, and decides whether those handles can still be used. IsValid checks the
' screen's own item first, then each combo-box item in turn. It clears the first stale item it
' finds and reports failure. SpawnParameters carries the optional tax company and tax return IDs
' supplied when the screen is opened, and flags whether any of them was given.
Option Explicit On
Option Infer Off
Option Strict On
Imports TELRAREL.Common


Namespace TaxCompany.Editor

#Region "SCREENDATA"

  ''' <summary>
  ''' Module members are shared across the application, so every caller reads, and can clear, the
  ''' same set of handles.
  ''' </summary>
  Friend Module SCREENDATA

    Public Property CacheItem As Common.DAL.Framework.CacheItem
    Public Property CompanyQuestionnaireYNAnswerIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem
    Public Property CompleteBeforeApril15YNAnswerIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem
    Public Property ContinueToFileYNAnswerIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem
    Public Property CountryIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem
    Public Property ExtensionYNAnswerIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem
    Public Property Form5471FiledTypeIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem
    Public Property Ownership100PercentYNAnswerIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem
    Public Property TreatAsFDEYNAnswerIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' Returns True only when the screen item is present and every non-null combo item is still
    ''' registered in its data-layer cache and not yet expired. It stops at the first failure and
    ''' sets that property to Nothing, so items after it stay unchecked until the next call.
    ''' </summary>
    Public Function IsValid() As Boolean

      ' A missing screen item fails at once, whereas the combo items below are simply skipped when
      ' they are Nothing.
      If CacheItem Is Nothing Then
        Return False
      End If

      ' Or does not short-circuit, so both the existence check and the date comparison run every
      ' time. An expiry exactly equal to Date.Now compares as 0 and counts as expired.
      If (Not Helpers.RENNONOR.DataLayer.TaxCompany.CacheExists(CacheItem.CacheItemID)) Or Date.Compare(CacheItem.ExpiryDateTime, Date.Now) <= 0 Then
        CacheItem = Nothing
        Return False
      End If

      ' The yes/no combo items are checked against the YNAnswer cache, while the country and
      ' Form5471FiledType items use their own types' checks.
      If CompanyQuestionnaireYNAnswerIDComboBox_CACHEITEM IsNot Nothing Then
        If (Not Helpers.RENNONOR.DataLayer.YNAnswer.CacheExists(CompanyQuestionnaireYNAnswerIDComboBox_CACHEITEM.CacheItemID)) Or Date.Compare(CompanyQuestionnaireYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
          CompanyQuestionnaireYNAnswerIDComboBox_CACHEITEM = Nothing
          Return False
        End If
      End If

      If CompleteBeforeApril15YNAnswerIDComboBox_CACHEITEM IsNot Nothing Then
        If (Not Helpers.RENNONOR.DataLayer.YNAnswer.CacheExists(CompleteBeforeApril15YNAnswerIDComboBox_CACHEITEM.CacheItemID)) Or Date.Compare(CompleteBeforeApril15YNAnswerIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
          CompleteBeforeApril15YNAnswerIDComboBox_CACHEITEM = Nothing
          Return False
        End If
      End If

      If ContinueToFileYNAnswerIDComboBox_CACHEITEM IsNot Nothing Then
        If (Not Helpers.RENNONOR.DataLayer.YNAnswer.CacheExists(ContinueToFileYNAnswerIDComboBox_CACHEITEM.CacheItemID)) Or Date.Compare(ContinueToFileYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
          ContinueToFileYNAnswerIDComboBox_CACHEITEM = Nothing
          Return False
        End If
      End If

      If CountryIDComboBox_CACHEITEM IsNot Nothing Then
        If (Not Helpers.RENNONOR.DataLayer.Country.CacheExists(CountryIDComboBox_CACHEITEM.CacheItemID)) Or Date.Compare(CountryIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
          CountryIDComboBox_CACHEITEM = Nothing
          Return False
        End If
      End If

      If ExtensionYNAnswerIDComboBox_CACHEITEM IsNot Nothing Then
        If (Not Helpers.RENNONOR.DataLayer.YNAnswer.CacheExists(ExtensionYNAnswerIDComboBox_CACHEITEM.CacheItemID)) Or Date.Compare(ExtensionYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
          ExtensionYNAnswerIDComboBox_CACHEITEM = Nothing
          Return False
        End If
      End If

      If Form5471FiledTypeIDComboBox_CACHEITEM IsNot Nothing Then
        If (Not Helpers.RENNONOR.DataLayer.Form5471FiledType.CacheExists(Form5471FiledTypeIDComboBox_CACHEITEM.CacheItemID)) Or Date.Compare(Form5471FiledTypeIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
          Form5471FiledTypeIDComboBox_CACHEITEM = Nothing
          Return False
        End If
      End If

      If Ownership100PercentYNAnswerIDComboBox_CACHEITEM IsNot Nothing Then
        If (Not Helpers.RENNONOR.DataLayer.YNAnswer.CacheExists(Ownership100PercentYNAnswerIDComboBox_CACHEITEM.CacheItemID)) Or Date.Compare(Ownership100PercentYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
          Ownership100PercentYNAnswerIDComboBox_CACHEITEM = Nothing
          Return False
        End If
      End If

      If TreatAsFDEYNAnswerIDComboBox_CACHEITEM IsNot Nothing Then
        If (Not Helpers.RENNONOR.DataLayer.YNAnswer.CacheExists(TreatAsFDEYNAnswerIDComboBox_CACHEITEM.CacheItemID)) Or Date.Compare(TreatAsFDEYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
          TreatAsFDEYNAnswerIDComboBox_CACHEITEM = Nothing
          Return False
        End If
      End If

      ' This is reached only when nothing was cleared, so a True result leaves every property as
      ' it was.
      Return True

    End Function

  End Module

#End Region ' SCREENDATA

#Region "SpawnParameters"

  ''' <summary>
  ''' HasVisibleFilterSpawnCallValue is never set inside this class, so it stays False unless a
  ''' caller assigns it.
  ''' </summary>
  Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _TaxCompanyID As Integer? = Nothing
    Public Property TaxCompanyID As Integer?
      Get
        Return _TaxCompanyID
      End Get
      Set(value As Integer?)
        ' Storing a value raises HasSpawnCallValue, but assigning Nothing later does not lower it.
        ' For example, setting TaxCompanyID to 5 and then to Nothing leaves the ID empty while the
        ' flag remains True.
        _TaxCompanyID = value
        If value.HasValue Then
          HasSpawnCallValue = True
        End If
      End Set
    End Property

    Private _TaxReturnID As Integer? = Nothing
    Public Property TaxReturnID As Integer?
      Get
        Return _TaxReturnID
      End Get
      Set(value As Integer?)
        ' This follows the same rule as TaxCompanyID, so either ID alone is enough to mark the
        ' parameters as carrying a spawn value.
        _TaxReturnID = value
        If value.HasValue Then
          HasSpawnCallValue = True
        End If
      End Set
    End Property


  End Class

#End Region ' SpawnParameters

End Namespace
