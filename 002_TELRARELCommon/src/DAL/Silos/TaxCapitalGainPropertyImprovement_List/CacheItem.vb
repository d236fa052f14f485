' Cache item for the improvement list of one capital-gain property, keyed by the parent property's
' nullable ID. The cache lookup in API.Get reads that key, and the key is sent to the list
' procedure as its single parameter. The Fields module gives the column names of the returned
' rows, including composite type and exchange-rate text columns and CLIENTID.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers.ParameterHelper
Imports System.ComponentModel
Imports SqlClient = Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxCapitalGainPropertyImprovement_List
    Public Class CacheItem
        Inherits Framework.CacheItem
#Region "Properties"
        ''' <summary>
        ''' The cache match and the procedure parameter both use this key; a lookup with no key
        ''' still runs the procedure with the value unset.
        ''' </summary>
        Public Property TaxCapitalGainPropertyID As Integer?

        ''' <summary>
        ''' Each read builds the parameter again through CreateParameter; the property ID is sent as
        ''' an Int input.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim params As New List(Of SqlClient.SqlParameter) From
                    {
                        CreateParameter("TaxCapitalGainPropertyID", SqlDbType.Int, ParameterDirection.Input, TaxCapitalGainPropertyID)
                    }
                Return params
            End Get
        End Property

        ''' <summary>
        ''' Returns a separate list that holds the same parameters as SQLParameters.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim params As New List(Of SqlClient.SqlParameter)
                params.AddRange(SQLParameters)
                Return params
            End Get
        End Property
#End Region

#Region "Constructors"
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' This is the constructor API.Get uses, so a new item carries its key before the lookup
        ''' begins.
        ''' </summary>
        Public Sub New(ByVal TaxCapitalGainPropertyID As Integer?)
            MyBase.New()
            Me.TaxCapitalGainPropertyID = TaxCapitalGainPropertyID
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Column names in the list procedure's result, used when reading its DataRows.
    ''' </summary>
    Public Module Fields
        Public IMPROVEMENTAMT As String = "IMPROVEMENTAMT"
        Public IMPROVEMENTDATE As String = "IMPROVEMENTDATE"
        Public TAXCAPITALGAINPROPERTYID As String = "TAXCAPITALGAINPROPERTYID"
        Public TAXCAPITALGAINPROPERTYIMPROVEMENTID As String = "TAXCAPITALGAINPROPERTYIMPROVEMENTID"
        Public COMPOSITEIMPROVEMENTTYPENAME As String = "COMPOSITEIMPROVEMENTTYPENAME"
        Public CURRENCYCODE As String = "CURRENCYCODE"
        Public USDIMPROVEMENTAMT As String = "USDIMPROVEMENTAMT"
        Public CLIENTID As String = "CLIENTID"
        Public COMPOSITEIMPROVEMENTEXCHANGERATEDATETEXT As String = "COMPOSITEIMPROVEMENTEXCHANGERATEDATETEXT"
    End Module

End Namespace
