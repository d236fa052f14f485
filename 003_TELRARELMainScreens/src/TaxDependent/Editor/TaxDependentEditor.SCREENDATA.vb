Imports System.ServiceModel
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.Window

Imports RalnoRo.Framework.Extensions
Imports RalnoRo.Framework.DTO

Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.ORM
Imports TELRAREL.Common.DAL.SortsAndFilters.Extensions
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Forms.BaseForms
Imports TELRAREL.Common.Forms.AutoCompletes

Imports TELRAREL.WindowsClient.Helpers.GridViews.Filters
Imports TELRAREL.WindowsClient.Helpers.GridViews.SortsAndFilters


Namespace TaxDependent.Editor
'#################################################################################################################
    Friend Module SCREENDATA

        ''' <summary>
        ''' Module members are shared, so this main cache and the combo caches below are one set of
        ''' state for every TaxDependent editor in the process. IsValid checks this item against
        ''' DataLayer.TaxDependent and treats Nothing here as invalid.
        ''' </summary>
        Public Property CacheItem As TELRAREL.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' Each combo cache is checked against DataLayer.YNAnswer, except the TaxRelationship one,
        ''' which uses DataLayer.TaxRelationship. Unlike CacheItem, a combo cache left as Nothing
        ''' does not make IsValid fail.
        ''' </summary>
        Public Property FTEYNAnswerIDComboBox_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem
        Public Property ContributionYNAnswerIDComboBox_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem
        Public Property GreenCardYNAnswerIDComboBox_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem
        Public Property HouseholdYNAnswerIDComboBox_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem
        Public Property TaxRelationshipIDComboBox_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem
        Public Property USCitizenYNAnswerIDComboBox_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' Returns True only when the main cache is present and live and every combo cache that is
        ''' set is also live. Stops at the first failure.
        ''' </summary>
        Function IsValid() As Boolean

            ' The checks run as one ElseIf chain: the main cache first, then the combos in the
            ' order Contribution, FTE, GreenCard, Household, TaxRelationship, USCitizen. Only the
            ' first failing item is cleared, and later items are not examined on that call. An
            ' expiry equal to the current time counts as expired, e.g. ExpiryDateTime 10:00
            ' checked at 10:00 fails.
            If CacheItem Is Nothing Then
                Return False
            ElseIf Not DataLayer.TaxDependent.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
                ' Clearing the item makes later calls return False at the first check without
                ' querying the data layer again.
                CacheItem = Nothing
                Return False

            ElseIf ContributionYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not DataLayer.YNAnswer.CacheExists(ContributionYNAnswerIDComboBox_CACHEITEM.CacheItemID) Or ContributionYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
                ' Once a combo cache is set to Nothing, its check is skipped on later calls. A
                ' second IsValid call can therefore return True with this combo cache absent, so
                ' callers must not read True as meaning every combo cache is loaded.
                ContributionYNAnswerIDComboBox_CACHEITEM = Nothing
                Return False
            ElseIf FTEYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not DataLayer.YNAnswer.CacheExists(FTEYNAnswerIDComboBox_CACHEITEM.CacheItemID) Or FTEYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
                FTEYNAnswerIDComboBox_CACHEITEM = Nothing
                Return False
            ElseIf GreenCardYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not DataLayer.YNAnswer.CacheExists(GreenCardYNAnswerIDComboBox_CACHEITEM.CacheItemID) Or GreenCardYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
                GreenCardYNAnswerIDComboBox_CACHEITEM = Nothing
                Return False
            ElseIf HouseholdYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not DataLayer.YNAnswer.CacheExists(HouseholdYNAnswerIDComboBox_CACHEITEM.CacheItemID) Or HouseholdYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
                HouseholdYNAnswerIDComboBox_CACHEITEM = Nothing
                Return False
            ElseIf TaxRelationshipIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not DataLayer.TaxRelationship.CacheExists(TaxRelationshipIDComboBox_CACHEITEM.CacheItemID) Or TaxRelationshipIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
                TaxRelationshipIDComboBox_CACHEITEM = Nothing
                Return False
            ElseIf USCitizenYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not DataLayer.YNAnswer.CacheExists(USCitizenYNAnswerIDComboBox_CACHEITEM.CacheItemID) Or USCitizenYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
                ' Or, not OrElse, joins the two tests in each condition, so ExpiryDateTime is read
                ' even after CacheExists has returned False.
                USCitizenYNAnswerIDComboBox_CACHEITEM = Nothing
                Return False
            End If

            ' Reached only when the main cache is live and each combo cache is either Nothing or
            ' live.
            Return True

        End Function

    End Module
'#################################################################################################################
    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        ''' <summary>
        ''' Neither ID setter changes HasVisibleFilterSpawnCallValue. It stays False unless set
        ''' directly.
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue


        ''' <summary>
        ''' The backing field starts as Nothing, so a new instance reports HasSpawnCallValue False
        ''' until one of the two IDs is given a value.
        ''' </summary>
        Private _TaxDependentID As Integer? = Nothing
        Public Property TaxDependentID As Integer?
            Set(value As Integer?)
                Me._TaxDependentID = value
                ' Assigning Nothing never resets HasSpawnCallValue. Once either ID has been
                ' supplied, the flag stays True.
                If value IsNot Nothing Then
                    Me.HasSpawnCallValue = True
                End If
            End Set
            Get
                Return Me._TaxDependentID
            End Get
        End Property
        ''' <summary>
        ''' TaxReturnID is independent of TaxDependentID. Setting only this ID still makes
        ''' HasSpawnCallValue True, so a consumer must check which ID is non-Nothing rather than
        ''' rely on the flag alone.
        ''' </summary>
        Private _TaxReturnID As Integer? = Nothing
        Public Property TaxReturnID As Integer?
            Set(value As Integer?)
                Me._TaxReturnID = value
                ' Either ID being supplied marks the spawn call as carrying a value.
                If value IsNot Nothing Then
                    Me.HasSpawnCallValue = True
                End If
            End Set
            Get
                Return Me._TaxReturnID
            End Get
        End Property

    End Class
'#################################################################################################################
End Namespace
