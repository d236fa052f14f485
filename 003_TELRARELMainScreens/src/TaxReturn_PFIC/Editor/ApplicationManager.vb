Namespace TaxReturn_PFIC.Editor

  ''' <summary>
  ''' The security group that Fields gives each control of the screen (siblings write "TDO Submissions").
  ''' </summary>
  Module ApplicationManager
    Public Const SecurityGroupUserTDOSubmissions As String = Common.DAL.Constants.SecurityGroup.TDO_SUBMISSIONS
  End Module

End Namespace
