' Column names for reading rows of WorkflowAction_SimpleList MasterData. Each is taken with NameOf
' from TableObjects.WorkflowAction_SimpleList, so renaming a member there changes its string here.
' ApplyLinq reads four of these: ISACTIVE, WORKFLOWACTIONID, WORKFLOWSTATUSID and WORKFLOWTYPEID.
Namespace DAL.Silos.WorkflowAction_SimpleList
    Public Module Fields

        Public ISACTIVE As String = NameOf(TableObjects.WorkflowAction_SimpleList.ISACTIVE)
        Public WORKFLOWACTIONID As String = NameOf(TableObjects.WorkflowAction_SimpleList.WORKFLOWACTIONID)
        Public WORKFLOWACTIONNAME As String = NameOf(TableObjects.WorkflowAction_SimpleList.WORKFLOWACTIONNAME)
        Public WORKFLOWSTATUSID As String = NameOf(TableObjects.WorkflowAction_SimpleList.WORKFLOWSTATUSID)
        Public ASSIGNTOTEAMROLEID As String = NameOf(TableObjects.WorkflowAction_SimpleList.ASSIGNTOTEAMROLEID)
        Public ASSIGNTOWORKFLOWSTATUSNAME As String = NameOf(TableObjects.WorkflowAction_SimpleList.ASSIGNTOWORKFLOWSTATUSNAME)
        Public WORKFLOWTYPEID As String = NameOf(TableObjects.WorkflowAction_SimpleList.WORKFLOWTYPEID)
        Public ISNOTCOMPLETE As String = NameOf(TableObjects.WorkflowAction_SimpleList.ISNOTCOMPLETE)

    End Module
End Namespace
