' Defines the SignatureAuthorityRefType cache item: its optional ID, the single stored-procedure
' parameter built from it, and ApplyLinq, which produces a filtered copy of a cached item for the
' requested ID. The Fields module gives the result column names, and the filter reads the ID
' column by that name.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.SignatureAuthorityRefType
    Public Class CacheItem
        Inherits Framework.CacheItem

        Public Property SignatureAuthorityRefTypeID() As Nullable(Of Integer)

        ''' <summary>
        ''' Creates a new one-entry list on every read, passing the ID even when it is Nothing.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim params As New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("SignatureAuthorityRefTypeID", SqlDbType.Int, ParameterDirection.Input, SignatureAuthorityRefTypeID)}
                Return params
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim params As New List(Of SqlParameter)
                params.AddRange(SQLParameters)
                Return params
            End Get
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(SignatureAuthorityRefTypeID As Nullable(Of Integer))
            Me.SignatureAuthorityRefTypeID = SignatureAuthorityRefTypeID
        End Sub

#Region " Auto-Generated - Apply Linq "
        ''' <summary>
        ''' Builds a separate item instead of changing this one, so the cached table stays whole for
        ''' later requests. Expiry, names and the truncation flag are copied across, and the
        ''' requested ID overwrites the cached one.
        ''' </summary>
        Public Function ApplyLinq(SignatureAuthorityRefTypeID As Nullable(Of Integer)) As CacheItem
            Dim ret As New CacheItem(Me.SignatureAuthorityRefTypeID)
            ret.SignatureAuthorityRefTypeID = SignatureAuthorityRefTypeID
            ret.CacheItemID = Me.CacheItemID
            ret.CacheExpiryMins = Me.CacheExpiryMins
            ret.ExpiryDateTime = Me.ExpiryDateTime
            ret.ProcName = Me.ProcName
            ret.RootName = Me.RootName
            ret.RootDisplayName = Me.RootDisplayName
            ret.IsMaxRows = Me.IsMaxRows

            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                Dim results As IEnumerable(Of DataRow)
                Try
                    ' A requested ID of Nothing keeps all rows. Otherwise only rows whose
                    ' SIGNATUREAUTHORITYREFTYPEID equals it remain, for example one row out of
                    ' eight for ID 3.
                    results = MasterData.AsEnumerable() _
                        .Where(Function(row) If(Not ret.SignatureAuthorityRefTypeID Is Nothing, row.Field(Of Nullable(Of Integer))(Fields.SIGNATUREAUTHORITYREFTYPEID) = ret.SignatureAuthorityRefTypeID, True)) _
                        .Select(Function(row) row)
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for SignatureAuthorityRefType", ex)
                End Try

                If Not results Is Nothing AndAlso results.Count > 0 Then
                    ret.MasterData = results.CopyToDataTable()
                Else
                    ' No matching rows gives a table with the same columns and no rows, because
                    ' CopyToDataTable cannot build from an empty sequence.
                    ret.MasterData = MasterData.Clone()
                End If

            Else
                ret.MasterData = MasterData.Copy()
            End If

            Return ret
        End Function
#End Region

    End Class

    ''' <summary>
    ''' Names must match the columns returned for this type.
    ''' </summary>
    Public Module Fields
        Public SIGNATUREAUTHORITYREFTYPEID As String = "SIGNATUREAUTHORITYREFTYPEID"
        Public SIGNATUREAUTHORITYREFTYPENAME As String = "SIGNATUREAUTHORITYREFTYPENAME"
    End Module

End Namespace
