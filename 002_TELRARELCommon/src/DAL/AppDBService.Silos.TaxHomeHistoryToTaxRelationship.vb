#If NETCOREAPP Then
Imports System.Data.Common
Imports TELRAREL.Common.formats
Imports Google.Authenticator.TwoFactorAuthenticator
Imports Microsoft.Data.SqlClient

#Else
Imports System.Data.SqlClient
#End If

Imports TELRAREL.Common.Utils
Imports Newtonsoft.Json
Imports System.Web.Script.Serialization
Imports TELRAREL.Common.DAL.Silos

Namespace DAL
Partial Public Class AppDBService

    ''' <summary>
    ''' Each access object in this class follows one pattern: a private field, a flag, a property
    ''' that reports the flag, and a getter that builds the object on first read. Reading an
    ''' _IsInstantiated property only returns the flag, so it can be checked without creating
    ''' anything.
    ''' </summary>
    ' Private _taxHomeHistory_SimpleList As Silos.TaxHomeHistory_SimpleList.API ' repeat: declared in AppDBService.vb
    ''' <summary>
    ''' Stays False until the getter below has completed once. Nothing in this getter ever sets it
    ''' back to False.
    ''' </summary>
    ' Private _taxHomeHistory_SimpleList_IsInstantiated As Boolean ' repeat: declared in AppDBService.vb
    ''' <summary>
    ''' Reports whether TaxHomeHistory_SimpleList has been read successfully, without triggering
    ''' creation.
    ''' </summary>
    Public ReadOnly Property TaxHomeHistory_SimpleList_IsInstantiated As Boolean
        Get
            Return _taxHomeHistory_SimpleList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Returns the same instance on every read for the life of this AppDBService, built on the
    ''' first read.
    ''' </summary>
    Public ReadOnly Property TaxHomeHistory_SimpleList As Silos.TaxHomeHistory_SimpleList.API
        Get
            ' Without this Nothing check, each read would build a new API object and drop the
            ' earlier one.
            If _taxHomeHistory_SimpleList Is Nothing Then
                ' DBConnection.AppDbCredentials is read here on first access only. A later change
                ' to it does not reach an instance that already exists.
                _taxHomeHistory_SimpleList = New Silos.TaxHomeHistory_SimpleList.API(DBConnection.AppDbCredentials)
            End If
            ' This is set after construction. If the constructor throws, the field stays Nothing
            ' and the flag stays False, and the next read tries again. It is also set on every
            ' later read, which changes nothing once it is True.
            _taxHomeHistory_SimpleList_IsInstantiated = True
            Return _taxHomeHistory_SimpleList
        End Get
    End Property


    ' Private _taxHousehold As Silos.TaxHousehold.API ' repeat: declared in AppDBService.vb
    ' Private _taxHousehold_IsInstantiated As Boolean ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxHousehold_IsInstantiated As Boolean
        Get
            Return _taxHousehold_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern as TaxHomeHistory_SimpleList. TaxHousehold_IsInstantiated turns True only
    ''' after the first successful read.
    ''' </summary>
    Public ReadOnly Property TaxHousehold As Silos.TaxHousehold.API
        Get
            If _taxHousehold Is Nothing Then
                _taxHousehold = New Silos.TaxHousehold.API(DBConnection.AppDbCredentials)
            End If
            _taxHousehold_IsInstantiated = True
            Return _taxHousehold
        End Get
    End Property


    ' Private _taxHousehold_CodeGen As Silos.TaxHousehold_CodeGen.API ' repeat: declared in AppDBService.vb
    ' Private _taxHousehold_CodeGen_IsInstantiated As Boolean ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxHousehold_CodeGen_IsInstantiated As Boolean
        Get
            Return _taxHousehold_CodeGen_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built on first read with the AppDbCredentials current at that moment, then reused.
    ''' </summary>
    Public ReadOnly Property TaxHousehold_CodeGen As Silos.TaxHousehold_CodeGen.API
        Get
            If _taxHousehold_CodeGen Is Nothing Then
                _taxHousehold_CodeGen = New Silos.TaxHousehold_CodeGen.API(DBConnection.AppDbCredentials)
            End If
            _taxHousehold_CodeGen_IsInstantiated = True
            Return _taxHousehold_CodeGen
        End Get
    End Property


    ' Private _taxHousehold_List As Silos.TaxHousehold_List.API ' repeat: declared in AppDBService.vb
    ' Private _taxHousehold_List_IsInstantiated As Boolean ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxHousehold_List_IsInstantiated As Boolean
        Get
            Return _taxHousehold_List_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazy and shared like the others. A constructor failure leaves the field Nothing, so the next
    ''' read retries.
    ''' </summary>
    Public ReadOnly Property TaxHousehold_List As Silos.TaxHousehold_List.API
        Get
            If _taxHousehold_List Is Nothing Then
                _taxHousehold_List = New Silos.TaxHousehold_List.API(DBConnection.AppDbCredentials)
            End If
            _taxHousehold_List_IsInstantiated = True
            Return _taxHousehold_List
        End Get
    End Property


    ' Private _taxHousehold_SimpleList As Silos.TaxHousehold_SimpleList.API ' repeat: declared in AppDBService.vb
    ' Private _taxHousehold_SimpleList_IsInstantiated As Boolean ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxHousehold_SimpleList_IsInstantiated As Boolean
        Get
            Return _taxHousehold_SimpleList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Reused after the first read. Reading TaxHousehold_SimpleList_IsInstantiated does not build
    ''' it.
    ''' </summary>
    Public ReadOnly Property TaxHousehold_SimpleList As Silos.TaxHousehold_SimpleList.API
        Get
            If _taxHousehold_SimpleList Is Nothing Then
                _taxHousehold_SimpleList = New Silos.TaxHousehold_SimpleList.API(DBConnection.AppDbCredentials)
            End If
            _taxHousehold_SimpleList_IsInstantiated = True
            Return _taxHousehold_SimpleList
        End Get
    End Property


    ' Private _taxInterest As Silos.TaxInterest.API ' repeat: declared in AppDBService.vb
    ' Private _taxInterest_IsInstantiated As Boolean ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxInterest_IsInstantiated As Boolean
        Get
            Return _taxInterest_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built once on first read. Later changes to AppDbCredentials do not reach this instance.
    ''' </summary>
    Public ReadOnly Property TaxInterest As Silos.TaxInterest.API
        Get
            If _taxInterest Is Nothing Then
                _taxInterest = New Silos.TaxInterest.API(DBConnection.AppDbCredentials)
            End If
            _taxInterest_IsInstantiated = True
            Return _taxInterest
        End Get
    End Property


    ' Private _taxInterest_CodeGen As Silos.TaxInterest_CodeGen.API ' repeat: declared in AppDBService.vb
    ' Private _taxInterest_CodeGen_IsInstantiated As Boolean ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxInterest_CodeGen_IsInstantiated As Boolean
        Get
            Return _taxInterest_CodeGen_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern. The flag turns True only after construction succeeds.
    ''' </summary>
    Public ReadOnly Property TaxInterest_CodeGen As Silos.TaxInterest_CodeGen.API
        Get
            If _taxInterest_CodeGen Is Nothing Then
                _taxInterest_CodeGen = New Silos.TaxInterest_CodeGen.API(DBConnection.AppDbCredentials)
            End If
            _taxInterest_CodeGen_IsInstantiated = True
            Return _taxInterest_CodeGen
        End Get
    End Property


    ' Private _taxInterest_NonUS As Silos.TaxInterest_NonUS.API ' repeat: declared in AppDBService.vb
    ' Private _taxInterest_NonUS_IsInstantiated As Boolean ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxInterest_NonUS_IsInstantiated As Boolean
        Get
            Return _taxInterest_NonUS_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built on first read and reused for every later read on this AppDBService.
    ''' </summary>
    Public ReadOnly Property TaxInterest_NonUS As Silos.TaxInterest_NonUS.API
        Get
            If _taxInterest_NonUS Is Nothing Then
                _taxInterest_NonUS = New Silos.TaxInterest_NonUS.API(DBConnection.AppDbCredentials)
            End If
            _taxInterest_NonUS_IsInstantiated = True
            Return _taxInterest_NonUS
        End Get
    End Property


    ' Private _taxInterest_NonUSList As Silos.TaxInterest_NonUSList.API ' repeat: declared in AppDBService.vb
    ' Private _taxInterest_NonUSList_IsInstantiated As Boolean ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxInterest_NonUSList_IsInstantiated As Boolean
        Get
            Return _taxInterest_NonUSList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazy and shared. A failed constructor leaves the flag False and the field Nothing.
    ''' </summary>
    Public ReadOnly Property TaxInterest_NonUSList As Silos.TaxInterest_NonUSList.API
        Get
            If _taxInterest_NonUSList Is Nothing Then
                _taxInterest_NonUSList = New Silos.TaxInterest_NonUSList.API(DBConnection.AppDbCredentials)
            End If
            _taxInterest_NonUSList_IsInstantiated = True
            Return _taxInterest_NonUSList
        End Get
    End Property


    ' Private _taxInterest_NonUSSimpleList As Silos.TaxInterest_NonUSSimpleList.API ' repeat: declared in AppDBService.vb
    ' Private _taxInterest_NonUSSimpleList_IsInstantiated As Boolean ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxInterest_NonUSSimpleList_IsInstantiated As Boolean
        Get
            Return _taxInterest_NonUSSimpleList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built on first read with the credentials current at that moment.
    ''' </summary>
    Public ReadOnly Property TaxInterest_NonUSSimpleList As Silos.TaxInterest_NonUSSimpleList.API
        Get
            If _taxInterest_NonUSSimpleList Is Nothing Then
                _taxInterest_NonUSSimpleList = New Silos.TaxInterest_NonUSSimpleList.API(DBConnection.AppDbCredentials)
            End If
            _taxInterest_NonUSSimpleList_IsInstantiated = True
            Return _taxInterest_NonUSSimpleList
        End Get
    End Property


    ' Private _taxInterest_US As Silos.TaxInterest_US.API ' repeat: declared in AppDBService.vb
    ' Private _taxInterest_US_IsInstantiated As Boolean ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxInterest_US_IsInstantiated As Boolean
        Get
            Return _taxInterest_US_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern as the other access objects. Reading the flag does not create it.
    ''' </summary>
    Public ReadOnly Property TaxInterest_US As Silos.TaxInterest_US.API
        Get
            If _taxInterest_US Is Nothing Then
                _taxInterest_US = New Silos.TaxInterest_US.API(DBConnection.AppDbCredentials)
            End If
            _taxInterest_US_IsInstantiated = True
            Return _taxInterest_US
        End Get
    End Property


    ' Private _taxInterest_USList As Silos.TaxInterest_USList.API ' repeat: declared in AppDBService.vb
    ' Private _taxInterest_USList_IsInstantiated As Boolean ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxInterest_USList_IsInstantiated As Boolean
        Get
            Return _taxInterest_USList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Reused after the first successful read. A failure there means the next read retries.
    ''' </summary>
    Public ReadOnly Property TaxInterest_USList As Silos.TaxInterest_USList.API
        Get
            If _taxInterest_USList Is Nothing Then
                _taxInterest_USList = New Silos.TaxInterest_USList.API(DBConnection.AppDbCredentials)
            End If
            _taxInterest_USList_IsInstantiated = True
            Return _taxInterest_USList
        End Get
    End Property


    ' Private _taxInterest_USSimpleList As Silos.TaxInterest_USSimpleList.API ' repeat: declared in AppDBService.vb
    ' Private _taxInterest_USSimpleList_IsInstantiated As Boolean ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxInterest_USSimpleList_IsInstantiated As Boolean
        Get
            Return _taxInterest_USSimpleList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built once and shared. The flag records only that this getter has completed.
    ''' </summary>
    Public ReadOnly Property TaxInterest_USSimpleList As Silos.TaxInterest_USSimpleList.API
        Get
            If _taxInterest_USSimpleList Is Nothing Then
                _taxInterest_USSimpleList = New Silos.TaxInterest_USSimpleList.API(DBConnection.AppDbCredentials)
            End If
            _taxInterest_USSimpleList_IsInstantiated = True
            Return _taxInterest_USSimpleList
        End Get
    End Property


    ' Private _taxIRAContribution As Silos.TaxIRAContribution.API ' repeat: declared in AppDBService.vb
    ' Private _taxIRAContribution_IsInstantiated As Boolean ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxIRAContribution_IsInstantiated As Boolean
        Get
            Return _taxIRAContribution_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazy and shared. AppDbCredentials is read only when the field is still Nothing.
    ''' </summary>
    Public ReadOnly Property TaxIRAContribution As Silos.TaxIRAContribution.API
        Get
            If _taxIRAContribution Is Nothing Then
                _taxIRAContribution = New Silos.TaxIRAContribution.API(DBConnection.AppDbCredentials)
            End If
            _taxIRAContribution_IsInstantiated = True
            Return _taxIRAContribution
        End Get
    End Property


    ' Private _taxIRAContribution_CodeGen As Silos.TaxIRAContribution_CodeGen.API ' repeat: declared in AppDBService.vb
    ' Private _taxIRAContribution_CodeGen_IsInstantiated As Boolean ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxIRAContribution_CodeGen_IsInstantiated As Boolean
        Get
            Return _taxIRAContribution_CodeGen_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built on first read. TaxIRAContribution_CodeGen_IsInstantiated stays False until then.
    ''' </summary>
    Public ReadOnly Property TaxIRAContribution_CodeGen As Silos.TaxIRAContribution_CodeGen.API
        Get
            If _taxIRAContribution_CodeGen Is Nothing Then
                _taxIRAContribution_CodeGen = New Silos.TaxIRAContribution_CodeGen.API(DBConnection.AppDbCredentials)
            End If
            _taxIRAContribution_CodeGen_IsInstantiated = True
            Return _taxIRAContribution_CodeGen
        End Get
    End Property


    ' Private _taxIRAContribution_List As Silos.TaxIRAContribution_List.API ' repeat: declared in AppDBService.vb
    ' Private _taxIRAContribution_List_IsInstantiated As Boolean ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxIRAContribution_List_IsInstantiated As Boolean
        Get
            Return _taxIRAContribution_List_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern. A constructor failure leaves the field Nothing for a retry.
    ''' </summary>
    Public ReadOnly Property TaxIRAContribution_List As Silos.TaxIRAContribution_List.API
        Get
            If _taxIRAContribution_List Is Nothing Then
                _taxIRAContribution_List = New Silos.TaxIRAContribution_List.API(DBConnection.AppDbCredentials)
            End If
            _taxIRAContribution_List_IsInstantiated = True
            Return _taxIRAContribution_List
        End Get
    End Property


    ' Private _taxIRAContribution_SimpleList As Silos.TaxIRAContribution_SimpleList.API ' repeat: declared in AppDBService.vb
    ' Private _taxIRAContribution_SimpleList_IsInstantiated As Boolean ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxIRAContribution_SimpleList_IsInstantiated As Boolean
        Get
            Return _taxIRAContribution_SimpleList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built once with the credentials current at first read, then reused.
    ''' </summary>
    Public ReadOnly Property TaxIRAContribution_SimpleList As Silos.TaxIRAContribution_SimpleList.API
        Get
            If _taxIRAContribution_SimpleList Is Nothing Then
                _taxIRAContribution_SimpleList = New Silos.TaxIRAContribution_SimpleList.API(DBConnection.AppDbCredentials)
            End If
            _taxIRAContribution_SimpleList_IsInstantiated = True
            Return _taxIRAContribution_SimpleList
        End Get
    End Property


    ' Private _taxPayment As Silos.TaxPayment.API ' repeat: declared in AppDBService.vb
    ' Private _taxPayment_IsInstantiated As Boolean ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxPayment_IsInstantiated As Boolean
        Get
            Return _taxPayment_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazy and shared. Reading TaxPayment_IsInstantiated does not create it.
    ''' </summary>
    Public ReadOnly Property TaxPayment As Silos.TaxPayment.API
        Get
            If _taxPayment Is Nothing Then
                _taxPayment = New Silos.TaxPayment.API(DBConnection.AppDbCredentials)
            End If
            _taxPayment_IsInstantiated = True
            Return _taxPayment
        End Get
    End Property


    ' Private _taxPayment_IRS As Silos.TaxPayment_IRS.API ' repeat: declared in AppDBService.vb
    ' Private _taxPayment_IRS_IsInstantiated As Boolean ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxPayment_IRS_IsInstantiated As Boolean
        Get
            Return _taxPayment_IRS_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built on first read. The flag turns True only after construction succeeds.
    ''' </summary>
    Public ReadOnly Property TaxPayment_IRS As Silos.TaxPayment_IRS.API
        Get
            If _taxPayment_IRS Is Nothing Then
                _taxPayment_IRS = New Silos.TaxPayment_IRS.API(DBConnection.AppDbCredentials)
            End If
            _taxPayment_IRS_IsInstantiated = True
            Return _taxPayment_IRS
        End Get
    End Property


    ' Private _taxPayment_IRSList As Silos.TaxPayment_IRSList.API ' repeat: declared in AppDBService.vb
    ' Private _taxPayment_IRSList_IsInstantiated As Boolean ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxPayment_IRSList_IsInstantiated As Boolean
        Get
            Return _taxPayment_IRSList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Reused after the first read. Later changes to AppDbCredentials do not reach it.
    ''' </summary>
    Public ReadOnly Property TaxPayment_IRSList As Silos.TaxPayment_IRSList.API
        Get
            If _taxPayment_IRSList Is Nothing Then
                _taxPayment_IRSList = New Silos.TaxPayment_IRSList.API(DBConnection.AppDbCredentials)
            End If
            _taxPayment_IRSList_IsInstantiated = True
            Return _taxPayment_IRSList
        End Get
    End Property


    ' Private _taxPayment_IRSSimpleList As Silos.TaxPayment_IRSSimpleList.API ' repeat: declared in AppDBService.vb
    ' Private _taxPayment_IRSSimpleList_IsInstantiated As Boolean ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxPayment_IRSSimpleList_IsInstantiated As Boolean
        Get
            Return _taxPayment_IRSSimpleList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern. A failed constructor leaves the flag False.
    ''' </summary>
    Public ReadOnly Property TaxPayment_IRSSimpleList As Silos.TaxPayment_IRSSimpleList.API
        Get
            If _taxPayment_IRSSimpleList Is Nothing Then
                _taxPayment_IRSSimpleList = New Silos.TaxPayment_IRSSimpleList.API(DBConnection.AppDbCredentials)
            End If
            _taxPayment_IRSSimpleList_IsInstantiated = True
            Return _taxPayment_IRSSimpleList
        End Get
    End Property


    ' Private _taxPayment_NonUS As Silos.TaxPayment_NonUS.API ' repeat: declared in AppDBService.vb
    ' Private _taxPayment_NonUS_IsInstantiated As Boolean ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxPayment_NonUS_IsInstantiated As Boolean
        Get
            Return _taxPayment_NonUS_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built once on first read and shared by every later caller of this AppDBService.
    ''' </summary>
    Public ReadOnly Property TaxPayment_NonUS As Silos.TaxPayment_NonUS.API
        Get
            If _taxPayment_NonUS Is Nothing Then
                _taxPayment_NonUS = New Silos.TaxPayment_NonUS.API(DBConnection.AppDbCredentials)
            End If
            _taxPayment_NonUS_IsInstantiated = True
            Return _taxPayment_NonUS
        End Get
    End Property


    ' Private _taxPayment_NonUSList As Silos.TaxPayment_NonUSList.API ' repeat: declared in AppDBService.vb
    ' Private _taxPayment_NonUSList_IsInstantiated As Boolean ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxPayment_NonUSList_IsInstantiated As Boolean
        Get
            Return _taxPayment_NonUSList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazy and shared. Reading the flag does not build it.
    ''' </summary>
    Public ReadOnly Property TaxPayment_NonUSList As Silos.TaxPayment_NonUSList.API
        Get
            If _taxPayment_NonUSList Is Nothing Then
                _taxPayment_NonUSList = New Silos.TaxPayment_NonUSList.API(DBConnection.AppDbCredentials)
            End If
            _taxPayment_NonUSList_IsInstantiated = True
            Return _taxPayment_NonUSList
        End Get
    End Property


    ' Private _taxPayment_NonUSSimpleList As Silos.TaxPayment_NonUSSimpleList.API ' repeat: declared in AppDBService.vb
    ' Private _taxPayment_NonUSSimpleList_IsInstantiated As Boolean ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxPayment_NonUSSimpleList_IsInstantiated As Boolean
        Get
            Return _taxPayment_NonUSSimpleList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built with the credentials current at first read. A failure means the next read retries.
    ''' </summary>
    Public ReadOnly Property TaxPayment_NonUSSimpleList As Silos.TaxPayment_NonUSSimpleList.API
        Get
            If _taxPayment_NonUSSimpleList Is Nothing Then
                _taxPayment_NonUSSimpleList = New Silos.TaxPayment_NonUSSimpleList.API(DBConnection.AppDbCredentials)
            End If
            _taxPayment_NonUSSimpleList_IsInstantiated = True
            Return _taxPayment_NonUSSimpleList
        End Get
    End Property


    ' Private _taxPayment_USEstimateCodeGen As Silos.TaxPayment_USEstimateCodeGen.API ' repeat: declared in AppDBService.vb
    ' Private _taxPayment_USEstimateCodeGen_IsInstantiated As Boolean ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxPayment_USEstimateCodeGen_IsInstantiated As Boolean
        Get
            Return _taxPayment_USEstimateCodeGen_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern. TaxPayment_USEstimateCodeGen_IsInstantiated turns True only after the
    ''' first successful read.
    ''' </summary>
    Public ReadOnly Property TaxPayment_USEstimateCodeGen As Silos.TaxPayment_USEstimateCodeGen.API
        Get
            If _taxPayment_USEstimateCodeGen Is Nothing Then
                _taxPayment_USEstimateCodeGen = New Silos.TaxPayment_USEstimateCodeGen.API(DBConnection.AppDbCredentials)
            End If
            _taxPayment_USEstimateCodeGen_IsInstantiated = True
            Return _taxPayment_USEstimateCodeGen
        End Get
    End Property


    ' Private _taxPayment_USExtensionCodeGen As Silos.TaxPayment_USExtensionCodeGen.API ' repeat: declared in AppDBService.vb
    ' Private _taxPayment_USExtensionCodeGen_IsInstantiated As Boolean ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxPayment_USExtensionCodeGen_IsInstantiated As Boolean
        Get
            Return _taxPayment_USExtensionCodeGen_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built once and reused. AppDbCredentials is read only while the field is Nothing.
    ''' </summary>
    Public ReadOnly Property TaxPayment_USExtensionCodeGen As Silos.TaxPayment_USExtensionCodeGen.API
        Get
            If _taxPayment_USExtensionCodeGen Is Nothing Then
                _taxPayment_USExtensionCodeGen = New Silos.TaxPayment_USExtensionCodeGen.API(DBConnection.AppDbCredentials)
            End If
            _taxPayment_USExtensionCodeGen_IsInstantiated = True
            Return _taxPayment_USExtensionCodeGen
        End Get
    End Property


    ' Private _taxPayment_USState As Silos.TaxPayment_USState.API ' repeat: declared in AppDBService.vb
    ' Private _taxPayment_USState_IsInstantiated As Boolean ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxPayment_USState_IsInstantiated As Boolean
        Get
            Return _taxPayment_USState_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazy and shared. A constructor failure leaves the field Nothing.
    ''' </summary>
    Public ReadOnly Property TaxPayment_USState As Silos.TaxPayment_USState.API
        Get
            If _taxPayment_USState Is Nothing Then
                _taxPayment_USState = New Silos.TaxPayment_USState.API(DBConnection.AppDbCredentials)
            End If
            _taxPayment_USState_IsInstantiated = True
            Return _taxPayment_USState
        End Get
    End Property


    ' Private _taxPayment_USStateList As Silos.TaxPayment_USStateList.API ' repeat: declared in AppDBService.vb
    ' Private _taxPayment_USStateList_IsInstantiated As Boolean ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxPayment_USStateList_IsInstantiated As Boolean
        Get
            Return _taxPayment_USStateList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built on first read and reused. Reading the flag does not create it.
    ''' </summary>
    Public ReadOnly Property TaxPayment_USStateList As Silos.TaxPayment_USStateList.API
        Get
            If _taxPayment_USStateList Is Nothing Then
                _taxPayment_USStateList = New Silos.TaxPayment_USStateList.API(DBConnection.AppDbCredentials)
            End If
            _taxPayment_USStateList_IsInstantiated = True
            Return _taxPayment_USStateList
        End Get
    End Property


    ' Private _taxPayment_USStatePriorYearBalanceCodeGen As Silos.TaxPayment_USStatePriorYearBalanceCodeGen.API ' repeat: declared in AppDBService.vb
    ' Private _taxPayment_USStatePriorYearBalanceCodeGen_IsInstantiated As Boolean ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxPayment_USStatePriorYearBalanceCodeGen_IsInstantiated As Boolean
        Get
            Return _taxPayment_USStatePriorYearBalanceCodeGen_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern. The credentials are read once, when this is first built.
    ''' </summary>
    Public ReadOnly Property TaxPayment_USStatePriorYearBalanceCodeGen As Silos.TaxPayment_USStatePriorYearBalanceCodeGen.API
        Get
            If _taxPayment_USStatePriorYearBalanceCodeGen Is Nothing Then
                _taxPayment_USStatePriorYearBalanceCodeGen = New Silos.TaxPayment_USStatePriorYearBalanceCodeGen.API(DBConnection.AppDbCredentials)
            End If
            _taxPayment_USStatePriorYearBalanceCodeGen_IsInstantiated = True
            Return _taxPayment_USStatePriorYearBalanceCodeGen
        End Get
    End Property


    ' Private _taxPayment_USStateRefundCodeGen As Silos.TaxPayment_USStateRefundCodeGen.API ' repeat: declared in AppDBService.vb
    ' Private _taxPayment_USStateRefundCodeGen_IsInstantiated As Boolean ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxPayment_USStateRefundCodeGen_IsInstantiated As Boolean
        Get
            Return _taxPayment_USStateRefundCodeGen_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built on first read. The flag stays False if construction throws.
    ''' </summary>
    Public ReadOnly Property TaxPayment_USStateRefundCodeGen As Silos.TaxPayment_USStateRefundCodeGen.API
        Get
            If _taxPayment_USStateRefundCodeGen Is Nothing Then
                _taxPayment_USStateRefundCodeGen = New Silos.TaxPayment_USStateRefundCodeGen.API(DBConnection.AppDbCredentials)
            End If
            _taxPayment_USStateRefundCodeGen_IsInstantiated = True
            Return _taxPayment_USStateRefundCodeGen
        End Get
    End Property


    ' Private _taxPayment_USStateSimpleList As Silos.TaxPayment_USStateSimpleList.API ' repeat: declared in AppDBService.vb
    ' Private _taxPayment_USStateSimpleList_IsInstantiated As Boolean ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxPayment_USStateSimpleList_IsInstantiated As Boolean
        Get
            Return _taxPayment_USStateSimpleList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazy and shared. Later changes to AppDbCredentials do not reach an existing instance.
    ''' </summary>
    Public ReadOnly Property TaxPayment_USStateSimpleList As Silos.TaxPayment_USStateSimpleList.API
        Get
            If _taxPayment_USStateSimpleList Is Nothing Then
                _taxPayment_USStateSimpleList = New Silos.TaxPayment_USStateSimpleList.API(DBConnection.AppDbCredentials)
            End If
            _taxPayment_USStateSimpleList_IsInstantiated = True
            Return _taxPayment_USStateSimpleList
        End Get
    End Property


    ' Private _taxPaymentType As Silos.TaxPaymentType.API ' repeat: declared in AppDBService.vb
    ' Private _taxPaymentType_IsInstantiated As Boolean ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxPaymentType_IsInstantiated As Boolean
        Get
            Return _taxPaymentType_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built once on first read, then returned unchanged.
    ''' </summary>
    Public ReadOnly Property TaxPaymentType As Silos.TaxPaymentType.API
        Get
            If _taxPaymentType Is Nothing Then
                _taxPaymentType = New Silos.TaxPaymentType.API(DBConnection.AppDbCredentials)
            End If
            _taxPaymentType_IsInstantiated = True
            Return _taxPaymentType
        End Get
    End Property


    ' Private _taxPeriod As Silos.TaxPeriod.API ' repeat: declared in AppDBService.vb
    ' Private _taxPeriod_IsInstantiated As Boolean ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxPeriod_IsInstantiated As Boolean
        Get
            Return _taxPeriod_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern. Reading TaxPeriod_IsInstantiated does not build it.
    ''' </summary>
    Public ReadOnly Property TaxPeriod As Silos.TaxPeriod.API
        Get
            If _taxPeriod Is Nothing Then
                _taxPeriod = New Silos.TaxPeriod.API(DBConnection.AppDbCredentials)
            End If
            _taxPeriod_IsInstantiated = True
            Return _taxPeriod
        End Get
    End Property


    ' Private _taxPFIC As Silos.TaxPFIC.API ' repeat: declared in AppDBService.vb
    ' Private _taxPFIC_IsInstantiated As Boolean ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxPFIC_IsInstantiated As Boolean
        Get
            Return _taxPFIC_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built on first read with the current AppDbCredentials, then reused.
    ''' </summary>
    Public ReadOnly Property TaxPFIC As Silos.TaxPFIC.API
        Get
            If _taxPFIC Is Nothing Then
                _taxPFIC = New Silos.TaxPFIC.API(DBConnection.AppDbCredentials)
            End If
            _taxPFIC_IsInstantiated = True
            Return _taxPFIC
        End Get
    End Property


    ' Private _taxPFIC_CalcTotals As Silos.TaxPFIC_CalcTotals.API ' repeat: declared in AppDBService.vb
    ' Private _taxPFIC_CalcTotals_IsInstantiated As Boolean ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxPFIC_CalcTotals_IsInstantiated As Boolean
        Get
            Return _taxPFIC_CalcTotals_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazy and shared. A failed constructor leaves the field Nothing for a retry.
    ''' </summary>
    Public ReadOnly Property TaxPFIC_CalcTotals As Silos.TaxPFIC_CalcTotals.API
        Get
            If _taxPFIC_CalcTotals Is Nothing Then
                _taxPFIC_CalcTotals = New Silos.TaxPFIC_CalcTotals.API(DBConnection.AppDbCredentials)
            End If
            _taxPFIC_CalcTotals_IsInstantiated = True
            Return _taxPFIC_CalcTotals
        End Get
    End Property


    ' Private _taxPFIC_List As Silos.TaxPFIC_List.API ' repeat: declared in AppDBService.vb
    ' Private _taxPFIC_List_IsInstantiated As Boolean ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxPFIC_List_IsInstantiated As Boolean
        Get
            Return _taxPFIC_List_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built once. The flag turns True only after construction succeeds.
    ''' </summary>
    Public ReadOnly Property TaxPFIC_List As Silos.TaxPFIC_List.API
        Get
            If _taxPFIC_List Is Nothing Then
                _taxPFIC_List = New Silos.TaxPFIC_List.API(DBConnection.AppDbCredentials)
            End If
            _taxPFIC_List_IsInstantiated = True
            Return _taxPFIC_List
        End Get
    End Property


    ' Private _taxPFIC_SimpleList As Silos.TaxPFIC_SimpleList.API ' repeat: declared in AppDBService.vb
    ' Private _taxPFIC_SimpleList_IsInstantiated As Boolean ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxPFIC_SimpleList_IsInstantiated As Boolean
        Get
            Return _taxPFIC_SimpleList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern. The credentials are read only on the first successful build.
    ''' </summary>
    Public ReadOnly Property TaxPFIC_SimpleList As Silos.TaxPFIC_SimpleList.API
        Get
            If _taxPFIC_SimpleList Is Nothing Then
                _taxPFIC_SimpleList = New Silos.TaxPFIC_SimpleList.API(DBConnection.AppDbCredentials)
            End If
            _taxPFIC_SimpleList_IsInstantiated = True
            Return _taxPFIC_SimpleList
        End Get
    End Property


    ' Private _taxPFICSale As Silos.TaxPFICSale.API ' repeat: declared in AppDBService.vb
    ' Private _taxPFICSale_IsInstantiated As Boolean ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxPFICSale_IsInstantiated As Boolean
        Get
            Return _taxPFICSale_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built on first read and reused for every later read.
    ''' </summary>
    Public ReadOnly Property TaxPFICSale As Silos.TaxPFICSale.API
        Get
            If _taxPFICSale Is Nothing Then
                _taxPFICSale = New Silos.TaxPFICSale.API(DBConnection.AppDbCredentials)
            End If
            _taxPFICSale_IsInstantiated = True
            Return _taxPFICSale
        End Get
    End Property


    ' Private _taxPFICSale_List As Silos.TaxPFICSale_List.API ' repeat: declared in AppDBService.vb
    ' Private _taxPFICSale_List_IsInstantiated As Boolean ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxPFICSale_List_IsInstantiated As Boolean
        Get
            Return _taxPFICSale_List_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazy and shared. Reading the flag has no side effect.
    ''' </summary>
    Public ReadOnly Property TaxPFICSale_List As Silos.TaxPFICSale_List.API
        Get
            If _taxPFICSale_List Is Nothing Then
                _taxPFICSale_List = New Silos.TaxPFICSale_List.API(DBConnection.AppDbCredentials)
            End If
            _taxPFICSale_List_IsInstantiated = True
            Return _taxPFICSale_List
        End Get
    End Property


    ' Private _taxPFICSale_SimpleList As Silos.TaxPFICSale_SimpleList.API ' repeat: declared in AppDBService.vb
    ' Private _taxPFICSale_SimpleList_IsInstantiated As Boolean ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxPFICSale_SimpleList_IsInstantiated As Boolean
        Get
            Return _taxPFICSale_SimpleList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built once with the credentials current at first read.
    ''' </summary>
    Public ReadOnly Property TaxPFICSale_SimpleList As Silos.TaxPFICSale_SimpleList.API
        Get
            If _taxPFICSale_SimpleList Is Nothing Then
                _taxPFICSale_SimpleList = New Silos.TaxPFICSale_SimpleList.API(DBConnection.AppDbCredentials)
            End If
            _taxPFICSale_SimpleList_IsInstantiated = True
            Return _taxPFICSale_SimpleList
        End Get
    End Property


    ' Private _taxPreferredSavingsAccountType As Silos.TaxPreferredSavingsAccountType.API ' repeat: declared in AppDBService.vb
    ' Private _taxPreferredSavingsAccountType_IsInstantiated As Boolean ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxPreferredSavingsAccountType_IsInstantiated As Boolean
        Get
            Return _taxPreferredSavingsAccountType_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern. A constructor failure leaves the flag False.
    ''' </summary>
    Public ReadOnly Property TaxPreferredSavingsAccountType As Silos.TaxPreferredSavingsAccountType.API
        Get
            If _taxPreferredSavingsAccountType Is Nothing Then
                _taxPreferredSavingsAccountType = New Silos.TaxPreferredSavingsAccountType.API(DBConnection.AppDbCredentials)
            End If
            _taxPreferredSavingsAccountType_IsInstantiated = True
            Return _taxPreferredSavingsAccountType
        End Get
    End Property


    ' Private _taxProperty As Silos.TaxProperty.API ' repeat: declared in AppDBService.vb
    ' Private _taxProperty_IsInstantiated As Boolean ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxProperty_IsInstantiated As Boolean
        Get
            Return _taxProperty_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built on first read. TaxProperty_IsInstantiated stays False until then.
    ''' </summary>
    Public ReadOnly Property TaxProperty As Silos.TaxProperty.API
        Get
            If _taxProperty Is Nothing Then
                _taxProperty = New Silos.TaxProperty.API(DBConnection.AppDbCredentials)
            End If
            _taxProperty_IsInstantiated = True
            Return _taxProperty
        End Get
    End Property


    ' Private _taxProperty_CodeGen As Silos.TaxProperty_CodeGen.API ' repeat: declared in AppDBService.vb
    ' Private _taxProperty_CodeGen_IsInstantiated As Boolean ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxProperty_CodeGen_IsInstantiated As Boolean
        Get
            Return _taxProperty_CodeGen_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazy and shared. Later changes to AppDbCredentials do not reach it.
    ''' </summary>
    Public ReadOnly Property TaxProperty_CodeGen As Silos.TaxProperty_CodeGen.API
        Get
            If _taxProperty_CodeGen Is Nothing Then
                _taxProperty_CodeGen = New Silos.TaxProperty_CodeGen.API(DBConnection.AppDbCredentials)
            End If
            _taxProperty_CodeGen_IsInstantiated = True
            Return _taxProperty_CodeGen
        End Get
    End Property


    ' Private _taxProperty_GridList As Silos.TaxProperty_GridList.API ' repeat: declared in AppDBService.vb
    ' Private _taxProperty_GridList_IsInstantiated As Boolean ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxProperty_GridList_IsInstantiated As Boolean
        Get
            Return _taxProperty_GridList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built once on first read, then reused.
    ''' </summary>
    Public ReadOnly Property TaxProperty_GridList As Silos.TaxProperty_GridList.API
        Get
            If _taxProperty_GridList Is Nothing Then
                _taxProperty_GridList = New Silos.TaxProperty_GridList.API(DBConnection.AppDbCredentials)
            End If
            _taxProperty_GridList_IsInstantiated = True
            Return _taxProperty_GridList
        End Get
    End Property


    ' Private _taxProperty_SimpleList As Silos.TaxProperty_SimpleList.API ' repeat: declared in AppDBService.vb
    ' Private _taxProperty_SimpleList_IsInstantiated As Boolean ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxProperty_SimpleList_IsInstantiated As Boolean
        Get
            Return _taxProperty_SimpleList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern. A failure leaves the field Nothing so the next read retries.
    ''' </summary>
    Public ReadOnly Property TaxProperty_SimpleList As Silos.TaxProperty_SimpleList.API
        Get
            If _taxProperty_SimpleList Is Nothing Then
                _taxProperty_SimpleList = New Silos.TaxProperty_SimpleList.API(DBConnection.AppDbCredentials)
            End If
            _taxProperty_SimpleList_IsInstantiated = True
            Return _taxProperty_SimpleList
        End Get
    End Property


    ' Private _taxPropertyExpense As Silos.TaxPropertyExpense.API ' repeat: declared in AppDBService.vb
    ' Private _taxPropertyExpense_IsInstantiated As Boolean ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxPropertyExpense_IsInstantiated As Boolean
        Get
            Return _taxPropertyExpense_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built on first read with the credentials current at that moment.
    ''' </summary>
    Public ReadOnly Property TaxPropertyExpense As Silos.TaxPropertyExpense.API
        Get
            If _taxPropertyExpense Is Nothing Then
                _taxPropertyExpense = New Silos.TaxPropertyExpense.API(DBConnection.AppDbCredentials)
            End If
            _taxPropertyExpense_IsInstantiated = True
            Return _taxPropertyExpense
        End Get
    End Property


    ' Private _taxPropertyExpense_CodeGen As Silos.TaxPropertyExpense_CodeGen.API ' repeat: declared in AppDBService.vb
    ' Private _taxPropertyExpense_CodeGen_IsInstantiated As Boolean ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxPropertyExpense_CodeGen_IsInstantiated As Boolean
        Get
            Return _taxPropertyExpense_CodeGen_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazy and shared. Reading the flag does not create it.
    ''' </summary>
    Public ReadOnly Property TaxPropertyExpense_CodeGen As Silos.TaxPropertyExpense_CodeGen.API
        Get
            If _taxPropertyExpense_CodeGen Is Nothing Then
                _taxPropertyExpense_CodeGen = New Silos.TaxPropertyExpense_CodeGen.API(DBConnection.AppDbCredentials)
            End If
            _taxPropertyExpense_CodeGen_IsInstantiated = True
            Return _taxPropertyExpense_CodeGen
        End Get
    End Property


    ' Private _taxPropertyExpense_FullList As Silos.TaxPropertyExpense_FullList.API ' repeat: declared in AppDBService.vb
    ' Private _taxPropertyExpense_FullList_IsInstantiated As Boolean ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxPropertyExpense_FullList_IsInstantiated As Boolean
        Get
            Return _taxPropertyExpense_FullList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built once. The flag turns True only after the first successful read.
    ''' </summary>
    Public ReadOnly Property TaxPropertyExpense_FullList As Silos.TaxPropertyExpense_FullList.API
        Get
            If _taxPropertyExpense_FullList Is Nothing Then
                _taxPropertyExpense_FullList = New Silos.TaxPropertyExpense_FullList.API(DBConnection.AppDbCredentials)
            End If
            _taxPropertyExpense_FullList_IsInstantiated = True
            Return _taxPropertyExpense_FullList
        End Get
    End Property


    ' Private _taxPropertyExpense_List As Silos.TaxPropertyExpense_List.API ' repeat: declared in AppDBService.vb
    ' Private _taxPropertyExpense_List_IsInstantiated As Boolean ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxPropertyExpense_List_IsInstantiated As Boolean
        Get
            Return _taxPropertyExpense_List_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern. AppDbCredentials is read only while the field is Nothing.
    ''' </summary>
    Public ReadOnly Property TaxPropertyExpense_List As Silos.TaxPropertyExpense_List.API
        Get
            If _taxPropertyExpense_List Is Nothing Then
                _taxPropertyExpense_List = New Silos.TaxPropertyExpense_List.API(DBConnection.AppDbCredentials)
            End If
            _taxPropertyExpense_List_IsInstantiated = True
            Return _taxPropertyExpense_List
        End Get
    End Property


    ' Private _taxPropertyImprovement As Silos.TaxPropertyImprovement.API ' repeat: declared in AppDBService.vb
    ' Private _taxPropertyImprovement_IsInstantiated As Boolean ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxPropertyImprovement_IsInstantiated As Boolean
        Get
            Return _taxPropertyImprovement_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built on first read and reused on every later read.
    ''' </summary>
    Public ReadOnly Property TaxPropertyImprovement As Silos.TaxPropertyImprovement.API
        Get
            If _taxPropertyImprovement Is Nothing Then
                _taxPropertyImprovement = New Silos.TaxPropertyImprovement.API(DBConnection.AppDbCredentials)
            End If
            _taxPropertyImprovement_IsInstantiated = True
            Return _taxPropertyImprovement
        End Get
    End Property


    ' Private _taxPropertyImprovement_CodeGen As Silos.TaxPropertyImprovement_CodeGen.API ' repeat: declared in AppDBService.vb
    ' Private _taxPropertyImprovement_CodeGen_IsInstantiated As Boolean ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxPropertyImprovement_CodeGen_IsInstantiated As Boolean
        Get
            Return _taxPropertyImprovement_CodeGen_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazy and shared. A failed constructor leaves the flag False.
    ''' </summary>
    Public ReadOnly Property TaxPropertyImprovement_CodeGen As Silos.TaxPropertyImprovement_CodeGen.API
        Get
            If _taxPropertyImprovement_CodeGen Is Nothing Then
                _taxPropertyImprovement_CodeGen = New Silos.TaxPropertyImprovement_CodeGen.API(DBConnection.AppDbCredentials)
            End If
            _taxPropertyImprovement_CodeGen_IsInstantiated = True
            Return _taxPropertyImprovement_CodeGen
        End Get
    End Property


    ' Private _taxPropertyImprovement_List As Silos.TaxPropertyImprovement_List.API ' repeat: declared in AppDBService.vb
    ' Private _taxPropertyImprovement_List_IsInstantiated As Boolean ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxPropertyImprovement_List_IsInstantiated As Boolean
        Get
            Return _taxPropertyImprovement_List_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built once with the credentials current at first read.
    ''' </summary>
    Public ReadOnly Property TaxPropertyImprovement_List As Silos.TaxPropertyImprovement_List.API
        Get
            If _taxPropertyImprovement_List Is Nothing Then
                _taxPropertyImprovement_List = New Silos.TaxPropertyImprovement_List.API(DBConnection.AppDbCredentials)
            End If
            _taxPropertyImprovement_List_IsInstantiated = True
            Return _taxPropertyImprovement_List
        End Get
    End Property


    ' Private _taxPropertyImprovement_SimpleList As Silos.TaxPropertyImprovement_SimpleList.API ' repeat: declared in AppDBService.vb
    ' Private _taxPropertyImprovement_SimpleList_IsInstantiated As Boolean ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxPropertyImprovement_SimpleList_IsInstantiated As Boolean
        Get
            Return _taxPropertyImprovement_SimpleList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern. Reading TaxPropertyImprovement_SimpleList_IsInstantiated does not build
    ''' it.
    ''' </summary>
    Public ReadOnly Property TaxPropertyImprovement_SimpleList As Silos.TaxPropertyImprovement_SimpleList.API
        Get
            If _taxPropertyImprovement_SimpleList Is Nothing Then
                _taxPropertyImprovement_SimpleList = New Silos.TaxPropertyImprovement_SimpleList.API(DBConnection.AppDbCredentials)
            End If
            _taxPropertyImprovement_SimpleList_IsInstantiated = True
            Return _taxPropertyImprovement_SimpleList
        End Get
    End Property


    ' Private _taxRelationship As Silos.TaxRelationship.API ' repeat: declared in AppDBService.vb
    ' Private _taxRelationship_IsInstantiated As Boolean ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxRelationship_IsInstantiated As Boolean
        Get
            Return _taxRelationship_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built on first read and reused. A constructor failure leaves the field Nothing for a retry.
    ''' </summary>
    Public ReadOnly Property TaxRelationship As Silos.TaxRelationship.API
        Get
            If _taxRelationship Is Nothing Then
                _taxRelationship = New Silos.TaxRelationship.API(DBConnection.AppDbCredentials)
            End If
            _taxRelationship_IsInstantiated = True
            Return _taxRelationship
        End Get
    End Property

End Class
End Namespace
