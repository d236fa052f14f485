Imports TELRAREL.Common.DAL.Constants

Namespace Jobs

    ''' <summary>
    ''' The schedule row's column names as the jobs write them (DBScheduleJob.Fields.X). In the job
    ''' files that import DAL.Constants.Enums the bare name DBScheduleJob would otherwise mean the
    ''' Enums.DBScheduleJob list of job IDs, and in those that import no silos it would mean nothing.
    ''' </summary>
    Public NotInheritable Class DBScheduleJob
        Public NotInheritable Class Fields
            Public Shared ReadOnly ISIMMEDIATE As String = DAL.Silos.DBScheduleJob.Fields.ISIMMEDIATE
            Public Shared ReadOnly JOBDISPLAYNAME As String = DAL.Silos.DBScheduleJob.Fields.JOBDISPLAYNAME
            Public Shared ReadOnly JOBID As String = DAL.Silos.DBScheduleJob.Fields.JOBID
            Public Shared ReadOnly JOBNAME As String = DAL.Silos.DBScheduleJob.Fields.JOBNAME
            Public Shared ReadOnly OPERATIONSUBTYPEID As String = DAL.Silos.DBScheduleJob.Fields.OPERATIONSUBTYPEID
            Public Shared ReadOnly OVERRIDEQUERYTIMEOUT As String = DAL.Silos.DBScheduleJob.Fields.OVERRIDEQUERYTIMEOUT
            Public Shared ReadOnly PARAMETERTEXT As String = DAL.Silos.DBScheduleJob.Fields.PARAMETERTEXT
            Public Shared ReadOnly REQUESTEDBYUID As String = DAL.Silos.DBScheduleJob.Fields.REQUESTEDBYUID
        End Class
    End Class

    ''' <summary>
    ''' Enums.WorkflowType under the plural name the notification job uses.
    ''' </summary>
    Public Enum WorkflowTypes
        EUST = Enums.WorkflowType.EUST
        ETO = Enums.WorkflowType.ETO
        FF = Enums.WorkflowType.FF
        Training = Enums.WorkflowType.Training
    End Enum

End Namespace
