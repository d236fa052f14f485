' Describes one filter condition: column, comparison operator, text value and an And/Or link.
Imports TELRAREL.Common.Helpers.CCHAxcess
Namespace Helpers.CCHAxcess.Models
    <Serializable()>
    <Newtonsoft.Json.JsonObject>
    Public Class Filter
        Public Property AndOr As LogicalOperator
        Public Property Field As ClientColumnName
        ''' <summary>
        ''' Brackets let the keyword Operator name both the property and its type.
        ''' </summary>
        Public Property [Operator] As [Operator]
        Public Property Value As String
    End Class
End Namespace
