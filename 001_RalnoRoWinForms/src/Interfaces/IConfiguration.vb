Namespace Interfaces
''' <summary>
''' The state of a screen configuration that its host reads.
''' </summary>
Public Interface IConfiguration
    ReadOnly Property Fields As IFields
    Property SpawnParameters As ISpawnParameters
    Property IsInitialised As Boolean
    Property HasRowVersionValidation As Boolean
    Property IsAbortAndClose As Boolean
End Interface
End Namespace
