' Holds an immutable set of flags for the project editor's current conditions: add or edit mode,
' whether a parent project is present, and whether the project type is not multi-year. Each value
' is stored exactly as passed to the constructor, with no check between the paired flags. The
' default Structure value has all five flags False.
Option Explicit On
Option Infer Off
Option Strict On

Namespace Project.Editor
    Public Structure State

#Region "Constructor"
        Public Sub New(Add As Boolean,
                       Edit As Boolean,
                       HasNoParentProject As Boolean,
                       HasParentProject As Boolean,
                       ProjectTypeID_IsNotMultiYear As Boolean)
            Me.Add = Add
            Me.Edit = Edit
            Me.HasNoParentProject = HasNoParentProject
            Me.HasParentProject = HasParentProject
            Me.ProjectTypeID_IsNotMultiYear = ProjectTypeID_IsNotMultiYear
        End Sub
#End Region

        Public ReadOnly Property Add As Boolean
        Public ReadOnly Property Edit As Boolean
        Public ReadOnly Property HasNoParentProject As Boolean
        Public ReadOnly Property HasParentProject As Boolean
        Public ReadOnly Property ProjectTypeID_IsNotMultiYear As Boolean

    End Structure

End Namespace
