Namespace DAL.Silos.TaxEmploymentStockOption_US
''' <summary>
''' The change-log action codes under the name ChangeType: 1 a new record, 2 a changed one, 3 a
''' deleted one, as ChangeLog.Save takes them.
''' </summary>
Friend Enum ChangeType
    Update = 2
    Create = 1
End Enum
End Namespace
