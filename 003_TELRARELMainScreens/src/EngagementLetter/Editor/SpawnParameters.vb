Imports RalnoRo.WinForms.Interfaces

Namespace EngagementLetter.Editor

  Public Class SpawnParameters : Implements ISpawnParameters

    ''' <summary>
    ''' Starts False; within this class only the EngagementLetterID setter switches it on, marking
    ''' that a letter ID was supplied.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    ''' <summary>
    ''' Nothing in this class sets this flag, so it stays False unless a caller assigns it.
    ''' </summary>
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue


    ''' <summary>
    ''' Nothing means no letter ID was given.
    ''' </summary>
    Private _EngagementLetterID As Integer? = Nothing
    Public Property EngagementLetterID As Integer?
      Get
        Return Me._EngagementLetterID
      End Get
      Set(value As Integer?)
        Me._EngagementLetterID = value
        ' A non-null value sets the flag, and setting Nothing later does not clear it.
        If Not value Is Nothing Then Me.HasSpawnCallValue = True
      End Set
    End Property

  End Class

End Namespace
