Imports WeldeMex.Aceit.Util.Filtering

Namespace Inflation

    Public Class InflationTableNameProvider
        Implements IItemValueProvider

#Region " Methods "

        ''' <summary>
        ''' An IInflationTableName item gives its Value. A String is returned as it is. Any
        ''' other item gives Nothing.
        ''' </summary>
        Public Function GetValue(ByVal item As Object) As Object Implements IItemValueProvider.GetValue
            If TypeOf item Is IInflationTableName Then
                Return DirectCast(item, IInflationTableName).Value
            ElseIf TypeOf item Is String Then
                Return DirectCast(item, String)
            End If
        End Function

#End Region

    End Class

End Namespace
