Namespace Collections

    ''' <summary>
    ''' A stack that allows association of value(s) with items pushed onto the stack.
    ''' </summary>
    Public Class AssociativeStack : Inherits Stack

        ''' <summary>
        ''' Values are keyed by the pushed item using Hashtable equality. Pushing an equal key twice
        ''' shares one entry, and popping either copy removes it.
        ''' </summary>
        Private mAssociatedValues As New Hashtable

        ''' <summary>
        ''' Gets the current value associated with the item on the stack.
        ''' <see cref="Peek">Peek()</see> is called and the current value associated 
        ''' with the peeked key is returned.  If either the peeked key or the associated
        ''' value is <b>Nothing</b> or no items have been pushed onto the stack yet,
        ''' <b>Nothing</b> is returned.
        ''' </summary>
        ''' <value>The current value associated with the key item on the stack.</value>
        Public ReadOnly Property Value() As Object
            Get
                ' Index 0 gives the first of several values, or the single value.
                Return Me.Value(0)
            End Get
        End Property

        Public ReadOnly Property Value(ByVal index As Integer) As Object
            Get
                If Me.Count > 0 Then
                    ' MyBase.Peek is used so a PlaceHolder key still finds its values. An empty
                    ' stack returns Nothing.
                    Dim key As Object = MyBase.Peek
                    If Not key Is Nothing Then
                        Dim values As Object = mAssociatedValues(key)
                        ' Values pushed as an array are indexed. A single value is returned
                        ' whatever the index.
                        If TypeOf values Is System.Array Then
                            Dim valuesArray As System.Array = CType(values, System.Array)
                            If 0 <= index AndAlso index < valuesArray.Length Then
                                Return valuesArray.GetValue(index)
                            Else : Throw New ArgumentOutOfRangeException("index")
                            End If
                        Else : Return values
                        End If
                    End If
                End If
            End Get
        End Property

        ''' <summary>
        ''' Returns the object at the top of the stack without removing it.
        ''' </summary>
        ''' <returns>The object at the top of the stack.</returns>
        ''' <remarks>
        ''' Peek returns the object at the top of the stack without removing it. Peek does not modify the stack.
        ''' This method is similar to the <see cref="Pop">Pop</see> method, but Peek does not remove the object from the stack.
        ''' In C#, this method has the following signature: public abstract object Peek();
        ''' In Visual Basic, this method has the following signature: Public Overridable Function Peek() As Object
        ''' In Visual C++, this method has the following signature: public: virtual Object^ Peek();
        ''' </remarks>
        Public Overrides Function Peek() As Object
            Dim top As Object = MyBase.Peek
            ' A PlaceHolder reads back as Nothing, so a Nothing key pushed with values looks like
            ' Nothing to callers. An empty stack throws from Stack.Peek.
            If Not TypeOf top Is PlaceHolder Then
                Return top
            End If
        End Function

        ''' <summary>
        ''' Removes and returns the object at the top of the stack.
        ''' </summary>
        ''' <returns>The object removed from the top of the stack.</returns>
        ''' <exception cref="InvalidOperationException">The stack is empty.</exception>
        Public Overrides Function Pop() As Object
            Dim top As Object = MyBase.Pop
            ' The entry is removed before the PlaceHolder check, so a PlaceHolder's values go with
            ' it.
            If Not top Is Nothing Then mAssociatedValues.Remove(top)
            If Not TypeOf top Is PlaceHolder Then
                Return top
            End If
        End Function

        ''' <summary>
        ''' Removes objects from the top of the stack until the specified object is
        ''' located.
        ''' </summary>
        ''' <param name="key">The object being located.</param>
        ''' <returns>
        ''' The object(s) removed from the top of the stack or 
        ''' <b>Nothing</b> if the object was not located.
        ''' </returns>
        Public Function PopTo(ByVal key As Object) As Object()
            Dim keys() As Object = {}
            ' The comparison is by reference against Me.Peek, where a PlaceHolder reads as
            ' Nothing. The key itself stays on the stack. For example, with a, b, c pushed,
            ' PopTo(a) returns {c, b}.
            Do While MyBase.Count > 0 AndAlso Me.Peek IsNot key
                ReDim Preserve keys(keys.Length)
                keys(keys.Length - 1) = Me.Pop
            Loop
            ' When the key is already on top, or nothing was popped, this returns Nothing.
            If keys.Length > 0 Then Return keys
        End Function

        ''' <summary>
        ''' Removes objects from the top of the stack until one of the specified objects is
        ''' located.
        ''' </summary>
        ''' <param name="keys">The objects being located.</param>
        ''' <returns>
        ''' The object(s) removed from the top of the stack or 
        ''' <b>Nothing</b> if an object was not located.
        ''' </returns>
        Public Function PopTo(ByVal keys As ICollection) As Object()
            Dim results() As Object = {}
            ' The match is by reference. When no key is found, the whole stack is emptied.
            Do While MyBase.Count > 0 AndAlso Not HasObject(keys, Me.Peek)
                ReDim Preserve results(results.Length)
                results(results.Length - 1) = Me.Pop
            Loop
            If results.Length > 0 Then Return results
        End Function

        ''' <summary>
        ''' Inserts the object at the top of the stack. 
        ''' </summary>
        ''' <param name="key">The object to insert.</param>
        ''' <remarks>
        ''' Push inserts the object at the top of the stack, extending the stack by one entry.
        ''' In C#, this method has the following signature: public virtual void Push(object obj);
        ''' In Visual Basic, this method has the following signature: Public Overridable Sub Push(ByVal obj As Object)
        ''' In Visual C++, this method has the following signature: public: virtual void Push(Object^ obj);
        ''' </remarks>
        Public Overrides Sub Push(ByVal key As Object)
            ' No value is recorded, and a Nothing key stays Nothing with no table entry.
            MyBase.Push(key)
        End Sub

        ''' <summary>
        ''' Inserts the object at the top of the stack. 
        ''' </summary>
        ''' <param name="key">The object to insert.</param>
        ''' <param name="value">The value to associate with the key.</param>
        ''' <remarks>
        ''' Push inserts the object at the top of the stack, extending the stack by one entry.
        ''' In C#, this method has the following signature: public virtual void Push(object obj);
        ''' In Visual Basic, this method has the following signature: Public Overridable Sub Push(ByVal obj As Object)
        ''' In C++, this method has the following signature: public: virtual void Push(Object^ obj);
        ''' </remarks>
        Public Overloads Sub Push(ByVal key As Object, ByVal value As Object)
            ' Hashtable rejects Nothing keys, so a fresh PlaceHolder stands in. Each one is a
            ' distinct key.
            If key Is Nothing Then key = New PlaceHolder
            MyBase.Push(key)
            ' An existing entry for an equal key is overwritten.
            mAssociatedValues(key) = value
        End Sub

        ''' <summary>
        ''' Inserts the object at the top of the stack. 
        ''' </summary>
        ''' <param name="key">The object to insert.</param>
        ''' <param name="values">The values to associate with the key.</param>
        ''' <remarks>
        ''' Push inserts the object at the top of the stack, extending the stack by one entry.
        ''' In C#, this method has the following signature: public virtual void Push(object obj);
        ''' In Visual Basic, this method has the following signature: Public Overridable Sub Push(ByVal obj As Object)
        ''' In C++, this method has the following signature: public: virtual void Push(Object^ obj);
        ''' </remarks>
        Public Overloads Sub Push(ByVal key As Object, ByVal ParamArray values() As Object)
            ' The cast to Object selects the single-value overload and stores the whole array.
            ' Passing the array directly would bind back to this overload.
            Push(key, CType(values, Object))
        End Sub

        Private Function HasObject(ByVal collection As ICollection, ByVal o As Object) As Boolean
            ' A Nothing collection matches nothing.
            If Not collection Is Nothing Then
                For Each item As Object In collection
                    If o Is item Then Return True
                Next
            End If
        End Function

        ''' <summary>
        ''' Being private, only this class can create one, so caller keys never equal a PlaceHolder.
        ''' </summary>
        Private Class PlaceHolder : End Class

    End Class

End Namespace
