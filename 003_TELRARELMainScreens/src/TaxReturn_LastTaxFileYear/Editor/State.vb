Imports RalnoRo.DAL.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Lookups
Imports RalnoRo.WinForms.Events
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Lookups
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.TDE
Imports RalnoRo.WinForms.Workflow
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers

Namespace TaxReturn_LastTaxFileYear.Editor
#Disable Warning IDE1006 ' Naming Styles

    ''' <summary>
    ''' Immutable snapshot of the screen's flags. Values are set only through the constructor, and a
    ''' default State has every flag False.
    ''' </summary>
    Public Structure State
        ''' <summary>
        ''' Private and assigned only by the constructor in this structure, so a caller changes a
        ''' flag only by building a new State.
        ''' </summary>
        Private _Add As Boolean
        ''' <summary>
        ''' Add and Edit are stored independently, and nothing here stops both from being True or
        ''' both from being False, so callers must not assume exactly one of them is set.
        ''' </summary>
        Public ReadOnly Property Add As Boolean
            Get
                Return _Add
            End Get
        End Property
        Private _Edit As Boolean
        Public ReadOnly Property Edit As Boolean
            Get
                Return _Edit
            End Get
        End Property
        ''' <summary>
        ''' HasNoLastTaxFileYearTypeID and LastTaxFileYearTypeID_IsNeverOrOther are passed in
        ''' separately; the structure neither derives one from the other nor checks that they agree.
        ''' </summary>
        Private _HasNoLastTaxFileYearTypeID As Boolean
        Public ReadOnly Property HasNoLastTaxFileYearTypeID As Boolean
            Get
                Return _HasNoLastTaxFileYearTypeID
            End Get
        End Property
        Private _IsNotValidNationality As Boolean
        Public ReadOnly Property IsNotValidNationality As Boolean
            Get
                Return _IsNotValidNationality
            End Get
        End Property
        Private _LastTaxFileYearTypeID_IsNeverOrOther As Boolean
        Public ReadOnly Property LastTaxFileYearTypeID_IsNeverOrOther As Boolean
            Get
                Return _LastTaxFileYearTypeID_IsNeverOrOther
            End Get
        End Property
        ''' <summary>
        ''' Every getter returns its field as stored, with no computation from the other flags.
        ''' </summary>
        Private _TaxReturnStatusID_IsFinal As Boolean
        Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
            Get
                Return _TaxReturnStatusID_IsFinal
            End Get
        End Property
        ''' <summary>
        ''' All six arguments are Boolean and taken by position, so swapping two of them still
        ''' compiles but silently swaps the flags.
        ''' </summary>
        Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal HasNoLastTaxFileYearTypeID As Boolean, ByVal IsNotValidNationality As Boolean, ByVal LastTaxFileYearTypeID_IsNeverOrOther As Boolean, ByVal TaxReturnStatusID_IsFinal As Boolean)
            ' Each parameter shares its name with a property and hides it inside New, so the Me._
            ' prefix is what makes these lines write the backing fields.
            Me._Add = Add
            Me._Edit = Edit
            Me._HasNoLastTaxFileYearTypeID = HasNoLastTaxFileYearTypeID
            Me._IsNotValidNationality = IsNotValidNationality
            Me._LastTaxFileYearTypeID_IsNeverOrOther = LastTaxFileYearTypeID_IsNeverOrOther
            ' Because State is a Structure, assigning it to another variable copies all six flags,
            ' so a held snapshot does not change when a new State is built elsewhere.
            Me._TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
        End Sub
    End Structure

#Enable Warning IDE1006 ' Naming Styles
End Namespace
