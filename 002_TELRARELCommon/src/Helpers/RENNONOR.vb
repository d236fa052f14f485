' Holds process-wide shared state for the application: the data layer service, app instance,
' display constants, images, environment flags and callback pointers. Host applications assign the
' callbacks so common code can show or hide busy indicators, report errors, react to max-row
' results and obtain database credentials. AlertEmailAddress, SysDate, SysDateTime and
' LocalDateTime query DataLayer on every read. DataLayer must therefore be set before any of them
' is used. Because this is a Module, every member is shared across the whole process.
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers.CustomSV
Imports System.Drawing

Namespace Helpers
Public Module RENNONOR

#Region "Services"

    ''' <summary>
    ''' Read without a null check by AlertEmailAddress and the date properties, so reading them
    ''' while this is Nothing throws a NullReferenceException.
    ''' </summary>
    Public Property DataLayer As DAL.AppDBService
    Public Property AppInstance As DAL.Constants.Enums.DBAppInstance

#End Region

#Region "Constants"

    Public Property AppNamespace As String = "TELRAREL"
    Public Property AppDisplayName As String = "Total Tax"
    Public Property AuthenticatorAppName As String = "Google Authenticator"

#End Region

#Region "Icons"

    Public Property ApplicationImage As Bitmap
    Public Property ReportImage As Bitmap
    Public Property ReportImage2 As Bitmap
    Public Property ReportImage3 As Bitmap

#End Region

#Region "Properties"

    Public Property HasChangeLog As Boolean
    Public Property IsLiveBuild As Boolean

    ''' <summary>
    ''' Passes the user ID, which may be Nothing, unchanged to CustomSV and returns its result.
    ''' </summary>
    Public Function WebAppDisplayName(dbUserID As Integer?) As String

        Return CustomSV.WebAppDisplayName(dbUserID)

    End Function

    ''' <summary>
    ''' Caches the last address read successfully. If a later config query fails or does not pass
    ''' IsSingleRow, the previous value is returned, and it stays Nothing until the first success.
    ''' </summary>
    Private _alertEmailAddress As String
    Public ReadOnly Property AlertEmailAddress As String
        Get
            Dim result = DataLayer.Config.Get(Nothing)
            If result.Success AndAlso GeneralHelpers.IsSingleRow(result.Data) Then
                _alertEmailAddress = result.Data.Rows(0).Field(Of String)(Config.Fields.ALERTEMAILADDRESS)
            End If

            Return _alertEmailAddress
        End Get
    End Property

    Public Property LastDatabaseServer As String
    Public Property LastActivityDateTime As Date

    Public Property IsRefreshMenuCount As Boolean
    Public Property MainToolStripStatusSuffix As String
    Public Property AssemblyName As String

    ''' <summary>
    ''' Queries the cached SysDate silo on each read and returns the first row's value only when the
    ''' call succeeds, the data passes IsSingleRow and the field is non-null. Otherwise it returns
    ''' Nothing, and unlike AlertEmailAddress it keeps no earlier value.
    ''' </summary>
    Public ReadOnly Property SysDate() As Nullable(Of Date)
        Get
            Dim Result As CacheItem = DataLayer.SysDate.Get()
            If Result.Success AndAlso GeneralHelpers.IsSingleRow(Result.Data) AndAlso Result.Data.Rows(0).Field(Of Date?)(DAL.Silos.SysDate.Fields.SYSDATE).HasValue Then
                Return Result.Data.Rows(0).Field(Of Date?)(DAL.Silos.SysDate.Fields.SYSDATE)
            End If

            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Same checks as SysDate, applied to the SysDateTime silo and field.
    ''' </summary>
    Public ReadOnly Property SysDateTime() As Nullable(Of Date)
        Get
            Dim Result As CacheItem = DataLayer.SysDateTime.Get()
            If Result.Success AndAlso GeneralHelpers.IsSingleRow(Result.Data) AndAlso Result.Data.Rows(0).Field(Of Date?)(DAL.Silos.SysDateTime.Fields.SYSDATETIME).HasValue Then
                Return Result.Data.Rows(0).Field(Of Date?)(DAL.Silos.SysDateTime.Fields.SYSDATETIME)
            End If

            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Same checks as SysDate, applied to the LocalDateTime silo and field.
    ''' </summary>
    Public ReadOnly Property LocalDateTime() As Nullable(Of Date)
        Get
            Dim Result As CacheItem = DataLayer.LocalDateTime.Get()
            If Result.Success AndAlso GeneralHelpers.IsSingleRow(Result.Data) AndAlso Result.Data.Rows(0).Field(Of Date?)(DAL.Silos.LocalDateTime.Fields.LOCALDATETIME).HasValue Then
                Return Result.Data.Rows(0).Field(Of Date?)(DAL.Silos.LocalDateTime.Fields.LOCALDATETIME)
            End If

            Return Nothing
        End Get
    End Property

    Public Property IsJobManagerService As Boolean

    Public Property IsMain As Boolean

    Public Property IsSecurityWebService As Boolean
    Public Property IsWeb As Boolean

    Public Property IsWebService As Boolean

    Public Property IsAzure As Boolean

    Public Property IsAzureWebJob As Boolean

    Public Property IsRowSecurity As Boolean


#End Region

#Region "Delegates"

    ''' <summary>
    ''' The parameterless delegates come in show/hide pairs for data-access, process and email busy
    ''' indicators.
    ''' </summary>
    Public Delegate Sub ShowDALHourGlassDelegate()
    Public Delegate Sub HideDALHourGlassDelegate()
    Public Delegate Sub ShowProcessHourGlassDelegate()
    Public Delegate Sub HideProcessHourGlassDelegate()
    Public Delegate Sub ShowEmailHourGlassDelegate()
    Public Delegate Sub HideEmailHourGlassDelegate()
    Public Delegate Sub HandleErrorDelegate(errorMessage As String)
    Public Delegate Sub HandleDALIsMaxRowsDelegate(result As CacheItem)
    ''' <summary>
    ''' Given the app namespace, server and database, returns the AppDBCredentials for that
    ''' connection.
    ''' </summary>
    Public Delegate Function GetCredentialsDelegate(appNamespace As String, server As String, database As String) As AppDBCredentials

#End Region

#Region "Delegate Pointers"

    ''' <summary>
    ''' Each pointer is Nothing until a host assigns it, and invoking one while it is Nothing throws
    ''' a NullReferenceException.
    ''' </summary>
    Public Property ShowDALHourGlass As ShowDALHourGlassDelegate
    Public Property HideDALHourGlass As HideDALHourGlassDelegate
    Public Property ShowProcessHourGlass As ShowProcessHourGlassDelegate
    Public Property HideProcessHourGlass As HideProcessHourGlassDelegate
    Public Property ShowEmailHourGlass As ShowEmailHourGlassDelegate
    Public Property HideEmailHourGlass As HideEmailHourGlassDelegate
    Public Property HandleError As HandleErrorDelegate
    Public Property HandleDALIsMaxRows As HandleDALIsMaxRowsDelegate
    Public Property GetCredentials As GetCredentialsDelegate

#End Region

End Module
End Namespace
