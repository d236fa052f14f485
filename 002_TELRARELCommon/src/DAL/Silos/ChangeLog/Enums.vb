Namespace DAL.Silos.ChangeLog
''' <summary>
''' The change-log action codes under the names some silos use for them. The values are the
''' ChangeLogTypeID that ChangeLog.Save writes: 1 insert, 2 update, 3 delete. Kept in a module so
''' that a file importing this namespace still reads a bare Enums as DAL.Constants.Enums.
''' </summary>
Public Module ChangeLogEnums
    Public Class Enums
        Public Enum LogMode
            INSERT = 1
            UPDATE = 2
            DELETE = 3
        End Enum
    End Class
End Module
End Namespace
