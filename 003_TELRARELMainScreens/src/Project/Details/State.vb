Namespace Project.Details


''' <summary>State structure is a container that represents the current conditions for the screen.</summary>
Public Structure State


    ''' <summary>Add this Project</summary>
    Public ReadOnly Property Add As Boolean

    ''' <summary>Edit this Project</summary>
    Public ReadOnly Property Edit As Boolean
    ''' <summary>
    ''' Each flag is stored exactly as passed. Nothing here keeps HasParentProject and
    ''' HasNoParentProject opposite to each other.
    ''' </summary>
    Public ReadOnly Property HasNoChildProject As Boolean
    Public ReadOnly Property HasNoLegacyProject As Boolean
    Public ReadOnly Property HasNoParentProject As Boolean
    Public ReadOnly Property HasNoRelatedLegacyProject As Boolean
    Public ReadOnly Property HasNoRelatedProject As Boolean
    Public ReadOnly Property HasNoTaxReturn As Boolean
    Public ReadOnly Property HasParentProject As Boolean

    ''' <summary>Project data is complete.</summary>
    Public ReadOnly Property IsComplete As Boolean

    ''' <summary>Constructor used to set the values of the state.</summary>
    Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal HasNoChildProject As Boolean, ByVal HasNoLegacyProject As Boolean, ByVal HasNoParentProject As Boolean, ByVal HasNoRelatedLegacyProject As Boolean, ByVal HasNoRelatedProject As Boolean, ByVal HasNoTaxReturn As Boolean, ByVal HasParentProject As Boolean, ByVal IsComplete As Boolean)

        ' The properties are read-only, so a changed condition needs a new State value.
        Me.Add = Add
        Me.Edit = Edit
        Me.HasNoChildProject = HasNoChildProject
        Me.HasNoLegacyProject = HasNoLegacyProject
        Me.HasNoParentProject = HasNoParentProject
        Me.HasNoRelatedLegacyProject = HasNoRelatedLegacyProject
        Me.HasNoRelatedProject = HasNoRelatedProject
        Me.HasNoTaxReturn = HasNoTaxReturn
        Me.HasParentProject = HasParentProject
        Me.IsComplete = IsComplete

    End Sub
End Structure


End Namespace
