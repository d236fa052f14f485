Imports System.Drawing
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Interfaces
Imports TELRAREL.Common.UI
Imports TELRAREL.Common.DAL.Framework.Coding_Standard
Imports TELRAREL.Main.Screens.Timesheet.Editor
Imports TELRAREL.Common.DAL.Framework

Namespace Timesheet.Editor


#Region "Support Methods"

    ''' <summary>
    ''' Module state is shared by every use of the editor, so these cache items describe a single
    ''' copy of the screen data, not one per open form.
    ''' </summary>
    Module SCREENDATA

        Public Property CacheItem As Common.DAL.Framework.CacheItem
        Public Property CostCentreIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem
        Public Property TeamMemberUIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem
        Public Property TimesheetSubTypeIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem
        Public Property TimesheetTypeIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem
        Public Property ProjectIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem

        Public Function IsValid() As Boolean

            'If the primary datacache item doesn't exist - then we need a full reload of the screen data.
            If CacheItem Is Nothing Then
                Return False
            Else
                ' Expiry is inclusive, so an item whose ExpiryDateTime equals the current time
                ' counts as stale. Or evaluates both sides, so CacheExists is called even when the
                ' item has already expired.
                If Not Common.Helpers.RENNONOR.DataLayer.Timesheet.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                    ' Clearing the item makes later calls fail at the Nothing check without asking
                    ' the data layer again, until a new item is assigned.
                    CacheItem = Nothing
                    Return False
                End If
            End If

            'Check if each datacacheitem exists - then we need a full reload of the screen data.
            'This means that only the lookup data caches are checked individually
            'by the screen data manager in order to try and enact partial data reloads

            If CostCentreIDComboBox_CACHEITEM IsNot Nothing Then
                If Not Common.Helpers.RENNONOR.DataLayer.CostCentre.CacheExists(CostCentreIDComboBox_CACHEITEM.CacheItemID) Or CostCentreIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    CostCentreIDComboBox_CACHEITEM = Nothing
                    ' Checks stop at the first stale cache, so the lookup items after this one
                    ' keep their values and are not cleared here.
                    Return False
                End If
            End If

            'Check if each datacacheitem exists - then we need a full reload of the screen data.
            'This means that only the lookup data caches are checked individually
            'by the screen data manager in order to try and enact partial data reloads

            If TeamMemberUIDComboBox_CACHEITEM IsNot Nothing Then
                If Not Common.Helpers.RENNONOR.DataLayer.DBUser_SimpleList.CacheExists(TeamMemberUIDComboBox_CACHEITEM.CacheItemID) Or TeamMemberUIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    TeamMemberUIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            'Check if each datacacheitem exists - then we need a full reload of the screen data.
            'This means that only the lookup data caches are checked individually
            'by the screen data manager in order to try and enact partial data reloads

            If TimesheetSubTypeIDComboBox_CACHEITEM IsNot Nothing Then
                If Not Common.Helpers.RENNONOR.DataLayer.TimesheetSubType.CacheExists(TimesheetSubTypeIDComboBox_CACHEITEM.CacheItemID) Or TimesheetSubTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    TimesheetSubTypeIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            'Check if each datacacheitem exists - then we need a full reload of the screen data.
            'This means that only the lookup data caches are checked individually
            'by the screen data manager in order to try and enact partial data reloads

            If TimesheetTypeIDComboBox_CACHEITEM IsNot Nothing Then
                If Not Common.Helpers.RENNONOR.DataLayer.TimesheetType.CacheExists(TimesheetTypeIDComboBox_CACHEITEM.CacheItemID) Or TimesheetTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    TimesheetTypeIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            'Check if each datacacheitem exists - then we need a full reload of the screen data.
            'This means that only the lookup data caches are checked individually
            'by the screen data manager in order to try and enact partial data reloads

            If ProjectIDComboBox_CACHEITEM IsNot Nothing Then
                If Not Common.Helpers.RENNONOR.DataLayer.Project_CurrentSimpleList.CacheExists(ProjectIDComboBox_CACHEITEM.CacheItemID) Or ProjectIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    ProjectIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            'Return True if no need for a full data refetch
            Return True

        End Function

    End Module

    ''' <summary>
    ''' Optional values used to open the editor on a given client, project, timesheet or timesheet
    ''' type.
    ''' </summary>
    Public Class SpawnParameters
        Implements ISpawnParameters
        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
        ''' <summary>
        ''' No setter in this class sets this flag, so it stays False unless it is assigned
        ''' directly.
        ''' </summary>
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
#Region "Spawn Call Parameteters"

        'ID Type properties reference a database object that can be filtered by ID

        Dim _ClientID As Nullable(Of Integer) = Nothing
        Public Property ClientID As Nullable(Of Integer)
            Get
                Return _ClientID
            End Get
            Set(ByVal value As Nullable(Of Integer))
                _ClientID = value
                ' HasSpawnCallValue only ever becomes True here. Setting the property back to
                ' Nothing leaves the flag set, so one non-null assignment marks the parameters as
                ' used for the life of the object.
                If value.HasValue = True Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property

        Dim _ProjectID As Nullable(Of Integer) = Nothing
        Public Property ProjectID As Nullable(Of Integer)
            Get
                Return _ProjectID
            End Get
            Set(ByVal value As Nullable(Of Integer))
                _ProjectID = value
                If value.HasValue = True Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property

        Dim _TimesheetID As Nullable(Of Integer) = Nothing
        Public Property TimesheetID As Nullable(Of Integer)
            Get
                Return _TimesheetID
            End Get
            Set(ByVal value As Nullable(Of Integer))
                _TimesheetID = value
                If value.HasValue = True Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property

        Dim _TimesheetTypeID As Nullable(Of Integer) = Nothing
        Public Property TimesheetTypeID As Nullable(Of Integer)
            Get
                Return _TimesheetTypeID
            End Get
            Set(ByVal value As Nullable(Of Integer))
                _TimesheetTypeID = value
                If value.HasValue = True Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property
#End Region
    End Class
#End Region

End Namespace
