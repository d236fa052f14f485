' Holds a read-only snapshot of the list screen's state as three flags, set only by the
' constructor. A default State value has all three flags False.
Namespace Timesheet.List

	Public Structure State

		Public ReadOnly Property HasNoGridData As Boolean
		Public ReadOnly Property TimesheetTypeIDFilter_IsNotInternal As Boolean
		Public ReadOnly Property TimesheetTypeIDFilter_IsNotProject As Boolean

		Public Sub New(HasNoGridData As Boolean, TimesheetTypeIDFilter_IsNotInternal As Boolean, TimesheetTypeIDFilter_IsNotProject As Boolean)
			_HasNoGridData = HasNoGridData
			_TimesheetTypeIDFilter_IsNotInternal = TimesheetTypeIDFilter_IsNotInternal
			_TimesheetTypeIDFilter_IsNotProject = TimesheetTypeIDFilter_IsNotProject
		End Sub

	End Structure

End Namespace
