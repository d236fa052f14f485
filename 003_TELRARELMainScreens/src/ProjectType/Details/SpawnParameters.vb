' Carries the values a caller hands over when it opens the project type details screen, through
' the ISpawnParameters contract.
Namespace ProjectType.Details

Public Class SpawnParameters
  Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

#Region "Properties"

  Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
  Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

  ''' <summary>
  ''' How the list opens the screen (ProjectType.List sets Edit).
  ''' </summary>
  Public Property Mode As TELRAREL.Common.DAL.Constants.Enums.Action

  Private _ProjectTypeID? As Integer = Nothing
  Public Property ProjectTypeID As Integer?
    Set(value As Integer?)
      _ProjectTypeID = value
      ' HasSpawnCallValue is raised only here, so assigning Nothing later keeps the old True.
      If value IsNot Nothing Then
        Me.HasSpawnCallValue = True
      End If
    End Set
    Get
      Return _ProjectTypeID
    End Get
  End Property

#End Region ' Properties

End Class

End Namespace
