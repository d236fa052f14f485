Namespace DAL.Silos.TaxReturn_CorrespondenceAddress
''' <summary>
''' The change-log action codes under the name ChangeLogChangeTypeIDs: 1 a new record, 2 a changed one, 3 a
''' deleted one, as ChangeLog.Save takes them.
''' </summary>
Friend Enum ChangeLogChangeTypeIDs
    Update = 2
    Insert = 1
End Enum
End Namespace
