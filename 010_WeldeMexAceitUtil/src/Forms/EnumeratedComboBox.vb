' A drop-down-only combo box listing every value of the enum type E, with an optional leading
' entry for no choice. Its display text comes from a conversion delegate, and the selection is
' read and written as E through the shadowed Item.
Imports System.Windows.Forms

Namespace Forms

    Public Class EnumeratedComboBox(Of E)

        Inherits AssociativeComboBox


        ' Constructors
        Public Sub New(allowEmptySelection As Boolean)
            Me.New(allowEmptySelection, AddressOf [Enum].GetEnumText)
        End Sub

        Public Sub New(allowEmptySelection As Boolean, textDelegate As Strings.StringConversionDelegate)
            MyBase.New(textDelegate)

            'Init control
            Me.DropDownStyle = ComboBoxStyle.DropDownList
            Me.ItemHeight = 13

            'Populate data
            Dim values As New List(Of E)(System.Enum.GetValues(GetType(E)))
            If allowEmptySelection Then values.Insert(0, Nothing)
            Refill(values, False)
        End Sub

        ' Properties
        Public Shadows Property Item As E
            Get
                Dim result As E = Nothing
                ' With no selection the result stays E's default, which for an enum is its zero
                ' value.
                If MyBase.Item IsNot Nothing Then result = DirectCast(MyBase.Item, E)
                Return result
            End Get
            Set(value As E)
                MyBase.Item = value
            End Set
        End Property


    End Class

End Namespace
