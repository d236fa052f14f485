Namespace DAL.Silos.ChangeLogType
''' <summary>
''' The ChangeLogTypeID values under the names silos use for them when they pass
''' ChangeLogType.Insert or ChangeLogType.Update to ChangeLog.Save: 1 for a new record, 2 for a
''' changed one.
''' </summary>
Public Module Values
    Public Const Insert As Integer = 1
    Public Const NewRecord As Integer = 1
    Public Const Update As Integer = 2
    Public Const UpdateRecord As Integer = 2
End Module
End Namespace
