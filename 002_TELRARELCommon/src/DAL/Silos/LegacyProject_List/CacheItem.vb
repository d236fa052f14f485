Imports TELRAREL.Common.DAL.[Helpers]
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports System.Data

Namespace DAL.Silos.LegacyProject_List

Partial Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' Leaves every filter at its default: the nullable IDs are Nothing and IsConvertible is False.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' IsConvertible, unlike the IDs, cannot be Nothing; False means no convertible filter is
    ''' wanted.
    ''' </summary>
    Public Sub New(ByVal AdminUID As Integer?, ByVal FileHolderUID As Integer?, ByVal ProjectComplexityID As Integer?, ByVal ProjectTypeID As Integer?, ByVal TaxContactUID As Integer?, ByVal FilterTaxYear As Integer?, ByVal ClientID As Integer?, ByVal OfficeID As Integer?, ByVal LegacyProjectStatusID As Integer?, ByVal IsConvertible As Boolean, ByVal TeamMemberUID As Integer?)
        Me.AdminUID = AdminUID
        Me.FileHolderUID = FileHolderUID
        Me.ProjectComplexityID = ProjectComplexityID
        Me.ProjectTypeID = ProjectTypeID
        Me.TaxContactUID = TaxContactUID
        Me.FilterTaxYear = FilterTaxYear
        Me.ClientID = ClientID
        Me.OfficeID = OfficeID
        Me.LegacyProjectStatusID = LegacyProjectStatusID
        Me.IsConvertible = IsConvertible
        Me.TeamMemberUID = TeamMemberUID
    End Sub

        ''' <summary>
        ''' Filters the rows already cached in MasterData instead of querying again; a Nothing ID or
        ''' a False IsConvertible leaves that column unfiltered.
        ''' </summary>
        Public Overloads Function ApplyLinq(ByVal AdminUID As Integer?, ByVal FileHolderUID As Integer?, ByVal ProjectComplexityID As Integer?, ByVal ProjectTypeID As Integer?, ByVal TaxContactUID As Integer?, ByVal ClientID As Integer?, ByVal OfficeID As Integer?, ByVal LegacyProjectStatusID As Integer?, ByVal IsConvertible As Boolean) As CacheItem

            ' FilterTaxYear and TeamMemberUID are not parameters here, so this item's own values
            ' carry over and are never applied to the rows.
            Dim _newItem As CacheItem = New CacheItem(Me.AdminUID, Me.FileHolderUID, Me.ProjectComplexityID, Me.ProjectTypeID, Me.TaxContactUID, FilterTaxYear, Me.ClientID, Me.OfficeID, Me.LegacyProjectStatusID, Me.IsConvertible, TeamMemberUID)

            ' These assignments replace the nine values copied by the constructor with the
            ' requested filters.
            _newItem.AdminUID = AdminUID
            _newItem.FileHolderUID = FileHolderUID
            _newItem.ProjectComplexityID = ProjectComplexityID
            _newItem.ProjectTypeID = ProjectTypeID
            _newItem.TaxContactUID = TaxContactUID
            _newItem.ClientID = ClientID
            _newItem.OfficeID = OfficeID
            _newItem.LegacyProjectStatusID = LegacyProjectStatusID
            _newItem.IsConvertible = IsConvertible
            ' Cache identity, expiry and procedure settings come from this item unchanged.
            _newItem.CacheItemID = Me.CacheItemID
            _newItem.CacheExpiryMins = Me.CacheExpiryMins
            _newItem.ExpiryDateTime = Me.ExpiryDateTime
            _newItem.ProcName = Me.ProcName
            _newItem.RootName = Me.RootName
            _newItem.RootDisplayName = Me.RootDisplayName
            _newItem.IsMaxRows = Me.IsMaxRows
        
            If Not Me.LinqParameters Is Nothing AndAlso Me.LinqParameters.Count> 0 Then
                Dim _masterRows As IEnumerable(Of DataRow)
                Try
                    ' Example: AdminUID = 5 with the rest Nothing keeps rows whose ADMINUID is 5;
                    ' a null ADMINUID compares as Nothing, which Where treats as no match.
                    _masterRows = From row In MasterData
                                           ' With IsConvertible True only rows whose ISCONVERTIBLE
                                           ' is True survive; a null there makes Field(Of Boolean)
                                           ' throw, which the Catch wraps.
                                           Where( _
                                                 (AdminUID Is Nothing OrElse row.Field(Of Integer?)(Fields.ADMINUID) = AdminUID) _
                             AndAlso(FileHolderUID Is Nothing OrElse row.Field(Of Integer?)(Fields.FILEHOLDERUID) = FileHolderUID) _
                             AndAlso(ProjectComplexityID Is Nothing OrElse row.Field(Of Integer?)(Fields.PROJECTCOMPLEXITYID) = ProjectComplexityID) _
                             AndAlso(ProjectTypeID Is Nothing OrElse row.Field(Of Integer?)(Fields.PROJECTTYPEID) = ProjectTypeID) _
                             AndAlso(TaxContactUID Is Nothing OrElse row.Field(Of Integer?)(Fields.TAXCONTACTUID) = TaxContactUID) _
                             AndAlso(ClientID Is Nothing OrElse row.Field(Of Integer?)(Fields.CLIENTID) = ClientID) _
                             AndAlso(OfficeID Is Nothing OrElse row.Field(Of Integer?)(Fields.OFFICEID) = OfficeID) _
                             AndAlso(LegacyProjectStatusID Is Nothing OrElse row.Field(Of Integer?)(Fields.LEGACYPROJECTSTATUSID) = LegacyProjectStatusID) _
                             AndAlso(Not IsConvertible OrElse (IsConvertible AndAlso row.Field(Of Boolean)(Fields.ISCONVERTIBLE))) _
                                                )
                                              Select row
                    ' ToList runs the deferred query inside the Try, so filter errors are wrapped
                    ' here and not raised later at Count or CopyToDataTable.
                    _masterRows = _masterRows.ToList()
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for LegacyProject_List", ex)
                End Try

                If Not _masterRows Is Nothing AndAlso _masterRows.Count > 0 Then
                    ' CopyToDataTable throws on an empty sequence, hence the Count test above.
                    _newItem.MasterData = _masterRows.CopyToDataTable
                Else
                    ' Clone copies the columns but no rows, so an empty result still keeps the
                    ' schema.
                    _newItem.MasterData = Me.MasterData.Clone
                End If
            Else
                ' Copy duplicates schema and rows into a table the new item holds on its own.
                _newItem.MasterData = Me.MasterData.Copy
            End If
        
            Return _newItem
        End Function

End Class

End Namespace
