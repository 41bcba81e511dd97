' Text filter that matches inflation tables by name: the private GetValue hands each item to a
' shared InflationTableNameProvider, which returns an IInflationTableName's Value, a String
' itself, or Nothing for anything else.
Imports System.Runtime.InteropServices
Imports WeldeMex.Aceit.Util.Filtering

Namespace Inflation

    <Guid("E37B11E5-B035-45C2-8A1F-252F1F6D70E9")> _
    <ComVisible(True)> _
    Public Class InflationTableNameFilter
        Inherits TextFilterNode
        Implements Util.Filtering.IItemValueProvider

#Region " Constructors "

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal text As String)
            MyBase.New(text)
        End Sub

        Public Sub New(ByVal text As String, ByVal textualRelationship As TextualRelationshipEnum, ByVal caseInsensitive As Boolean)
            MyBase.New(text, textualRelationship, caseInsensitive)
        End Sub

        Public Sub New(ByVal text As String, ByVal textualRelationship As TextualRelationshipEnum, ByVal caseInsensitive As Boolean, ByVal invert As Boolean)
            MyBase.New(text, textualRelationship, caseInsensitive, invert)
        End Sub

#End Region

#Region " Methods "

        Private Function GetValue(ByVal item As Object) As Object Implements Util.Filtering.IItemValueProvider.GetValue
            Return sValueProvider.GetValue(item)
        End Function

#End Region

#Region " Static Fields "

        ''' <summary>
        ''' One provider serves every instance; it holds no state of its own.
        ''' </summary>
        Private Shared sValueProvider As New InflationTableNameProvider

#End Region

    End Class

End Namespace
