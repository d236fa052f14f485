' Column-name constants for workflow status rows, so all code reads fields by one shared spelling.
' ApplyLinq uses WORKFLOWSTATUSID and ISACTIVE.
Namespace DAL.Silos.WorkflowStatus
    Public Module Fields
        Public ISCOMPLETE As String = "ISCOMPLETE"
        Public ISINHOUSE As String = "ISINHOUSE"
        Public WORKFLOWSTATUSID As String = "WORKFLOWSTATUSID"
        Public WORKFLOWSTATUSNAME As String = "WORKFLOWSTATUSNAME"
        Public SORTORDER As String = "SORTORDER"
        Public WORKFLOWACTIONSTATUSCOUNT As String = "WORKFLOWACTIONSTATUSCOUNT"
        Public ISINITIAL As String = "ISINITIAL"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
        ''' <summary>
        ''' ApplyLinq reads this column as a non-nullable Boolean when it filters for active rows.
        ''' </summary>
        Public ISACTIVE As String = "ISACTIVE"
        Public WORKFLOWACTIONASSIGNTOSTATUSCOUNT As String = "WORKFLOWACTIONASSIGNTOSTATUSCOUNT"
        Public ISWORKABLE As String = "ISWORKABLE"

    End Module
End Namespace
