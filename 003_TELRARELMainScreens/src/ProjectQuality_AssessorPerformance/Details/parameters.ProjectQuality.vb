' Carries optional start-up values for the assessor performance details screen, plus two flags
' that record whether any value was supplied. Each setter stores its value and raises the flags
' when the value is present, so callers assign only the properties they need and then read the
' flags. The setters only ever raise the flags, so clearing a value afterwards leaves them True.
Imports RalnoRo.WinForms.Interfaces

Namespace ProjectQuality_AssessorPerformance.Details
Public Class SpawnParameters
    Implements ISpawnParameters

    ''' <summary>
    ''' All values start empty and both flags False, so a fresh instance means no spawn call values.
    ''' </summary>
    Public Sub New()
        HasSpawnCallValue = False
        HasVisibleFilterSpawnCallValue = False

        _DateFrom = Nothing
        _DateTo = Nothing
        _IsProjectQuality_ReportTab = False
        _ProjectQuality_Report_CompletedByUID = Nothing
    End Sub

    Public Property HasSpawnCallValue() As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue() As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _DateFrom As Date?
    Public Property DateFrom() As Date?
        Get
            Return _DateFrom
        End Get
        Set(value As Date?)
            ' Assigning Nothing stores it but leaves the flags as they were.
            _DateFrom = value
            If value.HasValue Then Me.HasSpawnCallValue = True
            If value.HasValue Then Me.HasVisibleFilterSpawnCallValue = True
        End Set
    End Property

    Private _DateTo As Date?
    Public Property DateTo() As Date?
        Get
            Return _DateTo
        End Get
        Set(value As Date?)
            _DateTo = value
            If value.HasValue Then Me.HasSpawnCallValue = True
            If value.HasValue Then Me.HasVisibleFilterSpawnCallValue = True
        End Set
    End Property


    '// ProjectQuality_Report
    Private _IsProjectQuality_ReportTab As Boolean?
    Public Property IsProjectQuality_ReportTab() As Boolean?
        Get
            Return _IsProjectQuality_ReportTab
        End Get
        Set(value As Boolean?)
            _IsProjectQuality_ReportTab = value

            ' The report-tab switch raises only HasSpawnCallValue, and only for True; False or
            ' Nothing changes no flag.
            If value IsNot Nothing AndAlso value = True Then
                Me.HasSpawnCallValue = True
            End If

        End Set
    End Property

    Private _ProjectQuality_Report_CompletedByUID As Integer?
    Public Property ProjectQuality_Report_CompletedByUID() As Integer?
        Get
            Return _ProjectQuality_Report_CompletedByUID
        End Get
        Set(value As Integer?)
            _ProjectQuality_Report_CompletedByUID = value
            If value.HasValue Then Me.HasSpawnCallValue = True
            If value.HasValue Then Me.HasVisibleFilterSpawnCallValue = True
        End Set
    End Property


End Class
End Namespace
