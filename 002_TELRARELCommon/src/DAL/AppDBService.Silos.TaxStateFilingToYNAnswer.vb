' Supplies AppDBService with one data-access accessor per area under TELRAREL.Common.DAL.Silos.
' Each accessor is an API object, and it is built from DBConnection.AppDbCredentials only when its
' area property is read. A read of an area property checks that area's backing field and
' constructs the accessor if the field is Nothing. It then records the use in the area's flag and
' hands back whatever the field holds. The fields and flags are the state these members share, so
' callers that go through the same service get the same accessor for an area. Areas never read or
' write one another's fields. No call has to come before another, and any property may be read
' first.
Option Explicit On
Option Strict On

Namespace DAL
Partial Public Class AppDBService

  ''' <summary>
  ''' Every area in this partial class follows one pattern: a private field for its accessor, a
  ''' private flag, and a read-only property. The property builds the accessor on its first read and
  ''' returns that same instance after that. Each accessor gets DBConnection.AppDbCredentials as it
  ''' stands at that first read.
  ''' </summary>
  ' Private _taxStateFiling_List As TELRAREL.Common.DAL.Silos.TaxStateFiling_List.API ' repeat: declared in AppDBService.vb
  Public ReadOnly Property TaxStateFiling_List() As TELRAREL.Common.DAL.Silos.TaxStateFiling_List.API
    Get
      ' The field decides whether to build, not the flag. The flag only records that the property
      ' was read, while a non-Nothing field is what lets the cached accessor be reused.
      If _taxStateFiling_List Is Nothing Then
        ' DBConnection.AppDbCredentials is read only on this path, so it is read at most once per
        ' successful build. If the constructor throws, the assignment never happens and the
        ' exception leaves the getter with the field still Nothing. The next read of
        ' TaxStateFiling_List then simply tries the construction again.
        _taxStateFiling_List = New TELRAREL.Common.DAL.Silos.TaxStateFiling_List.API(DBConnection.AppDbCredentials)
      End If
      ' The flag is set after the build, not before the If, so it stays accurate when construction
      ' fails: a throwing constructor skips this line and the flag is not set. On later reads this
      ' line runs again and writes True over True, which changes nothing.
      _taxStateFiling_List_IsInstantiated = True
      ' The field itself is returned, not a fresh object, so the first read and every later read
      ' hand out the reference the field holds. A caller that stores the result and a caller that
      ' reads the property again share one accessor.
      Return _taxStateFiling_List
    End Get
  End Property

  ' Private _taxStateFiling_SimpleList As TELRAREL.Common.DAL.Silos.TaxStateFiling_SimpleList.API ' repeat: declared in AppDBService.vb
  ''' <summary>
  ''' Reading this flag never builds the accessor, so it is a side-effect-free way to ask whether
  ''' the area has been used. On a fresh AppDBService it is False. After the first read of
  ''' TaxStateFiling_SimpleList it is True, and it stays True.
  ''' </summary>
  Public ReadOnly Property TaxStateFiling_SimpleList_IsInstantiated() As Boolean
    Get
      ' This reader and TaxStateFiling_SimpleList are connected only through the flag. In this
      ' file the flag is written solely by the TaxStateFiling_SimpleList getter below and read
      ' solely here.
      Return _taxStateFiling_SimpleList_IsInstantiated
    End Get
  End Property
  ''' <summary>
  ''' Trace for a fresh service. TaxStateFiling_SimpleList_IsInstantiated reads False. The first
  ''' read of this property finds the field Nothing, builds accessor A, sets the flag and returns A,
  ''' and the flag now reads True. A second read finds A in the field, skips the build, writes True
  ''' again and returns A, so the two reads give the same reference.
  ''' </summary>
  Public ReadOnly Property TaxStateFiling_SimpleList() As TELRAREL.Common.DAL.Silos.TaxStateFiling_SimpleList.API
    Get
      If _taxStateFiling_SimpleList Is Nothing Then
        _taxStateFiling_SimpleList = New TELRAREL.Common.DAL.Silos.TaxStateFiling_SimpleList.API(DBConnection.AppDbCredentials)
      End If
      ' Because the flag is written on both paths, a normal return from this getter always leaves
      ' the field non-Nothing and the flag True.
      _taxStateFiling_SimpleList_IsInstantiated = True
      Return _taxStateFiling_SimpleList
    End Get
  End Property

  ' Private _taxThreshold As TELRAREL.Common.DAL.Silos.TaxThreshold.API ' repeat: declared in AppDBService.vb
  ''' <summary>
  ''' Same meaning as the other _IsInstantiated readers: True only after TaxThreshold has been read
  ''' at least once through this AppDBService.
  ''' </summary>
  Public ReadOnly Property TaxThreshold_IsInstantiated() As Boolean
    Get
      Return _taxThreshold_IsInstantiated
    End Get
  End Property
  ''' <summary>
  ''' TaxThreshold and TaxThreshold_CaptionHelper are separate areas with separate fields and flags,
  ''' even though their names share a prefix. Reading this property builds only the TaxThreshold
  ''' accessor and leaves TaxThreshold_CaptionHelper_IsInstantiated as it was.
  ''' </summary>
  Public ReadOnly Property TaxThreshold() As TELRAREL.Common.DAL.Silos.TaxThreshold.API
    Get
      If _taxThreshold Is Nothing Then
        ' The Is Nothing test above compiles only for reference types, and New cannot target an
        ' interface, so API here is a class. The getter therefore returns a reference to the
        ' cached object, not a copy of it.
        _taxThreshold = New TELRAREL.Common.DAL.Silos.TaxThreshold.API(DBConnection.AppDbCredentials)
      End If
      _taxThreshold_IsInstantiated = True
      Return _taxThreshold
    End Get
  End Property

  ' Private _taxThreshold_CaptionHelper As TELRAREL.Common.DAL.Silos.TaxThreshold_CaptionHelper.API ' repeat: declared in AppDBService.vb
  Public ReadOnly Property TaxThreshold_CaptionHelper_IsInstantiated() As Boolean
    Get
      ' This value reflects reads of TaxThreshold_CaptionHelper only. In this file, the
      ' TaxThreshold_CaptionHelper getter is the one place that writes this flag.
      Return _taxThreshold_CaptionHelper_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property TaxThreshold_CaptionHelper() As TELRAREL.Common.DAL.Silos.TaxThreshold_CaptionHelper.API
    Get
      If _taxThreshold_CaptionHelper Is Nothing Then
        ' Exactly one argument reaches this constructor. This is the only line in the file that
        ' creates a TaxThreshold_CaptionHelper accessor, so any change to what that constructor
        ' takes has to be met here.
        _taxThreshold_CaptionHelper = New TELRAREL.Common.DAL.Silos.TaxThreshold_CaptionHelper.API(DBConnection.AppDbCredentials)
      End If
      _taxThreshold_CaptionHelper_IsInstantiated = True
      Return _taxThreshold_CaptionHelper
    End Get
  End Property

  ' Private _taxTrip As TELRAREL.Common.DAL.Silos.TaxTrip.API ' repeat: declared in AppDBService.vb
  Public ReadOnly Property TaxTrip_IsInstantiated() As Boolean
    Get
      ' TaxTrip_IsInstantiated answers for TaxTrip alone. It is not changed by reads of
      ' TaxTrip_CodeGen or TaxTrip_List, which set their own flags.
      Return _taxTrip_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property TaxTrip() As TELRAREL.Common.DAL.Silos.TaxTrip.API
    Get
      If _taxTrip Is Nothing Then
        ' TaxTrip, TaxTrip_CodeGen and TaxTrip_List are each built by their own getter, with their
        ' own read of DBConnection.AppDbCredentials. A caller that uses all three causes three API
        ' objects to exist, one per field.
        _taxTrip = New TELRAREL.Common.DAL.Silos.TaxTrip.API(DBConnection.AppDbCredentials)
      End If
      _taxTrip_IsInstantiated = True
      Return _taxTrip
    End Get
  End Property

  ' Private _taxTrip_CodeGen As TELRAREL.Common.DAL.Silos.TaxTrip_CodeGen.API ' repeat: declared in AppDBService.vb
  Public ReadOnly Property TaxTrip_CodeGen_IsInstantiated() As Boolean
    Get
      Return _taxTrip_CodeGen_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property TaxTrip_CodeGen() As TELRAREL.Common.DAL.Silos.TaxTrip_CodeGen.API
    Get
      If _taxTrip_CodeGen Is Nothing Then
        _taxTrip_CodeGen = New TELRAREL.Common.DAL.Silos.TaxTrip_CodeGen.API(DBConnection.AppDbCredentials)
      End If
      _taxTrip_CodeGen_IsInstantiated = True
      Return _taxTrip_CodeGen
    End Get
  End Property

  ' Private _taxTrip_List As TELRAREL.Common.DAL.Silos.TaxTrip_List.API ' repeat: declared in AppDBService.vb
  Public ReadOnly Property TaxTrip_List_IsInstantiated() As Boolean
    Get
      Return _taxTrip_List_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property TaxTrip_List() As TELRAREL.Common.DAL.Silos.TaxTrip_List.API
    Get
      If _taxTrip_List Is Nothing Then
        _taxTrip_List = New TELRAREL.Common.DAL.Silos.TaxTrip_List.API(DBConnection.AppDbCredentials)
      End If
      _taxTrip_List_IsInstantiated = True
      Return _taxTrip_List
    End Get
  End Property

  ' Private _taxType As TELRAREL.Common.DAL.Silos.TaxType.API ' repeat: declared in AppDBService.vb
  Public ReadOnly Property TaxType_IsInstantiated() As Boolean
    Get
      Return _taxType_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property TaxType() As TELRAREL.Common.DAL.Silos.TaxType.API
    Get
      If _taxType Is Nothing Then
        _taxType = New TELRAREL.Common.DAL.Silos.TaxType.API(DBConnection.AppDbCredentials)
      End If
      ' This assignment sits outside the If, so it marks the property as read even on a call that
      ' built nothing. The flag therefore records that TaxType was used through this property, not
      ' which call created the accessor.
      _taxType_IsInstantiated = True
      Return _taxType
    End Get
  End Property

  ' Private _taxUnemploymentBenefit As TELRAREL.Common.DAL.Silos.TaxUnemploymentBenefit.API ' repeat: declared in AppDBService.vb
  Public ReadOnly Property TaxUnemploymentBenefit_IsInstantiated() As Boolean
    Get
      Return _taxUnemploymentBenefit_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property TaxUnemploymentBenefit() As TELRAREL.Common.DAL.Silos.TaxUnemploymentBenefit.API
    Get
      If _taxUnemploymentBenefit Is Nothing Then
        _taxUnemploymentBenefit = New TELRAREL.Common.DAL.Silos.TaxUnemploymentBenefit.API(DBConnection.AppDbCredentials)
      End If
      _taxUnemploymentBenefit_IsInstantiated = True
      Return _taxUnemploymentBenefit
    End Get
  End Property

  ' Private _taxUnemploymentBenefit_List As TELRAREL.Common.DAL.Silos.TaxUnemploymentBenefit_List.API ' repeat: declared in AppDBService.vb
  Public ReadOnly Property TaxUnemploymentBenefit_List_IsInstantiated() As Boolean
    Get
      Return _taxUnemploymentBenefit_List_IsInstantiated
    End Get
  End Property
  ''' <summary>
  ''' Example: on a fresh service, read TaxUnemploymentBenefit_List once and nothing else.
  ''' TaxUnemploymentBenefit_List_IsInstantiated is then True, while
  ''' TaxUnemploymentBenefit_IsInstantiated and TaxUnemploymentBenefit_SimpleList_IsInstantiated
  ''' keep their earlier values, because each getter writes only its own flag.
  ''' </summary>
  Public ReadOnly Property TaxUnemploymentBenefit_List() As TELRAREL.Common.DAL.Silos.TaxUnemploymentBenefit_List.API
    Get
      If _taxUnemploymentBenefit_List Is Nothing Then
        _taxUnemploymentBenefit_List = New TELRAREL.Common.DAL.Silos.TaxUnemploymentBenefit_List.API(DBConnection.AppDbCredentials)
      End If
      _taxUnemploymentBenefit_List_IsInstantiated = True
      Return _taxUnemploymentBenefit_List
    End Get
  End Property

  ' Private _taxUnemploymentBenefit_SimpleList As TELRAREL.Common.DAL.Silos.TaxUnemploymentBenefit_SimpleList.API ' repeat: declared in AppDBService.vb
  Public ReadOnly Property TaxUnemploymentBenefit_SimpleList_IsInstantiated() As Boolean
    Get
      Return _taxUnemploymentBenefit_SimpleList_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property TaxUnemploymentBenefit_SimpleList() As TELRAREL.Common.DAL.Silos.TaxUnemploymentBenefit_SimpleList.API
    Get
      If _taxUnemploymentBenefit_SimpleList Is Nothing Then
        _taxUnemploymentBenefit_SimpleList = New TELRAREL.Common.DAL.Silos.TaxUnemploymentBenefit_SimpleList.API(DBConnection.AppDbCredentials)
      End If
      _taxUnemploymentBenefit_SimpleList_IsInstantiated = True
      Return _taxUnemploymentBenefit_SimpleList
    End Get
  End Property

  ' Private _taxYear_AddTaxReturnList As TELRAREL.Common.DAL.Silos.TaxYear_AddTaxReturnList.API ' repeat: declared in AppDBService.vb
  Public ReadOnly Property TaxYear_AddTaxReturnList_IsInstantiated() As Boolean
    Get
      Return _taxYear_AddTaxReturnList_IsInstantiated
    End Get
  End Property
  ''' <summary>
  ''' Until TaxYear_AddTaxReturnList is read, nothing in this file constructs its accessor or reads
  ''' DBConnection.AppDbCredentials on its behalf.
  ''' </summary>
  Public ReadOnly Property TaxYear_AddTaxReturnList() As TELRAREL.Common.DAL.Silos.TaxYear_AddTaxReturnList.API
    Get
      If _taxYear_AddTaxReturnList Is Nothing Then
        _taxYear_AddTaxReturnList = New TELRAREL.Common.DAL.Silos.TaxYear_AddTaxReturnList.API(DBConnection.AppDbCredentials)
      End If
      _taxYear_AddTaxReturnList_IsInstantiated = True
      Return _taxYear_AddTaxReturnList
    End Get
  End Property

  ' Private _taxYear_CCHTaxReturnImport As TELRAREL.Common.DAL.Silos.TaxYear_CCHTaxReturnImport.API ' repeat: declared in AppDBService.vb
  Public ReadOnly Property TaxYear_CCHTaxReturnImport_IsInstantiated() As Boolean
    Get
      Return _taxYear_CCHTaxReturnImport_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property TaxYear_CCHTaxReturnImport() As TELRAREL.Common.DAL.Silos.TaxYear_CCHTaxReturnImport.API
    Get
      ' A read that finds the field already set does only a reference check, a flag write and a
      ' return. Rereading the property inside a loop therefore costs no construction after the
      ' first successful read.
      If _taxYear_CCHTaxReturnImport Is Nothing Then
        _taxYear_CCHTaxReturnImport = New TELRAREL.Common.DAL.Silos.TaxYear_CCHTaxReturnImport.API(DBConnection.AppDbCredentials)
      End If
      _taxYear_CCHTaxReturnImport_IsInstantiated = True
      Return _taxYear_CCHTaxReturnImport
    End Get
  End Property

  ' Private _teamHoliday As TELRAREL.Common.DAL.Silos.TeamHoliday.API ' repeat: declared in AppDBService.vb
  Public ReadOnly Property TeamHoliday_IsInstantiated() As Boolean
    Get
      Return _teamHoliday_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property TeamHoliday() As TELRAREL.Common.DAL.Silos.TeamHoliday.API
    Get
      ' TeamHoliday and TeamHoliday_List are built by separate constructor calls into separate
      ' types. Whether one field is Nothing tells nothing about the other.
      If _teamHoliday Is Nothing Then
        _teamHoliday = New TELRAREL.Common.DAL.Silos.TeamHoliday.API(DBConnection.AppDbCredentials)
      End If
      _teamHoliday_IsInstantiated = True
      Return _teamHoliday
    End Get
  End Property

  ' Private _teamHoliday_List As TELRAREL.Common.DAL.Silos.TeamHoliday_List.API ' repeat: declared in AppDBService.vb
  Public ReadOnly Property TeamHoliday_List_IsInstantiated() As Boolean
    Get
      Return _teamHoliday_List_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property TeamHoliday_List() As TELRAREL.Common.DAL.Silos.TeamHoliday_List.API
    Get
      If _teamHoliday_List Is Nothing Then
        _teamHoliday_List = New TELRAREL.Common.DAL.Silos.TeamHoliday_List.API(DBConnection.AppDbCredentials)
      End If
      _teamHoliday_List_IsInstantiated = True
      Return _teamHoliday_List
    End Get
  End Property

  ' Private _teamLeave As TELRAREL.Common.DAL.Silos.TeamLeave.API ' repeat: declared in AppDBService.vb
  Public ReadOnly Property TeamLeave_IsInstantiated() As Boolean
    Get
      Return _teamLeave_IsInstantiated
    End Get
  End Property
  ''' <summary>
  ''' TeamLeave has its own field, separate from TeamLeave_Approve, TeamLeave_List,
  ''' TeamLeaveAllowance, TeamLeaveBlackout and TeamLeaveType. Each of those is built and flagged
  ''' only when its own property is read.
  ''' </summary>
  Public ReadOnly Property TeamLeave() As TELRAREL.Common.DAL.Silos.TeamLeave.API
    Get
      If _teamLeave Is Nothing Then
        _teamLeave = New TELRAREL.Common.DAL.Silos.TeamLeave.API(DBConnection.AppDbCredentials)
      End If
      _teamLeave_IsInstantiated = True
      Return _teamLeave
    End Get
  End Property

  ' Private _teamLeave_Approve As TELRAREL.Common.DAL.Silos.TeamLeave_Approve.API ' repeat: declared in AppDBService.vb
  Public ReadOnly Property TeamLeave_Approve_IsInstantiated() As Boolean
    Get
      Return _teamLeave_Approve_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property TeamLeave_Approve() As TELRAREL.Common.DAL.Silos.TeamLeave_Approve.API
    Get
      ' If this construction throws, TeamLeave_Approve_IsInstantiated is not set and the field
      ' stays Nothing. A caller that catches the exception and reads TeamLeave_Approve again gets
      ' a fresh attempt, not a stored failure.
      If _teamLeave_Approve Is Nothing Then
        _teamLeave_Approve = New TELRAREL.Common.DAL.Silos.TeamLeave_Approve.API(DBConnection.AppDbCredentials)
      End If
      _teamLeave_Approve_IsInstantiated = True
      Return _teamLeave_Approve
    End Get
  End Property

  ' Private _teamLeave_List As TELRAREL.Common.DAL.Silos.TeamLeave_List.API ' repeat: declared in AppDBService.vb
  Public ReadOnly Property TeamLeave_List_IsInstantiated() As Boolean
    Get
      Return _teamLeave_List_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property TeamLeave_List() As TELRAREL.Common.DAL.Silos.TeamLeave_List.API
    Get
      If _teamLeave_List Is Nothing Then
        _teamLeave_List = New TELRAREL.Common.DAL.Silos.TeamLeave_List.API(DBConnection.AppDbCredentials)
      End If
      _teamLeave_List_IsInstantiated = True
      Return _teamLeave_List
    End Get
  End Property

  ' Private _teamLeaveAllowance As TELRAREL.Common.DAL.Silos.TeamLeaveAllowance.API ' repeat: declared in AppDBService.vb
  Public ReadOnly Property TeamLeaveAllowance_IsInstantiated() As Boolean
    Get
      Return _teamLeaveAllowance_IsInstantiated
    End Get
  End Property
  ''' <summary>
  ''' TeamLeaveAllowance and TeamLeaveAllowance_Refresh return API types from different namespaces.
  ''' This file sets up nothing they share beyond DBConnection.AppDbCredentials, which each one
  ''' reads when it is built.
  ''' </summary>
  Public ReadOnly Property TeamLeaveAllowance() As TELRAREL.Common.DAL.Silos.TeamLeaveAllowance.API
    Get
      If _teamLeaveAllowance Is Nothing Then
        _teamLeaveAllowance = New TELRAREL.Common.DAL.Silos.TeamLeaveAllowance.API(DBConnection.AppDbCredentials)
      End If
      _teamLeaveAllowance_IsInstantiated = True
      Return _teamLeaveAllowance
    End Get
  End Property

  ' Private _teamLeaveAllowance_Refresh As TELRAREL.Common.DAL.Silos.TeamLeaveAllowance_Refresh.API ' repeat: declared in AppDBService.vb
  Public ReadOnly Property TeamLeaveAllowance_Refresh_IsInstantiated() As Boolean
    Get
      Return _teamLeaveAllowance_Refresh_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property TeamLeaveAllowance_Refresh() As TELRAREL.Common.DAL.Silos.TeamLeaveAllowance_Refresh.API
    Get
      If _teamLeaveAllowance_Refresh Is Nothing Then
        _teamLeaveAllowance_Refresh = New TELRAREL.Common.DAL.Silos.TeamLeaveAllowance_Refresh.API(DBConnection.AppDbCredentials)
      End If
      _teamLeaveAllowance_Refresh_IsInstantiated = True
      Return _teamLeaveAllowance_Refresh
    End Get
  End Property

  ' Private _teamLeaveBlackout As TELRAREL.Common.DAL.Silos.TeamLeaveBlackout.API ' repeat: declared in AppDBService.vb
  Public ReadOnly Property TeamLeaveBlackout_IsInstantiated() As Boolean
    Get
      Return _teamLeaveBlackout_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property TeamLeaveBlackout() As TELRAREL.Common.DAL.Silos.TeamLeaveBlackout.API
    Get
      If _teamLeaveBlackout Is Nothing Then
        _teamLeaveBlackout = New TELRAREL.Common.DAL.Silos.TeamLeaveBlackout.API(DBConnection.AppDbCredentials)
      End If
      _teamLeaveBlackout_IsInstantiated = True
      Return _teamLeaveBlackout
    End Get
  End Property

  ' Private _teamLeaveType As TELRAREL.Common.DAL.Silos.TeamLeaveType.API ' repeat: declared in AppDBService.vb
  Public ReadOnly Property TeamLeaveType_IsInstantiated() As Boolean
    Get
      Return _teamLeaveType_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property TeamLeaveType() As TELRAREL.Common.DAL.Silos.TeamLeaveType.API
    Get
      If _teamLeaveType Is Nothing Then
        _teamLeaveType = New TELRAREL.Common.DAL.Silos.TeamLeaveType.API(DBConnection.AppDbCredentials)
      End If
      _teamLeaveType_IsInstantiated = True
      Return _teamLeaveType
    End Get
  End Property

  ' Private _teamRole As TELRAREL.Common.DAL.Silos.TeamRole.API ' repeat: declared in AppDBService.vb
  Public ReadOnly Property TeamRole_IsInstantiated() As Boolean
    Get
      Return _teamRole_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property TeamRole() As TELRAREL.Common.DAL.Silos.TeamRole.API
    Get
      If _teamRole Is Nothing Then
        _teamRole = New TELRAREL.Common.DAL.Silos.TeamRole.API(DBConnection.AppDbCredentials)
      End If
      _teamRole_IsInstantiated = True
      Return _teamRole
    End Get
  End Property

  ' Private _template As TELRAREL.Common.DAL.Silos.Template.API ' repeat: declared in AppDBService.vb
  Public ReadOnly Property Template_IsInstantiated() As Boolean
    Get
      Return _template_IsInstantiated
    End Get
  End Property
  ''' <summary>
  ''' Any state the Template accessor keeps between calls is seen by every caller that reads it
  ''' through this service, because they all receive the reference held in _template.
  ''' </summary>
  Public ReadOnly Property Template() As TELRAREL.Common.DAL.Silos.Template.API
    Get
      If _template Is Nothing Then
        _template = New TELRAREL.Common.DAL.Silos.Template.API(DBConnection.AppDbCredentials)
      End If
      _template_IsInstantiated = True
      Return _template
    End Get
  End Property

  ' Private _templateFile As TELRAREL.Common.DAL.Silos.TemplateFile.API ' repeat: declared in AppDBService.vb
  Public ReadOnly Property TemplateFile_IsInstantiated() As Boolean
    Get
      Return _templateFile_IsInstantiated
    End Get
  End Property
  ''' <summary>
  ''' Template, TemplateFile, TemplateFragment and TemplateSection each keep their own field.
  ''' Reading all four builds four accessors, and the four _IsInstantiated readers show which of
  ''' them were used.
  ''' </summary>
  Public ReadOnly Property TemplateFile() As TELRAREL.Common.DAL.Silos.TemplateFile.API
    Get
      If _templateFile Is Nothing Then
        _templateFile = New TELRAREL.Common.DAL.Silos.TemplateFile.API(DBConnection.AppDbCredentials)
      End If
      _templateFile_IsInstantiated = True
      Return _templateFile
    End Get
  End Property

  ' Private _templateFragment As TELRAREL.Common.DAL.Silos.TemplateFragment.API ' repeat: declared in AppDBService.vb
  Public ReadOnly Property TemplateFragment_IsInstantiated() As Boolean
    Get
      Return _templateFragment_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property TemplateFragment() As TELRAREL.Common.DAL.Silos.TemplateFragment.API
    Get
      If _templateFragment Is Nothing Then
        _templateFragment = New TELRAREL.Common.DAL.Silos.TemplateFragment.API(DBConnection.AppDbCredentials)
      End If
      _templateFragment_IsInstantiated = True
      Return _templateFragment
    End Get
  End Property

  ' Private _templateSection As TELRAREL.Common.DAL.Silos.TemplateSection.API ' repeat: declared in AppDBService.vb
  Public ReadOnly Property TemplateSection_IsInstantiated() As Boolean
    Get
      Return _templateSection_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property TemplateSection() As TELRAREL.Common.DAL.Silos.TemplateSection.API
    Get
      If _templateSection Is Nothing Then
        _templateSection = New TELRAREL.Common.DAL.Silos.TemplateSection.API(DBConnection.AppDbCredentials)
      End If
      _templateSection_IsInstantiated = True
      Return _templateSection
    End Get
  End Property

  ' Private _timesheet As TELRAREL.Common.DAL.Silos.Timesheet.API ' repeat: declared in AppDBService.vb
  Public ReadOnly Property Timesheet_IsInstantiated() As Boolean
    Get
      Return _timesheet_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property Timesheet() As TELRAREL.Common.DAL.Silos.Timesheet.API
    Get
      If _timesheet Is Nothing Then
        _timesheet = New TELRAREL.Common.DAL.Silos.Timesheet.API(DBConnection.AppDbCredentials)
      End If
      ' By the time a caller holds the Timesheet accessor, Timesheet_IsInstantiated already reads
      ' True, because the flag is written before the return.
      _timesheet_IsInstantiated = True
      Return _timesheet
    End Get
  End Property

  ' Private _timesheet_List As TELRAREL.Common.DAL.Silos.Timesheet_List.API ' repeat: declared in AppDBService.vb
  Public ReadOnly Property Timesheet_List_IsInstantiated() As Boolean
    Get
      Return _timesheet_List_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property Timesheet_List() As TELRAREL.Common.DAL.Silos.Timesheet_List.API
    Get
      If _timesheet_List Is Nothing Then
        _timesheet_List = New TELRAREL.Common.DAL.Silos.Timesheet_List.API(DBConnection.AppDbCredentials)
      End If
      _timesheet_List_IsInstantiated = True
      Return _timesheet_List
    End Get
  End Property

  ' Private _timesheetKPI_List As TELRAREL.Common.DAL.Silos.TimesheetKPI_List.API ' repeat: declared in AppDBService.vb
  Public ReadOnly Property TimesheetKPI_List_IsInstantiated() As Boolean
    Get
      Return _timesheetKPI_List_IsInstantiated
    End Get
  End Property
  ''' <summary>
  ''' TimesheetKPI_List, TimesheetKPI_Refresh and TimesheetKPI_SummaryList are three independent
  ''' areas. Using one of them neither builds nor flags the other two.
  ''' </summary>
  Public ReadOnly Property TimesheetKPI_List() As TELRAREL.Common.DAL.Silos.TimesheetKPI_List.API
    Get
      If _timesheetKPI_List Is Nothing Then
        _timesheetKPI_List = New TELRAREL.Common.DAL.Silos.TimesheetKPI_List.API(DBConnection.AppDbCredentials)
      End If
      _timesheetKPI_List_IsInstantiated = True
      Return _timesheetKPI_List
    End Get
  End Property

  ' Private _timesheetKPI_Refresh As TELRAREL.Common.DAL.Silos.TimesheetKPI_Refresh.API ' repeat: declared in AppDBService.vb
  Public ReadOnly Property TimesheetKPI_Refresh_IsInstantiated() As Boolean
    Get
      Return _timesheetKPI_Refresh_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property TimesheetKPI_Refresh() As TELRAREL.Common.DAL.Silos.TimesheetKPI_Refresh.API
    Get
      If _timesheetKPI_Refresh Is Nothing Then
        _timesheetKPI_Refresh = New TELRAREL.Common.DAL.Silos.TimesheetKPI_Refresh.API(DBConnection.AppDbCredentials)
      End If
      _timesheetKPI_Refresh_IsInstantiated = True
      Return _timesheetKPI_Refresh
    End Get
  End Property

  ' Private _timesheetKPI_SummaryList As TELRAREL.Common.DAL.Silos.TimesheetKPI_SummaryList.API ' repeat: declared in AppDBService.vb
  Public ReadOnly Property TimesheetKPI_SummaryList_IsInstantiated() As Boolean
    Get
      Return _timesheetKPI_SummaryList_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property TimesheetKPI_SummaryList() As TELRAREL.Common.DAL.Silos.TimesheetKPI_SummaryList.API
    Get
      If _timesheetKPI_SummaryList Is Nothing Then
        _timesheetKPI_SummaryList = New TELRAREL.Common.DAL.Silos.TimesheetKPI_SummaryList.API(DBConnection.AppDbCredentials)
      End If
      _timesheetKPI_SummaryList_IsInstantiated = True
      Return _timesheetKPI_SummaryList
    End Get
  End Property

  ' Private _timesheetSubType As TELRAREL.Common.DAL.Silos.TimesheetSubType.API ' repeat: declared in AppDBService.vb
  Public ReadOnly Property TimesheetSubType_IsInstantiated() As Boolean
    Get
      Return _timesheetSubType_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property TimesheetSubType() As TELRAREL.Common.DAL.Silos.TimesheetSubType.API
    Get
      If _timesheetSubType Is Nothing Then
        _timesheetSubType = New TELRAREL.Common.DAL.Silos.TimesheetSubType.API(DBConnection.AppDbCredentials)
      End If
      _timesheetSubType_IsInstantiated = True
      Return _timesheetSubType
    End Get
  End Property

  ' Private _timesheetType As TELRAREL.Common.DAL.Silos.TimesheetType.API ' repeat: declared in AppDBService.vb
  Public ReadOnly Property TimesheetType_IsInstantiated() As Boolean
    Get
      Return _timesheetType_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property TimesheetType() As TELRAREL.Common.DAL.Silos.TimesheetType.API
    Get
      If _timesheetType Is Nothing Then
        _timesheetType = New TELRAREL.Common.DAL.Silos.TimesheetType.API(DBConnection.AppDbCredentials)
      End If
      _timesheetType_IsInstantiated = True
      Return _timesheetType
    End Get
  End Property

  ' Private _timeZone As TELRAREL.Common.DAL.Silos.TimeZone.API ' repeat: declared in AppDBService.vb
  Public ReadOnly Property TimeZone_IsInstantiated() As Boolean
    Get
      Return _timeZone_IsInstantiated
    End Get
  End Property
  ''' <summary>
  ''' The type is written out in full here. Inside this class an unqualified TimeZone names this
  ''' property, and System also declares a TimeZone type, so the full path is what selects the Silos
  ''' accessor.
  ''' </summary>
  Public ReadOnly Property TimeZone() As TELRAREL.Common.DAL.Silos.TimeZone.API
    Get
      If _timeZone Is Nothing Then
        _timeZone = New TELRAREL.Common.DAL.Silos.TimeZone.API(DBConnection.AppDbCredentials)
      End If
      _timeZone_IsInstantiated = True
      Return _timeZone
    End Get
  End Property

  ' Private _topData_TaxReturn As TELRAREL.Common.DAL.Silos.TopData_TaxReturn.API ' repeat: declared in AppDBService.vb
  Public ReadOnly Property TopData_TaxReturn_IsInstantiated() As Boolean
    Get
      Return _topData_TaxReturn_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property TopData_TaxReturn() As TELRAREL.Common.DAL.Silos.TopData_TaxReturn.API
    Get
      If _topData_TaxReturn Is Nothing Then
        _topData_TaxReturn = New TELRAREL.Common.DAL.Silos.TopData_TaxReturn.API(DBConnection.AppDbCredentials)
      End If
      _topData_TaxReturn_IsInstantiated = True
      Return _topData_TaxReturn
    End Get
  End Property

  ' Private _trafficLight As TELRAREL.Common.DAL.Silos.TrafficLight.API ' repeat: declared in AppDBService.vb
  Public ReadOnly Property TrafficLight_IsInstantiated() As Boolean
    Get
      Return _trafficLight_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property TrafficLight() As TELRAREL.Common.DAL.Silos.TrafficLight.API
    Get
      If _trafficLight Is Nothing Then
        _trafficLight = New TELRAREL.Common.DAL.Silos.TrafficLight.API(DBConnection.AppDbCredentials)
      End If
      _trafficLight_IsInstantiated = True
      Return _trafficLight
    End Get
  End Property

  ' Private _tSJType As TELRAREL.Common.DAL.Silos.TSJType.API ' repeat: declared in AppDBService.vb
  Public ReadOnly Property TSJType_IsInstantiated() As Boolean
    Get
      Return _tSJType_IsInstantiated
    End Get
  End Property
  ''' <summary>
  ''' TSJType and TSJType_Usage below keep separate fields and flags. Reading TSJType leaves
  ''' TSJType_Usage_IsInstantiated as it was.
  ''' </summary>
  Public ReadOnly Property TSJType() As TELRAREL.Common.DAL.Silos.TSJType.API
    Get
      If _tSJType Is Nothing Then
        _tSJType = New TELRAREL.Common.DAL.Silos.TSJType.API(DBConnection.AppDbCredentials)
      End If
      _tSJType_IsInstantiated = True
      Return _tSJType
    End Get
  End Property

  ' Private _tSJType_Usage As TELRAREL.Common.DAL.Silos.TSJType_Usage.API ' repeat: declared in AppDBService.vb
  Public ReadOnly Property TSJType_Usage_IsInstantiated() As Boolean
    Get
      Return _tSJType_Usage_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property TSJType_Usage() As TELRAREL.Common.DAL.Silos.TSJType_Usage.API
    Get
      If _tSJType_Usage Is Nothing Then
        _tSJType_Usage = New TELRAREL.Common.DAL.Silos.TSJType_Usage.API(DBConnection.AppDbCredentials)
      End If
      _tSJType_Usage_IsInstantiated = True
      Return _tSJType_Usage
    End Get
  End Property

  ' Private _twoFactorDevice As TELRAREL.Common.DAL.Silos.TwoFactorDevice.API ' repeat: declared in AppDBService.vb
  Public ReadOnly Property TwoFactorDevice_IsInstantiated() As Boolean
    Get
      Return _twoFactorDevice_IsInstantiated
    End Get
  End Property
  ''' <summary>
  ''' The construction here runs only while _twoFactorDevice is Nothing. It reads nothing from the
  ''' TwoFactorDevice_Overnight or TwoFactorType areas below.
  ''' </summary>
  Public ReadOnly Property TwoFactorDevice() As TELRAREL.Common.DAL.Silos.TwoFactorDevice.API
    Get
      If _twoFactorDevice Is Nothing Then
        _twoFactorDevice = New TELRAREL.Common.DAL.Silos.TwoFactorDevice.API(DBConnection.AppDbCredentials)
      End If
      _twoFactorDevice_IsInstantiated = True
      Return _twoFactorDevice
    End Get
  End Property

  ' Private _twoFactorDevice_Overnight As TELRAREL.Common.DAL.Silos.TwoFactorDevice_Overnight.API ' repeat: declared in AppDBService.vb
  Public ReadOnly Property TwoFactorDevice_Overnight_IsInstantiated() As Boolean
    Get
      Return _twoFactorDevice_Overnight_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property TwoFactorDevice_Overnight() As TELRAREL.Common.DAL.Silos.TwoFactorDevice_Overnight.API
    Get
      ' Example: read TwoFactorDevice_Overnight twice and never read TwoFactorDevice. There is one
      ' construction in total, TwoFactorDevice_Overnight_IsInstantiated reads True and
      ' TwoFactorDevice_IsInstantiated keeps its earlier value.
      If _twoFactorDevice_Overnight Is Nothing Then
        _twoFactorDevice_Overnight = New TELRAREL.Common.DAL.Silos.TwoFactorDevice_Overnight.API(DBConnection.AppDbCredentials)
      End If
      _twoFactorDevice_Overnight_IsInstantiated = True
      Return _twoFactorDevice_Overnight
    End Get
  End Property

  ' Private _twoFactorType As TELRAREL.Common.DAL.Silos.TwoFactorType.API ' repeat: declared in AppDBService.vb
  Public ReadOnly Property TwoFactorType_IsInstantiated() As Boolean
    Get
      Return _twoFactorType_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property TwoFactorType() As TELRAREL.Common.DAL.Silos.TwoFactorType.API
    Get
      If _twoFactorType Is Nothing Then
        _twoFactorType = New TELRAREL.Common.DAL.Silos.TwoFactorType.API(DBConnection.AppDbCredentials)
      End If
      _twoFactorType_IsInstantiated = True
      Return _twoFactorType
    End Get
  End Property

  ' Private _userGroup As TELRAREL.Common.DAL.Silos.UserGroup.API ' repeat: declared in AppDBService.vb
  Public ReadOnly Property UserGroup_IsInstantiated() As Boolean
    Get
      Return _userGroup_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property UserGroup() As TELRAREL.Common.DAL.Silos.UserGroup.API
    Get
      If _userGroup Is Nothing Then
        _userGroup = New TELRAREL.Common.DAL.Silos.UserGroup.API(DBConnection.AppDbCredentials)
      End If
      _userGroup_IsInstantiated = True
      Return _userGroup
    End Get
  End Property

  ' Private _uSState As TELRAREL.Common.DAL.Silos.USState.API ' repeat: declared in AppDBService.vb
  Public ReadOnly Property USState_IsInstantiated() As Boolean
    Get
      ' _uSState is the area name with only its first letter lowered, the spelling every backing
      ' field and flag in this file follows. A search for a field has to use that exact form.
      Return _uSState_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property USState() As TELRAREL.Common.DAL.Silos.USState.API
    Get
      If _uSState Is Nothing Then
        _uSState = New TELRAREL.Common.DAL.Silos.USState.API(DBConnection.AppDbCredentials)
      End If
      _uSState_IsInstantiated = True
      Return _uSState
    End Get
  End Property

  ' Private _visaType As TELRAREL.Common.DAL.Silos.VisaType.API ' repeat: declared in AppDBService.vb
  Public ReadOnly Property VisaType_IsInstantiated() As Boolean
    Get
      Return _visaType_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property VisaType() As TELRAREL.Common.DAL.Silos.VisaType.API
    Get
      If _visaType Is Nothing Then
        _visaType = New TELRAREL.Common.DAL.Silos.VisaType.API(DBConnection.AppDbCredentials)
      End If
      _visaType_IsInstantiated = True
      Return _visaType
    End Get
  End Property

  ' Private _websiteAction As TELRAREL.Common.DAL.Silos.WebsiteAction.API ' repeat: declared in AppDBService.vb
  Public ReadOnly Property WebsiteAction_IsInstantiated() As Boolean
    Get
      Return _websiteAction_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property WebsiteAction() As TELRAREL.Common.DAL.Silos.WebsiteAction.API
    Get
      If _websiteAction Is Nothing Then
        _websiteAction = New TELRAREL.Common.DAL.Silos.WebsiteAction.API(DBConnection.AppDbCredentials)
      End If
      _websiteAction_IsInstantiated = True
      Return _websiteAction
    End Get
  End Property

  ' Private _winScreen As TELRAREL.Common.DAL.Silos.WinScreen.API ' repeat: declared in AppDBService.vb
  Public ReadOnly Property WinScreen_IsInstantiated() As Boolean
    Get
      Return _winScreen_IsInstantiated
    End Get
  End Property
  ''' <summary>
  ''' WinScreen and WinScreen_SortOrder are built from different API types into different fields.
  ''' Reading one leaves the other's field and flag untouched.
  ''' </summary>
  Public ReadOnly Property WinScreen() As TELRAREL.Common.DAL.Silos.WinScreen.API
    Get
      If _winScreen Is Nothing Then
        _winScreen = New TELRAREL.Common.DAL.Silos.WinScreen.API(DBConnection.AppDbCredentials)
      End If
      _winScreen_IsInstantiated = True
      Return _winScreen
    End Get
  End Property

  ' Private _winScreen_SortOrder As TELRAREL.Common.DAL.Silos.WinScreen_SortOrder.API ' repeat: declared in AppDBService.vb
  Public ReadOnly Property WinScreen_SortOrder_IsInstantiated() As Boolean
    Get
      Return _winScreen_SortOrder_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property WinScreen_SortOrder() As TELRAREL.Common.DAL.Silos.WinScreen_SortOrder.API
    Get
      If _winScreen_SortOrder Is Nothing Then
        _winScreen_SortOrder = New TELRAREL.Common.DAL.Silos.WinScreen_SortOrder.API(DBConnection.AppDbCredentials)
      End If
      _winScreen_SortOrder_IsInstantiated = True
      Return _winScreen_SortOrder
    End Get
  End Property

  ' Private _workflowAction As TELRAREL.Common.DAL.Silos.WorkflowAction.API ' repeat: declared in AppDBService.vb
  Public ReadOnly Property WorkflowAction_IsInstantiated() As Boolean
    Get
      Return _workflowAction_IsInstantiated
    End Get
  End Property
  ''' <summary>
  ''' WorkflowAction, WorkflowAction_Refresh and WorkflowAction_SimpleList are independent. A caller
  ''' using all three causes three separate constructions, each with its own read of
  ''' DBConnection.AppDbCredentials.
  ''' </summary>
  Public ReadOnly Property WorkflowAction() As TELRAREL.Common.DAL.Silos.WorkflowAction.API
    Get
      If _workflowAction Is Nothing Then
        _workflowAction = New TELRAREL.Common.DAL.Silos.WorkflowAction.API(DBConnection.AppDbCredentials)
      End If
      _workflowAction_IsInstantiated = True
      Return _workflowAction
    End Get
  End Property

  ' Private _workflowAction_Refresh As TELRAREL.Common.DAL.Silos.WorkflowAction_Refresh.API ' repeat: declared in AppDBService.vb
  Public ReadOnly Property WorkflowAction_Refresh_IsInstantiated() As Boolean
    Get
      Return _workflowAction_Refresh_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property WorkflowAction_Refresh() As TELRAREL.Common.DAL.Silos.WorkflowAction_Refresh.API
    Get
      If _workflowAction_Refresh Is Nothing Then
        _workflowAction_Refresh = New TELRAREL.Common.DAL.Silos.WorkflowAction_Refresh.API(DBConnection.AppDbCredentials)
      End If
      _workflowAction_Refresh_IsInstantiated = True
      Return _workflowAction_Refresh
    End Get
  End Property

  ' Private _workflowAction_SimpleList As TELRAREL.Common.DAL.Silos.WorkflowAction_SimpleList.API ' repeat: declared in AppDBService.vb
  Public ReadOnly Property WorkflowAction_SimpleList_IsInstantiated() As Boolean
    Get
      Return _workflowAction_SimpleList_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property WorkflowAction_SimpleList() As TELRAREL.Common.DAL.Silos.WorkflowAction_SimpleList.API
    Get
      If _workflowAction_SimpleList Is Nothing Then
        _workflowAction_SimpleList = New TELRAREL.Common.DAL.Silos.WorkflowAction_SimpleList.API(DBConnection.AppDbCredentials)
      End If
      _workflowAction_SimpleList_IsInstantiated = True
      Return _workflowAction_SimpleList
    End Get
  End Property

  ' Private _workflowStatus As TELRAREL.Common.DAL.Silos.WorkflowStatus.API ' repeat: declared in AppDBService.vb
  Public ReadOnly Property WorkflowStatus_IsInstantiated() As Boolean
    Get
      Return _workflowStatus_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property WorkflowStatus() As TELRAREL.Common.DAL.Silos.WorkflowStatus.API
    Get
      ' Only a Nothing field triggers construction. When _workflowStatus already holds an
      ' accessor, this getter creates nothing and returns the held object.
      If _workflowStatus Is Nothing Then
        _workflowStatus = New TELRAREL.Common.DAL.Silos.WorkflowStatus.API(DBConnection.AppDbCredentials)
      End If
      _workflowStatus_IsInstantiated = True
      Return _workflowStatus
    End Get
  End Property

  ' Private _workflowStatus_SimpleList As TELRAREL.Common.DAL.Silos.WorkflowStatus_SimpleList.API ' repeat: declared in AppDBService.vb
  Public ReadOnly Property WorkflowStatus_SimpleList_IsInstantiated() As Boolean
    Get
      Return _workflowStatus_SimpleList_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property WorkflowStatus_SimpleList() As TELRAREL.Common.DAL.Silos.WorkflowStatus_SimpleList.API
    Get
      If _workflowStatus_SimpleList Is Nothing Then
        _workflowStatus_SimpleList = New TELRAREL.Common.DAL.Silos.WorkflowStatus_SimpleList.API(DBConnection.AppDbCredentials)
      End If
      _workflowStatus_SimpleList_IsInstantiated = True
      Return _workflowStatus_SimpleList
    End Get
  End Property

  ' Private _workflowStatus_SortOrder As TELRAREL.Common.DAL.Silos.WorkflowStatus_SortOrder.API ' repeat: declared in AppDBService.vb
  Public ReadOnly Property WorkflowStatus_SortOrder_IsInstantiated() As Boolean
    Get
      Return _workflowStatus_SortOrder_IsInstantiated
    End Get
  End Property
  ''' <summary>
  ''' WorkflowStatus_SortOrder is flagged separately from WorkflowStatus and
  ''' WorkflowStatus_SimpleList. Checking which of the three were used requires reading all three
  ''' _IsInstantiated properties.
  ''' </summary>
  Public ReadOnly Property WorkflowStatus_SortOrder() As TELRAREL.Common.DAL.Silos.WorkflowStatus_SortOrder.API
    Get
      If _workflowStatus_SortOrder Is Nothing Then
        _workflowStatus_SortOrder = New TELRAREL.Common.DAL.Silos.WorkflowStatus_SortOrder.API(DBConnection.AppDbCredentials)
      End If
      _workflowStatus_SortOrder_IsInstantiated = True
      Return _workflowStatus_SortOrder
    End Get
  End Property

  ' Private _workflowType As TELRAREL.Common.DAL.Silos.WorkflowType.API ' repeat: declared in AppDBService.vb
  Public ReadOnly Property WorkflowType_IsInstantiated() As Boolean
    Get
      Return _workflowType_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property WorkflowType() As TELRAREL.Common.DAL.Silos.WorkflowType.API
    Get
      If _workflowType Is Nothing Then
        _workflowType = New TELRAREL.Common.DAL.Silos.WorkflowType.API(DBConnection.AppDbCredentials)
      End If
      _workflowType_IsInstantiated = True
      Return _workflowType
    End Get
  End Property

  ' Private _workPattern As TELRAREL.Common.DAL.Silos.WorkPattern.API ' repeat: declared in AppDBService.vb
  Public ReadOnly Property WorkPattern_IsInstantiated() As Boolean
    Get
      Return _workPattern_IsInstantiated
    End Get
  End Property
  ''' <summary>
  ''' Reading WorkPattern a second time returns the accessor built on the first successful read. No
  ''' second construction takes place while the field still holds it.
  ''' </summary>
  Public ReadOnly Property WorkPattern() As TELRAREL.Common.DAL.Silos.WorkPattern.API
    Get
      If _workPattern Is Nothing Then
        _workPattern = New TELRAREL.Common.DAL.Silos.WorkPattern.API(DBConnection.AppDbCredentials)
      End If
      _workPattern_IsInstantiated = True
      Return _workPattern
    End Get
  End Property

  ' Private _yNAnswer As TELRAREL.Common.DAL.Silos.YNAnswer.API ' repeat: declared in AppDBService.vb
  Public ReadOnly Property YNAnswer_IsInstantiated() As Boolean
    Get
      Return _yNAnswer_IsInstantiated
    End Get
  End Property
  ''' <summary>
  ''' Nothing in this file sets _yNAnswer back to Nothing. Once built, the YNAnswer accessor
  ''' therefore keeps being returned, and later values of DBConnection.AppDbCredentials are not
  ''' passed to it by this getter.
  ''' </summary>
  Public ReadOnly Property YNAnswer() As TELRAREL.Common.DAL.Silos.YNAnswer.API
    Get
      If _yNAnswer Is Nothing Then
        _yNAnswer = New TELRAREL.Common.DAL.Silos.YNAnswer.API(DBConnection.AppDbCredentials)
      End If
      _yNAnswer_IsInstantiated = True
      ' The flag is written before this return, so any caller that receives the YNAnswer accessor
      ' will see YNAnswer_IsInstantiated as True.
      Return _yNAnswer
    End Get
  End Property

End Class
End Namespace
