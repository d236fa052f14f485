Namespace TeamLeave.Editor
''' <summary>
''' A read-only snapshot of the editor's flags, set only through the constructor.
''' </summary>
Public Structure State
  Public ReadOnly Property Add As Boolean
  Public ReadOnly Property Edit As Boolean
  Public ReadOnly Property HasTeamHolidayID As Boolean
  Public ReadOnly Property IsApproved As Boolean
  Public ReadOnly Property LeaveTypeID_IsNotPublicHoliday As Boolean

  ''' <summary>
  ''' Takes all five flags by position, in the same order as the properties; because State is a
  ''' Structure, its default value instead leaves every flag False.
  ''' </summary>
  Public Sub New(ByVal Add As Boolean,
                 ByVal Edit As Boolean,
                 ByVal HasTeamHolidayID As Boolean,
                 ByVal IsApproved As Boolean,
                 ByVal LeaveTypeID_IsNotPublicHoliday As Boolean)
    ' Me is needed because each parameter has the same name as its property and would otherwise
    ' hide it; read-only properties can only be assigned here.
    Me.Add = Add
    Me.Edit = Edit
    Me.HasTeamHolidayID = HasTeamHolidayID
    Me.IsApproved = IsApproved
    Me.LeaveTypeID_IsNotPublicHoliday = LeaveTypeID_IsNotPublicHoliday
  End Sub
End Structure
End Namespace
