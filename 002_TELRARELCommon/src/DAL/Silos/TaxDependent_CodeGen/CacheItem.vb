' Caches one TaxDependent_CodeGen result set keyed by a nullable TaxReturnID and produces filtered
' copies of it. SQLParameters turns the key into the stored-procedure input, and LinqParameters
' adds the two Bit flags to it. ApplyLinq builds a new item with the same key and cache metadata.
' It then fills that item's MasterData from the rows of this item's MasterData that pass the
' IsActive and IsNotActive flags, so the cached table itself is left untouched.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Data

Namespace DAL.Silos.TaxDependent_CodeGen
Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem

#Region "Properties"
    Public Property TaxReturnID() As System.Nullable(Of Integer)
#End Region

#Region "Derived Properties"

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            ' return a list of SQL Parameters for this Cache Item
            Return New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
            }
        End Get
    End Property

    ''' <summary>
    ''' Filter flags that ApplyLinq sets on the copy it returns; a False flag means the matching
    ''' column is not tested at all.
    ''' </summary>
    Public Property IsActive() As Boolean
    Public Property IsNotActive() As Boolean

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            ' returns a list of parameter objects for Linq filtering
            Dim retVal As List(Of SqlParameter) = New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive),
                ParameterHelper.CreateParameter("IsNotActive", SqlDbType.Bit, ParameterDirection.Input, IsNotActive)
            }

            retVal.AddRange(SQLParameters)

            Return retVal
        End Get
    End Property

#End Region


#Region "Constructors"
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal TaxReturnID As System.Nullable(Of Integer))
        Me.TaxReturnID = TaxReturnID
    End Sub
#End Region

#Region "Methods"
    ''' <summary>
    ''' Each flag narrows the rows only when it is True. With IsActive=True and IsNotActive=False,
    ''' rows whose ISACTIVE is True are kept whatever ISNOTACTIVE holds. With both True, only rows
    ''' with both columns True are kept. With both False, every row is kept.
    ''' </summary>
    Public Function ApplyLinq(ByVal IsActive As Boolean, ByVal IsNotActive As Boolean) As CacheItem
        ' linq filter
        Dim retObj As CacheItem = New CacheItem(TaxReturnID)
        retObj.IsActive = IsActive
        retObj.IsNotActive = IsNotActive
        retObj.CacheItemID = CacheItemID
        retObj.CacheExpiryMins = CacheExpiryMins
        retObj.ExpiryDateTime = ExpiryDateTime
        retObj.ProcName = ProcName
        retObj.RootName = RootName
        retObj.RootDisplayName = RootDisplayName
        retObj.IsMaxRows = IsMaxRows

        ' Apply Linq Filter
        If Not LinqParameters Is Nothing AndAlso LinqParameters.Count > 0 Then
            Dim filteredRows As IEnumerable(Of DataRow)
            Try
                ' ToList reads the rows inside this Try.
                filteredRows = From row In MasterData
                               Where
                               ((Not IsActive) OrElse (IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE))) _
                               AndAlso
                               ((Not IsNotActive) OrElse (IsNotActive AndAlso row.Field(Of Boolean)(Fields.ISNOTACTIVE)))
                               Select row
                filteredRows = filteredRows.ToList()
            Catch ex As Exception
                ' A DBNull or a missing ISACTIVE/ISNOTACTIVE column makes Field(Of Boolean) throw;
                ' the wrapped exception names the silo and keeps the cause as InnerException.
                Throw New Exception("Linq filtering exception for TaxDependent_CodeGen", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so when no row passes the filter the
            ' copy gets an empty Clone with the same columns instead.
            If Not filteredRows Is Nothing AndAlso filteredRows.Count > 0 Then
                retObj.MasterData = filteredRows.CopyToDataTable()
            Else
                retObj.MasterData = MasterData.Clone
            End If

        Else
            ' copy datatable as is
            retObj.MasterData = MasterData.Copy()
        End If

        Return retObj
    End Function
#End Region

End Class
End Namespace
