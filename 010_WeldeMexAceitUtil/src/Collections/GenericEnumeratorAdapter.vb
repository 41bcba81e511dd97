' Wraps a non-generic IEnumerator so it can be handed out as IEnumerator(Of T). MoveNext, Reset
' and Dispose go straight to the wrapped enumerator, and only Current is converted.
Imports System.Collections
Imports System.Collections.Generic

Namespace Collections

    Public Structure GenericEnumeratorAdapter(Of T)
        Implements IEnumerator(Of T)

        Private Inner As IEnumerator

        Public Sub New(ByVal Inner As IEnumerator)
            Me.Inner = Inner
        End Sub


        Public ReadOnly Property Current() As T Implements System.Collections.Generic.IEnumerator(Of T).Current
            Get
                Dim result As T

                ' An element that is not a T, including Nothing, is reported as the default of T
                ' instead of causing an invalid-cast exception.
                If TypeOf (Inner.Current) Is T Then
                    result = CType(Inner.Current, T)
                End If

                Return result
            End Get
        End Property

        Private ReadOnly Property IEnumerator_Current() As Object Implements System.Collections.IEnumerator.Current
            Get
                Return Inner.Current
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
            Return Inner.MoveNext
        End Function

        Public Sub Reset() Implements System.Collections.IEnumerator.Reset
            Inner.Reset()
        End Sub

        Public Sub Dispose() Implements System.IDisposable.Dispose
            ' Dispose is forwarded only when the wrapped enumerator supports it; otherwise nothing
            ' is released.
            If TypeOf (Inner) Is IDisposable Then
                CType(Inner, IDisposable).Dispose()
            End If
        End Sub

    End Structure

End Namespace
