Namespace Reports.Constants
	''' <summary>
	''' Workflow types that the report headers tell apart (CustomCommon.StandardHeader picks the tax
	''' logo for a tax workflow); the values are those of DAL.Constants.Enums.WorkflowType.
	''' </summary>
	Public Enum WorkflowType
		US_Individual_Tax = 1
	End Enum
End Namespace
