Namespace DAL.Silos.TaxHousehold
''' <summary>
''' The change-log action codes under the name ChangeLogAction: 1 a new record, 2 a changed one, 3 a
''' deleted one, as ChangeLog.Save takes them.
''' </summary>
Friend Enum ChangeLogAction
    Edit = 2
    Add = 1
    Delete = 3
End Enum
End Namespace
