' Holds cached lookup state for the project editor screen, plus the optional values another screen
' can pass in when it opens the editor. SCREENDATA keeps one cache handle for the project data and
' one for each combo box. IsValid checks those handles against the data layer and their expiry
' times, and clears the handle that fails so the caller can reload it. SpawnParameters carries
' nullable IDs and tax years, and giving any of them a value raises HasSpawnCallValue.
Imports TELRAREL.Common.Helpers.RENNONOR
Imports TELRAREL.Common.DAL.Framework

Namespace Project.Editor
Friend Module SCREENDATA

    ''' <summary>
    ''' Main project cache handle; when it is Nothing, IsValid returns False without looking at any
    ''' combo box handle.
    ''' </summary>
    Public Property CacheItem As CacheItem
    Public Property ProjectComplexityIDComboBox_CACHEITEM As CacheItem
    Public Property ProjectTypeIDComboBox_CACHEITEM As CacheItem
    Public Property TaxYearFromComboBox_CACHEITEM As CacheItem
    Public Property TaxYearToComboBox_CACHEITEM As CacheItem
    Public Property FilingMethodIDComboBox_CACHEITEM As CacheItem
    Public Property ParentProjectIDComboBox_CACHEITEM As CacheItem

    ''' <summary>
    ''' Returns True only when the project handle exists in the data layer and has not expired, and
    ''' every combo box handle that is set passes the same test. A combo box handle left as Nothing
    ''' does not make the result False. Checks stop at the first failure, so a call clears at most
    ''' one handle, and any later stale handle is found on a following call.
    ''' </summary>
    Public Function IsValid() As Boolean

        Dim retv As Boolean

        If CacheItem Is Nothing Then
            retv = False
        Else

            ' Or does not short-circuit, so CacheExists runs even when the expiry test alone
            ' already fails. A handle whose ExpiryDateTime equals Date.Now counts as expired.
            If Not DataLayer.Project.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                retv = False

            ElseIf Not ProjectComplexityIDComboBox_CACHEITEM Is Nothing AndAlso (Not DataLayer.ProjectComplexity.CacheExists(ProjectComplexityIDComboBox_CACHEITEM.CacheItemID) Or ProjectComplexityIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                ProjectComplexityIDComboBox_CACHEITEM = Nothing
                retv = False

            ElseIf Not ProjectTypeIDComboBox_CACHEITEM Is Nothing AndAlso (Not DataLayer.ProjectType_SimpleList.CacheExists(ProjectTypeIDComboBox_CACHEITEM.CacheItemID) Or ProjectTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                ProjectTypeIDComboBox_CACHEITEM = Nothing
                retv = False

            ElseIf Not TaxYearFromComboBox_CACHEITEM Is Nothing AndAlso (Not DataLayer.CalendarYear.CacheExists(TaxYearFromComboBox_CACHEITEM.CacheItemID) Or TaxYearFromComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                TaxYearFromComboBox_CACHEITEM = Nothing
                retv = False

            ElseIf Not TaxYearToComboBox_CACHEITEM Is Nothing AndAlso (Not DataLayer.CalendarYear.CacheExists(TaxYearToComboBox_CACHEITEM.CacheItemID) Or TaxYearToComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                TaxYearToComboBox_CACHEITEM = Nothing
                retv = False

            ElseIf Not FilingMethodIDComboBox_CACHEITEM Is Nothing AndAlso (Not DataLayer.FilingMethod.CacheExists(FilingMethodIDComboBox_CACHEITEM.CacheItemID) Or FilingMethodIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                FilingMethodIDComboBox_CACHEITEM = Nothing
                retv = False

            ElseIf Not ParentProjectIDComboBox_CACHEITEM Is Nothing AndAlso (Not DataLayer.Project_SimpleList.CacheExists(ParentProjectIDComboBox_CACHEITEM.CacheItemID) Or ParentProjectIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                ParentProjectIDComboBox_CACHEITEM = Nothing
                retv = False

            Else
                retv = True
            End If
        End If

        Return retv

    End Function

End Module

Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    ''' <summary>
    ''' Every setter below turns this flag on when given a value, and none turns it off. Assigning
    ''' Nothing afterwards leaves it True.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    Public Property ClientID As Integer?
        Get
            Return _ClientID
        End Get
        Set(value As Integer?)
            _ClientID = value
            ' For example, setting ClientID to 5 and then to Nothing leaves _ClientID as Nothing
            ' while HasSpawnCallValue stays True.
            If value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property
    Private _ClientID As Integer? = Nothing

    Public Property LegacyProjectID As Integer?
        Get
            Return _LegacyProjectID
        End Get
        Set(value As Integer?)
            _LegacyProjectID = value
            If value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property
    Private _LegacyProjectID As Integer? = Nothing

    Public Property ProjectComplexityID As Integer?
        Get
            Return _ProjectComplexityID
        End Get
        Set(value As Integer?)
            _ProjectComplexityID = value
            If value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property
    Private _ProjectComplexityID As Integer? = Nothing

    Public Property ProjectID As Integer?
        Get
            Return _ProjectID
        End Get
        Set(value As Integer?)
            _ProjectID = value
            If value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property
    Private _ProjectID As Integer? = Nothing

    Public Property ProjectTypeID As Integer?
        Get
            Return _ProjectTypeID
        End Get
        Set(value As Integer?)
            _ProjectTypeID = value
            If value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property
    Private _ProjectTypeID As Integer? = Nothing

    ''' <summary>
    ''' TaxYearFrom and TaxYearTo are stored independently of each other and follow the same flag
    ''' rule as the ID properties.
    ''' </summary>
    Public Property TaxYearFrom As Integer?
        Get
            Return _TaxYearFrom
        End Get
        Set(value As Integer?)
            _TaxYearFrom = value
            If value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property
    Private _TaxYearFrom As Integer? = Nothing

    Public Property TaxYearTo As Integer?
        Get
            Return _TaxYearTo
        End Get
        Set(value As Integer?)
            _TaxYearTo = value
            If value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property
    Private _TaxYearTo As Integer? = Nothing

End Class
End Namespace
