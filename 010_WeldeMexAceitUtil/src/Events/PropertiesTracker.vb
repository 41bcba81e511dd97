' Records, for each calling method, the value a field held before its first change. An owner can
' then tell whether any tracked value still differs from where it started, and a modified event is
' raised on each change. The typed SetValue overloads compare the values, record or drop the
' original, assign through ByRef and invoke the delegate given at construction. The IComparable
' overload only records, and leaves assignment and FireModifiedEvent to its caller. Disable and
' Enable switch tracking off and on, Reset forgets all originals, and Dispose also drops the owner
' and the delegate.
Imports System.Reflection
Namespace Events
Public Class PropertiesTracker
    Implements IDisposable

    ''' <summary>
    ''' The owner is the sender of every event and is asked for IsModified when a value reverts. A
    ''' Nothing delegate means no events are raised, and a Nothing owner makes the typed SetValue
    ''' calls return False.
    ''' </summary>
    Sub New(ByVal owner As Events.IModificationSemantics, ByVal modifiedEvent As Events.ModifiedEventDelegate)
        MyBase.New()
        mOwner = owner
        mModifiedEvent = modifiedEvent
    End Sub

#Region " Private Members "
    Private mOwner As Events.IModificationSemantics
    Private mModifiedEvent As Events.ModifiedEventDelegate
    ''' <summary>
    ''' Maps the MethodBase key of a caller to the value held before its first tracked change. An
    ''' entry lives only while the value differs from that original, so a Count above zero means
    ''' something is still modified.
    ''' </summary>
    Private mModifiedProperties As New Hashtable

#End Region

    ''' <summary>
    ''' Example: a field at "A" set to "B" stores "A" under the caller's key. Setting "C" keeps the
    ''' entry because "C" differs from "A". Setting "A" again matches the stored original and drops
    ''' the entry. Returns False when the value is unchanged or there is no owner, and True
    ''' otherwise.
    ''' </summary>
    Public Function SetValue(ByRef currentValue As String, ByVal newValue As String) As Boolean
        If mOwner Is Nothing OrElse Compare(newValue, currentValue) = 0 Then Return False

        If Not mIsDisabled Then
            ' The MethodBase returned here is both the dictionary key and the method named in the
            ' event args, so all changes made from one caller share one entry.
            Dim modifiedMethod As MethodBase = Runtime.GetCallingMethod()
            Dim isReverted As Boolean = False

            ' Only the first change records an original; later changes keep it so that a return to
            ' the starting value can still be detected.
            If Not mModifiedProperties.ContainsKey(modifiedMethod) Then
                mModifiedProperties.Add(modifiedMethod, currentValue)
            Else
                Dim priorValue As IComparable = mModifiedProperties(modifiedMethod)
                If Compare(newValue, priorValue) = 0 Then
                    mModifiedProperties.Remove(modifiedMethod)
                    ' The owner is asked after the entry is removed, so its answer already
                    ' reflects this revert; isReverted is True only when the owner reports nothing
                    ' modified.
                    isReverted = Not mOwner.IsModified
                End If
            End If

            ' Assigned before the event so that handlers read the new value.
            currentValue = newValue
            If mModifiedEvent IsNot Nothing Then mModifiedEvent.Invoke(mOwner, New ModifiedEventArgs(modifiedMethod, isReverted))
        Else
            ' While disabled the value is still assigned, but no original is recorded and no event
            ' is raised, so HasModifiedValues ignores these changes.
            currentValue = newValue
        End If

        Return True
    End Function
    Public Function SetValue(ByRef currentValue As DateTime, ByVal newValue As DateTime) As Boolean
        If mOwner Is Nothing OrElse Compare(newValue, currentValue) = 0 Then Return False

        If Not mIsDisabled Then
            Dim modifiedMethod As MethodBase = Runtime.GetCallingMethod()
            Dim isReverted As Boolean = False

            If Not mModifiedProperties.ContainsKey(modifiedMethod) Then
                mModifiedProperties.Add(modifiedMethod, currentValue)
            Else
                Dim priorValue As IComparable = mModifiedProperties(modifiedMethod)
                If Compare(newValue, priorValue) = 0 Then
                    mModifiedProperties.Remove(modifiedMethod)
                    isReverted = Not mOwner.IsModified
                End If
            End If

            currentValue = newValue
            If mModifiedEvent IsNot Nothing Then mModifiedEvent.Invoke(mOwner, New ModifiedEventArgs(modifiedMethod, isReverted))
        Else
            currentValue = newValue
        End If

        Return True
    End Function
    Public Function SetValue(ByRef currentValue As Double, ByVal newValue As Double) As Boolean
        If mOwner Is Nothing OrElse Compare(newValue, currentValue) = 0 Then Return False

        If Not mIsDisabled Then
            Dim modifiedMethod As MethodBase = Runtime.GetCallingMethod()
            Dim isReverted As Boolean = False

            If Not mModifiedProperties.ContainsKey(modifiedMethod) Then
                mModifiedProperties.Add(modifiedMethod, currentValue)
            Else
                Dim priorValue As IComparable = mModifiedProperties(modifiedMethod)
                If Compare(newValue, priorValue) = 0 Then
                    mModifiedProperties.Remove(modifiedMethod)
                    isReverted = Not mOwner.IsModified
                End If
            End If

            currentValue = newValue
            If mModifiedEvent IsNot Nothing Then mModifiedEvent.Invoke(mOwner, New ModifiedEventArgs(modifiedMethod, isReverted))
        Else
            currentValue = newValue
        End If

        Return True
    End Function
    Public Function SetValue(ByRef currentValue As Short, ByVal newValue As Short) As Boolean
        If mOwner Is Nothing OrElse Compare(newValue, currentValue) = 0 Then Return False

        If Not mIsDisabled Then
            Dim modifiedMethod As MethodBase = Runtime.GetCallingMethod()
            Dim isReverted As Boolean = False

            If Not mModifiedProperties.ContainsKey(modifiedMethod) Then
                mModifiedProperties.Add(modifiedMethod, currentValue)
            Else
                Dim priorValue As IComparable = mModifiedProperties(modifiedMethod)
                If Compare(newValue, priorValue) = 0 Then
                    mModifiedProperties.Remove(modifiedMethod)
                    isReverted = Not mOwner.IsModified
                End If
            End If

            currentValue = newValue
            If mModifiedEvent IsNot Nothing Then mModifiedEvent.Invoke(mOwner, New ModifiedEventArgs(modifiedMethod, isReverted))
        Else
            currentValue = newValue
        End If

        Return True
    End Function
    Public Function SetValue(ByRef currentValue As Integer, ByVal newValue As Integer) As Boolean
        If mOwner Is Nothing OrElse Compare(newValue, currentValue) = 0 Then Return False

        If Not mIsDisabled Then
            Dim modifiedMethod As MethodBase = Runtime.GetCallingMethod()
            Dim isReverted As Boolean = False

            If Not mModifiedProperties.ContainsKey(modifiedMethod) Then
                mModifiedProperties.Add(modifiedMethod, currentValue)
            Else
                Dim priorValue As IComparable = mModifiedProperties(modifiedMethod)
                If Compare(newValue, priorValue) = 0 Then
                    mModifiedProperties.Remove(modifiedMethod)
                    isReverted = Not mOwner.IsModified
                End If
            End If

            currentValue = newValue
            If mModifiedEvent IsNot Nothing Then mModifiedEvent.Invoke(mOwner, New ModifiedEventArgs(modifiedMethod, isReverted))
        Else
            currentValue = newValue
        End If

        Return True
    End Function
    ''' <summary>
    ''' Unlike the other typed overloads, the disabled check comes first: while disabled, the value
    ''' is assigned and True is returned even when it is unchanged or there is no owner.
    ''' </summary>
    Public Function SetValue(ByRef currentValue As Boolean, ByVal newValue As Boolean) As Boolean
        If mIsDisabled Then
            currentValue = newValue
            Return True
        End If

        If mOwner Is Nothing OrElse Compare(newValue, currentValue) = 0 Then Return False

        Dim modifiedMethod As MethodBase = Runtime.GetCallingMethod()
        Dim isReverted As Boolean = False

        If Not mModifiedProperties.ContainsKey(modifiedMethod) Then
            mModifiedProperties.Add(modifiedMethod, currentValue)
        Else
            Dim priorValue As IComparable = mModifiedProperties(modifiedMethod)
            If Compare(newValue, priorValue) = 0 Then
                mModifiedProperties.Remove(modifiedMethod)
                isReverted = Not mOwner.IsModified
            End If
        End If

        currentValue = newValue
        If mModifiedEvent IsNot Nothing Then mModifiedEvent.Invoke(mOwner, New ModifiedEventArgs(modifiedMethod, isReverted))

        Return True
    End Function
    Public Function SetValue(ByRef currentValue As TriState, ByVal newValue As TriState) As Boolean
        If mOwner Is Nothing OrElse Compare(newValue, currentValue) = 0 Then Return False

        If Not mIsDisabled Then
            Dim modifiedMethod As MethodBase = Runtime.GetCallingMethod()
            Dim isReverted As Boolean = False

            If Not mModifiedProperties.ContainsKey(modifiedMethod) Then
                mModifiedProperties.Add(modifiedMethod, currentValue)
            Else
                Dim priorValue As IComparable = mModifiedProperties(modifiedMethod)
                If Compare(newValue, priorValue) = 0 Then
                    mModifiedProperties.Remove(modifiedMethod)
                    isReverted = Not mOwner.IsModified
                End If
            End If

            currentValue = newValue
            If mModifiedEvent IsNot Nothing Then mModifiedEvent.Invoke(mOwner, New ModifiedEventArgs(modifiedMethod, isReverted))
        Else
            currentValue = newValue
        End If

        Return True
    End Function

    ''' <summary>
    ''' Records or clears the original like the typed overloads, but assigns nothing, raises no
    ''' event and ignores Disable. A caller that wants the event assigns the value itself and then
    ''' calls FireModifiedEvent with isReverted, which stays as passed in unless a revert clears the
    ''' entry. Example: prior 5 and new 7 store 5, and a later call with new 5 removes it.
    ''' </summary>
    Public Function SetValue(ByVal priorValue As IComparable, ByVal newValue As IComparable, ByRef isReverted As Boolean) As Boolean
        If mOwner Is Nothing OrElse Compare(newValue, priorValue) = 0 Then Return False

        Dim modifiedMethod As MethodBase = Runtime.GetCallingMethod()

        If Not mModifiedProperties.ContainsKey(modifiedMethod) Then
            mModifiedProperties.Add(modifiedMethod, priorValue)
        Else
            Dim modifiedPriorValue As IComparable = mModifiedProperties(modifiedMethod)
            If Compare(newValue, modifiedPriorValue) = 0 Then
                mModifiedProperties.Remove(modifiedMethod)
                isReverted = Not mOwner.IsModified
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' The method in the args comes from this call's own caller, not from an earlier SetValue call.
    ''' </summary>
    Public Sub FireModifiedEvent(ByVal isReverted As Boolean)
        Dim modifiedMethod As MethodBase = Runtime.GetCallingMethod()
        If mModifiedEvent IsNot Nothing Then mModifiedEvent.Invoke(mOwner, New ModifiedEventArgs(modifiedMethod, isReverted))
    End Sub

#Region " Attribute Property Handling Code "
    ''' <summary>
    ''' After clearing, the next change records the value at that moment as its original, so reverts
    ''' are measured from there.
    ''' </summary>
    Public Sub Reset()
        mModifiedProperties.Clear()
    End Sub

    Public ReadOnly Property HasModifiedValues() As Boolean
        Get
            Return mModifiedProperties.Count > 0
        End Get
    End Property

    Private mIsDisabled As Boolean
    Public Sub Enable()
        mIsDisabled = False
    End Sub
    Public Sub Disable()
        mIsDisabled = True
    End Sub
#End Region

#Region " IDisposable Implementation "

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
    End Sub
    ''' <summary>
    ''' After the disposing path, mOwner is Nothing, so typed SetValue calls return False without
    ''' assigning, except the Boolean overload while disabled.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            Reset()

            ' Let go of event subscribers.
            mModifiedEvent = Nothing

            mOwner = Nothing
        End If
    End Sub

#End Region

#Region " Compare Variants "
    ''' <summary>
    ''' Nothing sorts below any value, and two Nothings are equal. Values of different runtime types
    ''' are compared by their ToString text; for example, Integer 5 and Long 5 both give "5" and
    ''' compare equal.
    ''' </summary>
    Private Function Compare(ByVal value1 As IComparable, ByVal value2 As IComparable) As Integer
        If value1 Is Nothing AndAlso value2 Is Nothing Then
            Return 0
        ElseIf value2 Is Nothing Then
            Return 1
        ElseIf value1 Is Nothing Then
            Return -1
        Else
            If value1.GetType Is value2.GetType Then
                Return value1.CompareTo(value2)
            Else
                Return Compare(value1.ToString, value2.ToString)
            End If
        End If
    End Function
#End Region
End Class
End Namespace
