' Keeps the cache bookkeeping for the non-US company tax-return editor. SpawnParameters carries
' the values a caller passes when opening the screen, and setting TaxReturnID also marks the spawn
' as carrying a value. SCREENDATA tracks the cache entry behind the editor's data and the entries
' behind each combo box. Grid_DATA tracks the cache entry behind the list grid. Both modules
' expose IsValid, which checks each entry against the data layer and its expiry time, and clears
' any entry that has gone stale so it is not reused.
Imports TELRAREL.Main.CLS
Imports System.ComponentModel
Imports TELRAREL.Common.DAL.Data
Imports RalnoRo.WinForms.Interfaces
Imports TELRAREL.Main.Forms
Imports TELRAREL.Common.CLS
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Main.Screens.TaxReturn_NonUSCompany
Imports RalnoRo.WinForms.CLS
Imports TELRAREL.Main.Forms.Forms_Std
Imports TELRAREL.Common.Helpers.RENNONOR.DataLayer
Imports Telerik.WinControls.UI
Imports Telerik.WinControls.UI.Data
Imports TELRAREL.Common.DAL.Helpers
Imports System.Linq.Expressions
Imports TELRAREL.Common.DAL.Framework
Namespace TaxReturn_NonUSCompany.Editor
    ''' <summary>
    ''' Holds the flags required by ISpawnParameters plus the optional TaxReturnID that tells the
    ''' screen which record to open.
    ''' </summary>
    Public Class SpawnParameters

#Region " ISCREENPARAMETERS: MINMAX PROPERTIES "

        Implements ISpawnParameters

#End Region

#Region " ISCREENPARAMETERS PROPERTY IMPLEMENTATIONS "

        ''' <summary>
        ''' Defaults to False, so a new SpawnParameters reports no spawn value until TaxReturnID is
        ''' given one or the flag is set directly.
        ''' </summary>
        Private _HasSpawnCallValue As Boolean = False
        Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue
            Get
                Return _HasSpawnCallValue
            End Get
            Set(value As Boolean)
                _HasSpawnCallValue = value
            End Set
        End Property

        Private _HasVisibleFilterSpawnCallValue As Boolean = False
        Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
            Get
                Return _HasVisibleFilterSpawnCallValue
            End Get
            Set(value As Boolean)
                _HasVisibleFilterSpawnCallValue = value
            End Set
        End Property

#End Region

#Region " CUSTOM PROPERTIES "
        Private _TaxReturnID As Integer? = Nothing
        Public Property TaxReturnID As Integer?
            Get
                Return _TaxReturnID
            End Get
            Set(value As Integer?)
                _TaxReturnID = value
                If value.HasValue Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property

#End Region
    End Class

    ''' <summary>
    ''' Module members are shared, so these cache references are common to every use of the editor
    ''' in the process rather than held per form.
    ''' </summary>
    Module SCREENDATA

        ''' <summary>
        ''' Cache entry for the editor's main data. IsValid treats a missing entry as invalid.
        ''' </summary>
        Public Property CacheItem As CacheItem = Nothing

        ''' <summary>
        ''' One cache entry per combo box source. Seven are checked against the YNAnswer cache and
        ''' one against the CompanyFamilyPercent cache.
        ''' </summary>
        Public Property NonUSCompany10PercentYNAnswerIDComboBox_CACHEITEM As CacheItem
        Public Property NonUSCompany50PercentYNAnswerIDComboBox_CACHEITEM As CacheItem
        Public Property NonUSCompanyAcquiredThisYearYNAnswerIDComboBox_CACHEITEM As CacheItem
        Public Property NonUSCompanyFamilyAcquiredThisYearYNAnswerIDComboBox_CACHEITEM As CacheItem
        Public Property NonUSCompanyFamilyPercentIDComboBox_CACHEITEM As CacheItem
        Public Property NonUSCompanyFamilyYNAnswerIDComboBox_CACHEITEM As CacheItem
        Public Property NonUSCompanyQuestionnaireYNAnswerIDComboBox_CACHEITEM As CacheItem
        Public Property NonUSCompanyYNAnswerIDComboBox_CACHEITEM As CacheItem

        ''' <summary>
        ''' Returns True only when the main entry exists and every combo entry that is set is still
        ''' present and unexpired. It stops at the first failure, so entries after it are neither
        ''' checked nor cleared.
        ''' </summary>
        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False
            ' An entry counts as expired when its expiry equals the current time. An entry
            ' expiring at 10:00:00, checked at 10:00:00, is cleared and the method returns False.
            If Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSCompany.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            End If

            ' A combo entry that is Nothing is skipped rather than treated as invalid. Only the
            ' main CacheItem is mandatory.
            If NonUSCompany10PercentYNAnswerIDComboBox_CACHEITEM IsNot Nothing Then
                If Not RENNONOR.DataLayer.YNAnswer.CacheExists(NonUSCompany10PercentYNAnswerIDComboBox_CACHEITEM.CacheItemID) Or NonUSCompany10PercentYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    NonUSCompany10PercentYNAnswerIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If NonUSCompany50PercentYNAnswerIDComboBox_CACHEITEM IsNot Nothing Then
                If Not RENNONOR.DataLayer.YNAnswer.CacheExists(NonUSCompany50PercentYNAnswerIDComboBox_CACHEITEM.CacheItemID) Or NonUSCompany50PercentYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    NonUSCompany50PercentYNAnswerIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If NonUSCompanyAcquiredThisYearYNAnswerIDComboBox_CACHEITEM IsNot Nothing Then
                If Not RENNONOR.DataLayer.YNAnswer.CacheExists(NonUSCompanyAcquiredThisYearYNAnswerIDComboBox_CACHEITEM.CacheItemID) Or NonUSCompanyAcquiredThisYearYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    NonUSCompanyAcquiredThisYearYNAnswerIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If NonUSCompanyFamilyAcquiredThisYearYNAnswerIDComboBox_CACHEITEM IsNot Nothing Then
                If Not RENNONOR.DataLayer.YNAnswer.CacheExists(NonUSCompanyFamilyAcquiredThisYearYNAnswerIDComboBox_CACHEITEM.CacheItemID) Or NonUSCompanyFamilyAcquiredThisYearYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    NonUSCompanyFamilyAcquiredThisYearYNAnswerIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            ' Unlike the other combo entries, this one is checked against the CompanyFamilyPercent
            ' data layer, matching the list it feeds.
            If NonUSCompanyFamilyPercentIDComboBox_CACHEITEM IsNot Nothing Then
                If Not RENNONOR.DataLayer.CompanyFamilyPercent.CacheExists(NonUSCompanyFamilyPercentIDComboBox_CACHEITEM.CacheItemID) Or NonUSCompanyFamilyPercentIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    NonUSCompanyFamilyPercentIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If NonUSCompanyFamilyYNAnswerIDComboBox_CACHEITEM IsNot Nothing Then
                If Not RENNONOR.DataLayer.YNAnswer.CacheExists(NonUSCompanyFamilyYNAnswerIDComboBox_CACHEITEM.CacheItemID) Or NonUSCompanyFamilyYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    NonUSCompanyFamilyYNAnswerIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If NonUSCompanyQuestionnaireYNAnswerIDComboBox_CACHEITEM IsNot Nothing Then
                If Not RENNONOR.DataLayer.YNAnswer.CacheExists(NonUSCompanyQuestionnaireYNAnswerIDComboBox_CACHEITEM.CacheItemID) Or NonUSCompanyQuestionnaireYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    NonUSCompanyQuestionnaireYNAnswerIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If NonUSCompanyYNAnswerIDComboBox_CACHEITEM IsNot Nothing Then
                If Not RENNONOR.DataLayer.YNAnswer.CacheExists(NonUSCompanyYNAnswerIDComboBox_CACHEITEM.CacheItemID) Or NonUSCompanyYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    NonUSCompanyYNAnswerIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            ' Reached only when the main entry passed and no set combo entry failed its existence
            ' or expiry check.
            Return True

        End Function

    End Module

    ''' <summary>
    ''' Same validation pattern as SCREENDATA, applied to the single cache entry behind the list
    ''' grid.
    ''' </summary>
    Module Grid_DATA

        Public Property CacheItem As CacheItem = Nothing

        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False
            ' Because Or evaluates both operands, both the existence check and the expiry
            ' comparison always run. Either one failing clears the entry so the next call returns
            ' False early.
            If Not RENNONOR.DataLayer.TaxCompany_List.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            End If

            Return True
        End Function

    End Module

End Namespace
