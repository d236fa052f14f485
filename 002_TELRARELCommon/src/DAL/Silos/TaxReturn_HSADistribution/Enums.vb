Namespace DAL.Silos.TaxReturn_HSADistribution
''' <summary>
''' The change-log action codes under the name Enums: 1 a new record, 2 a changed one, 3 a
''' deleted one, as ChangeLog.Save takes them.
''' </summary>
Friend Class Enums
    Friend Enum RecordAction
        Edit = 2
        Create = 1
    End Enum
End Class
End Namespace
