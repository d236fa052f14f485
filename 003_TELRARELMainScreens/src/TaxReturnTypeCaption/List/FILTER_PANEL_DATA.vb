' Holds one cached lookup reference per filter combo box and decides whether the set can still be
' reused. IsValid walks the six combos in a fixed order. For each combo the current permissions
' show, its item must be set, still present in the matching DataLayer cache, and not expired. A
' stale item is cleared so that a fresh one must be assigned.
Option Explicit On
Option Strict On
Option Infer Off

Imports TELRAREL.Common.Helpers.RENNONOR
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Business
Imports RalnoRo.WinForms.Security

Namespace TaxReturnTypeCaption.List

    Module FILTER_PANEL_DATA

        ''' <summary>
        ''' Module properties are shared, so each item is one application-wide value that outlives a
        ''' single screen instance and is read and cleared by IsValid.
        ''' </summary>
        Public Property TaxReturnTypeID_CACHEITEM As CacheItem

        Public Property QuestionID_CACHEITEM As CacheItem

        Public Property ScreenID_CACHEITEM As CacheItem

        ''' <summary>
        ''' The three status items are all checked against the same QuestionInfoStatus cache but are
        ''' held and cleared independently.
        ''' </summary>
        Public Property CopyQuestionInfoStatusID_CACHEITEM As CacheItem

        Public Property CCHExportQuestionInfoStatusID_CACHEITEM As CacheItem

        Public Property CCHImportQuestionInfoStatusID_CACHEITEM As CacheItem

        ''' <summary>
        ''' Returns False at the first shown combo whose item fails, so later items are neither
        ''' checked nor cleared in that call. Combos with any other permission type are skipped, and
        ''' True means every shown combo's item is usable.
        ''' </summary>
        Public Function IsValid(fields As Fields) As Boolean


            If fields.TaxReturnTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Show Then
                If TaxReturnTypeID_CACHEITEM Is Nothing Then _
                    Return False
                ' Or, not OrElse, so CacheExists and the expiry comparison both run. Because of
                ' <=, an item expiring exactly at Date.Now already counts as stale.
                If Not DataLayer.TaxReturnType.CacheExists(TaxReturnTypeID_CACHEITEM.CacheItemID) Or TaxReturnTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    ' After this, the next call fails at the Is Nothing test until a new item is
                    ' assigned.
                    TaxReturnTypeID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.QuestionIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Show Then
                If QuestionID_CACHEITEM Is Nothing Then _
                    Return False
                If Not DataLayer.QuestionSet.CacheExists(QuestionID_CACHEITEM.CacheItemID) Or QuestionID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    QuestionID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.ScreenIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Show Then
                If ScreenID_CACHEITEM Is Nothing Then _
                    Return False
                If Not DataLayer.DBScreen.CacheExists(ScreenID_CACHEITEM.CacheItemID) Or ScreenID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    ScreenID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.CopyQuestionInfoStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Show Then
                If CopyQuestionInfoStatusID_CACHEITEM Is Nothing Then _
                    Return False
                If Not DataLayer.QuestionInfoStatus.CacheExists(CopyQuestionInfoStatusID_CACHEITEM.CacheItemID) Or CopyQuestionInfoStatusID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    CopyQuestionInfoStatusID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.CCHExportQuestionInfoStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Show Then
                If CCHExportQuestionInfoStatusID_CACHEITEM Is Nothing Then _
                    Return False
                If Not DataLayer.QuestionInfoStatus.CacheExists(CCHExportQuestionInfoStatusID_CACHEITEM.CacheItemID) Or CCHExportQuestionInfoStatusID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    CCHExportQuestionInfoStatusID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.CCHImportQuestionInfoStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Show Then
                If CCHImportQuestionInfoStatusID_CACHEITEM Is Nothing Then _
                    Return False
                If Not DataLayer.QuestionInfoStatus.CacheExists(CCHImportQuestionInfoStatusID_CACHEITEM.CacheItemID) Or CCHImportQuestionInfoStatusID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    CCHImportQuestionInfoStatusID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            Return True

        End Function

    End Module

End Namespace
