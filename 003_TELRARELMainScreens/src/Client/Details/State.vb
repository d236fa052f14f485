Namespace Client.Details
''' <summary>
''' Immutable screen-state flags; they are set only through this constructor, or are all False when
''' the structure is default-initialised.
''' </summary>
Public Structure State


    ''' <summary>
    ''' Auto-implemented ReadOnly properties can be assigned only in the constructor, so changing
    ''' any flag needs a new State value.
    ''' </summary>
    Public ReadOnly Property IsNotActive As Boolean
    ''' <summary>
    ''' Add and Edit are separate flags, and nothing here stops both being True or both being False.
    ''' </summary>
    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property ClientExportStatusID_IsDuplicateSSN As Boolean
    Public ReadOnly Property ClientExportStatusID_IsNotVerified As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property HasNoLastConfirmedTaxReturnID As Boolean
    Public ReadOnly Property HasNoUser As Boolean
    Public ReadOnly Property IsNotCCHFailure As Boolean
    Public ReadOnly Property IsReadyToSendToCCH As Boolean
    ''' <summary>
    ''' Being a Structure, each assignment or pass by value copies all ten flags.
    ''' </summary>
    Public ReadOnly Property IsSentToCCH As Boolean
    ' ----------------------------------------------------------------------------------
    ' Construtor for less code
    ' ----------------------------------------------------------------------------------
    Public Sub New(Add As Boolean, ClientExportStatusID_IsDuplicateSSN As Boolean, ClientExportStatusID_IsNotVerified As Boolean, Edit As Boolean, HasNoLastConfirmedTaxReturnID As Boolean, HasNoUser As Boolean, IsNotActive As Boolean, IsNotCCHFailure As Boolean, IsReadyToSendToCCH As Boolean, IsSentToCCH As Boolean)
        ' Parameters share the property names, so Me. picks the property, and positional calls
        ' follow the parameter order: New(True, False, False, False, False, True, False, True,
        ' False, False) sets Add, HasNoUser and IsNotCCHFailure to True and leaves the rest False.
        Me.IsNotActive = IsNotActive
        Me.ClientExportStatusID_IsDuplicateSSN = ClientExportStatusID_IsDuplicateSSN
        Me.ClientExportStatusID_IsNotVerified = ClientExportStatusID_IsNotVerified
        Me.Add = Add
        Me.Edit = Edit
        Me.HasNoLastConfirmedTaxReturnID = HasNoLastConfirmedTaxReturnID
        Me.HasNoUser = HasNoUser
        Me.IsNotCCHFailure = IsNotCCHFailure
        Me.IsReadyToSendToCCH = IsReadyToSendToCCH
        Me.IsSentToCCH = IsSentToCCH
    End Sub
End Structure
End Namespace
