' Carries the optional values an editor screen is opened with: the quality description id, the job
' title group id and the team role id. Each setter stores its value and sets HasSpawnCallValue
' once a non-Nothing value arrives. HasVisibleFilterSpawnCallValue is never changed here.
Namespace QualityDesc.Editor
Public Class SpawnParameters
	Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

#Region "Fields"

	Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
	Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

#Region "Form Parameters"


    Private _JobTitleGroupID As Integer? = Nothing
    Public Property JobTitleGroupID As Integer?
        Get
            Return Me._JobTitleGroupID
        End Get
        Set(ByVal value As Integer?)
            Me._JobTitleGroupID = value
            ' The flag only moves one way: setting JobTitleGroupID to 3 and then to Nothing leaves
            ' it True.
            If value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property

    Private _QualityDescID As Integer? = Nothing
    Public Property QualityDescID As Integer?
        Get
            Return Me._QualityDescID
        End Get
        Set(ByVal value As Integer?)
            Me._QualityDescID = value
            If value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property

    Private _TeamRoleID As Integer? = Nothing
    Public Property TeamRoleID As Integer?
        Get
            Return Me._TeamRoleID
        End Get
        Set(ByVal value As Integer?)
            Me._TeamRoleID = value
            If value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property

#End Region 'Form Parameters

#End Region


#Region "Constructor"

    ''' <summary>
    ''' Does nothing, so all three ids start as Nothing and both flags start as False.
    ''' </summary>
    Public Sub New()

	End Sub

#End Region

End Class
End Namespace
