Namespace DAL.Silos.WorkflowAction_SimpleList
''' <summary>
''' The silo's column names, read with NameOf by Fields.
''' </summary>
Friend Class TableObjects
    ''' <summary>
    ''' The shared fields are never assigned here and so stay Nothing; only their names are used.
    ''' </summary>
    Friend Class WorkflowAction_SimpleList
        Public Shared ASSIGNTOTEAMROLEID As String
        Public Shared ASSIGNTOWORKFLOWSTATUSNAME As String
        Public Shared ISACTIVE As String
        Public Shared ISNOTCOMPLETE As String
        ''' <summary>
        ''' Renaming any field changes the column name Fields reads through NameOf.
        ''' </summary>
        Public Shared WORKFLOWACTIONID As String
        Public Shared WORKFLOWACTIONNAME As String
        Public Shared WORKFLOWSTATUSID As String
        Public Shared WORKFLOWTYPEID As String
    End Class
End Class
End Namespace
