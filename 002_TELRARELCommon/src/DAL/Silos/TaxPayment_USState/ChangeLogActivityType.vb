Namespace DAL.Silos.TaxPayment_USState
''' <summary>
''' The change-log action codes under the name ChangeLogActivityType: 1 a new record, 2 a changed one, 3 a
''' deleted one, as ChangeLog.Save takes them.
''' </summary>
Friend Enum ChangeLogActivityType
    Edit = 2
    Add = 1
End Enum
End Namespace
