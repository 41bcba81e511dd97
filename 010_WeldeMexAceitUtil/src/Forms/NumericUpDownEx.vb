' Extends NumericUpDown so that validation reads Value before the base validation runs.
Namespace Forms

    Public Class NumericUpDownEx
        Inherits NumericUpDown


        Protected Overrides Sub OnValidating(e As System.ComponentModel.CancelEventArgs)
            Dim value = Me.Value
            MyBase.OnValidating(e)
        End Sub

    End Class


End Namespace
