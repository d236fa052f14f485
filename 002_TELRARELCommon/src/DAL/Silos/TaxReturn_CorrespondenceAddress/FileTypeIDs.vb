Namespace DAL.Silos.TaxReturn_CorrespondenceAddress
''' <summary>
''' The security group whose full access the role check asks for, under the name FileTypeIDs.
''' </summary>
Friend Enum FileTypeIDs
    TaxReturn_CorrespondenceAddress = 561
End Enum
End Namespace
