Imports System.Runtime.InteropServices
Imports System.Runtime.CompilerServices
Imports System.Text
Imports System.Reflection

Namespace Com

''' <summary>
''' Tracks COM objects in one process-wide map keyed by the object itself. Each entry holds a
''' ComReference whose ownership list runs from the creating method to the current owner.
''' </summary>
Public Class ComObjects

    ''' <summary>
    ''' Entries stay until Release, or an AssignOwnership with no assignee, removes them;
    ''' ReleaseBlind never touches this map.
    ''' </summary>
    Private Shared sObjectMap As Hashtable = New Hashtable

    '''<exclude />
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Registers a reference to a COM object.
    ''' </summary>
    ''' <param name="o">The COM object.</param>
    ''' <param name="name">The 'variable name' of the object (used for diagnostic purposes).</param>
    ''' <remarks>This method is expected to be called from within 'COM object accessor' methods.</remarks>
    <MethodImpl(MethodImplOptions.NoInlining)> _
    Public Shared Sub Register(ByVal o As Object, ByVal name As String)
        ' Nothing is ignored and gets no entry.
        If o Is Nothing Then
            Return
        End If

        ' The method that called Register becomes the creator and the first owner.
        Dim creator As MethodBase = Runtime.GetCallingMethod()
        ' Registering the same object again keeps the existing entry, so the first name and
        ' creator stay and the later name is dropped.
        If Not sObjectMap.ContainsKey(o) Then
            Dim reference As ComReference = New ComReference(name, creator)
            sObjectMap.Add(o, reference)
        Else
            Dim reference As ComReference
            reference = sObjectMap(o)
        End If
    End Sub

    ''' <summary>
    ''' Determines if a COM object has been registered and managed
    ''' by the <see cref="ComObjects"></see> class.
    ''' </summary>
    ''' <param name="o">The COM object.</param>
    ''' <returns>Returns true if the object is registered.</returns>
    ''' <remarks>There are intrinsic cases where a method can unexpectedly return an existing
    ''' unregistered COM object; in this case, one would want to know if it is already registered
    ''' before releasing it.</remarks>
    <MethodImpl(MethodImplOptions.NoInlining)> _
    Public Shared Function IsRegistered(ByVal o As Object) As Boolean
        If o Is Nothing Then
            Return False
        End If

        Return sObjectMap.ContainsKey(o)
    End Function

    ''' <summary>
    ''' Determines if the given object has current ownership of the
    ''' registered COM object.
    ''' </summary>
    ''' <param name="o">The COM object.</param>
    ''' <returns>Returns true if the claimant has current ownership.</returns>
    ''' <remarks>This is often called by accessor methods of the calling class to
    ''' determine if ownership of the containing type is valid.</remarks>
    <MethodImpl(MethodImplOptions.NoInlining)> _
    Public Shared Function HasOwnership(ByVal o As Object) As Boolean
        If o Is Nothing Then
            Return False
        End If

        ' An unregistered object has no owner, so the answer is False rather than an error.
        If Not sObjectMap.ContainsKey(o) Then
            Return False
        End If

        Dim reference As ComReference
        reference = sObjectMap(o)
        If reference Is Nothing Then
            Return False
        End If

        ' The calling method is the claimant. It is matched by reference against the latest owner
        ' only, so a method that owned the object earlier gets False.
        Dim callingMethod As MethodBase = Runtime.GetCallingMethod()
        Return reference.HasCurrentOwnership(callingMethod)
    End Function

    '''<exclude />
    <MethodImpl(MethodImplOptions.NoInlining)> _
    Public Shared Function HasOwnership(ByVal o As Object, ByVal claimant As Object) As Boolean
        If o Is Nothing Then
            Return False
        End If

        If Not sObjectMap.ContainsKey(o) Then
            Return False
        End If

        Dim reference As ComReference
        reference = sObjectMap(o)
        If reference Is Nothing Then
            Return False
        End If

        ' The claimant must be the very instance given to AssignOwnership, since owners are
        ' compared with Is.
        Return reference.HasCurrentOwnership(claimant)
    End Function

    ''' <summary>
    ''' Assigns the <see cref="Creator"></see> as the COM object's owner.
    ''' </summary>
    ''' <param name="o">The COM object.</param>
    ''' <param name="assignee">The object that now has ownership of the COM object.</param>
    ''' <remarks>This is primarily used for methods that return COM objects,
    ''' that are not explicitly instantiated/initialized using the New keyword
    ''' of the caller or containing class. Often, there are other COM objects
    ''' that can return these objects.</remarks>
    <MethodImpl(MethodImplOptions.NoInlining)> _
    Public Shared Sub AssignOwnership(ByVal o As Object, ByVal assignee As Object)
        ' No owner is passed, so only a calling method that is the current owner can hand the
        ' object on.
        AssignOwnership(o, assignee, Nothing, Runtime.GetCallingMethod())
    End Sub

    ''' <summary>
    ''' Assigns a new owner of the COM object.
    ''' </summary>
    ''' <param name="o">The COM object.</param>
    ''' <param name="assignee">The object that now has ownership of the COM object.</param>
    ''' <param name="owner">The object that originally owned the COM object.</param>
    ''' <remarks>This overload is called when the original owner must also be the current owner, in order for
    ''' the process of assigning ownership to be valid.</remarks>
    <MethodImpl(MethodImplOptions.NoInlining)> _
    Public Shared Sub AssignOwnership(ByVal o As Object, ByVal assignee As Object, ByVal owner As Object)
        AssignOwnership(o, assignee, owner, Runtime.GetCallingMethod())
    End Sub

    '''<exclude />
    <MethodImpl(MethodImplOptions.NoInlining)> _
    Private Shared Sub AssignOwnership(ByVal o As Object, ByVal assignee As Object, ByVal owner As Object, ByVal callingMethod As MethodBase)
        If o Is Nothing Then
            Return
        End If

        ' Unregistered objects are left alone; assigning ownership never registers them.
        If Not sObjectMap.ContainsKey(o) Then
            Return
        End If

        Dim reference As ComReference
        reference = sObjectMap(o)
        ' When neither the calling method nor the given owner is the current owner, the method
        ' returns with the entry unchanged.
        If Not reference.HasCurrentOwnership(callingMethod) Then
            If Not reference.HasCurrentOwnership(owner) Then
                If Not reference.HasPriorOwnership(callingMethod) Then
                    reference.HasPriorOwnership(owner)
                End If
                Return
            End If
        End If

        ' A Nothing assignee removes the entry, leaving the object unregistered but not released.
        If Not assignee Is Nothing Then
            reference.AssignOwnership(assignee)
        Else
            sObjectMap.Remove(o)
        End If
    End Sub

    ''' <summary>
    ''' Releases the COM object from management.
    ''' </summary>
    ''' <param name="o">The COM object.</param>
    <MethodImpl(MethodImplOptions.NoInlining)> _
    Public Shared Sub Release(ByVal o As Object)
        Release(o, Nothing, Runtime.GetCallingMethod())
    End Sub

    ''' <summary>
    ''' Overload that releases a COM object, when the <see cref="Creator"></see> is not the <see cref="Owner"></see>.
    ''' </summary>
    ''' <param name="o">The COM object.</param>
    ''' <param name="owner">The object that originally owned the COM object.</param>
    <MethodImpl(MethodImplOptions.NoInlining)> _
    Public Shared Sub Release(ByVal o As Object, ByVal owner As Object)
        Release(o, owner, Runtime.GetCallingMethod())
    End Sub

    ''' <summary>
    ''' Keep NoInlining on every method here that resolves its caller. An inlined method has no
    ''' stack frame of its own, so a caller lookup made inside it would find the wrong method.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)> _
    Private Shared Sub Release(ByVal o As Object, ByVal owner As Object, ByVal callingMethod As MethodBase)
        If o Is Nothing Then
            Return
        End If

        Try
            ' The ownership checks below do not prevent removal; the entry is removed whichever
            ' method calls.
            If sObjectMap.ContainsKey(o) Then
                Dim reference As ComReference
                reference = sObjectMap(o)

                If Not reference.HasCurrentOwnership(callingMethod) Then
                    If Not reference.HasCurrentOwnership(owner) Then
                        If Not reference.HasPriorOwnership(callingMethod) Then
                            reference.HasPriorOwnership(owner)
                        End If
                    End If
                End If

                sObjectMap.Remove(o)
            End If
        Finally
            ' This sits in Finally so the COM reference is released for unregistered objects too,
            ' and when the map access throws. ReleaseComObject throws ArgumentException when o is
            ' not a COM object.
            Marshal.ReleaseComObject(o)
        End Try
    End Sub

    ''' <summary>
    ''' Releases a COM object that has not been registered.
    ''' </summary>
    ''' <param name="o">The COM object.</param>
    ''' <remarks>This is typically called for COM object tht have never been registered
    ''' due to ownership being assigned to a host COM object, or in certain circumstances
    ''' where the COM object does/did not implement interfaces that can be used to access its members
    ''' without calling into the <see cref="Registry"></see>.</remarks>
    <MethodImpl(MethodImplOptions.NoInlining)> _
    Public Shared Sub ReleaseBlind(ByVal o As Object)
        If o Is Nothing Then
            Return
        End If

        ' There is no map lookup, so if o was registered its entry remains after this release.
        Marshal.ReleaseComObject(o)
    End Sub
End Class

''' <summary>
''' In the ownership list, index 0 is the creating method and the last item is the current owner.
''' Items are only ever added.
''' </summary>
Friend Class ComReference
    Private mTimestamp As Date
    Private mOwnershipList As ArrayList = New ArrayList
    Private mName As String

    ''' <summary>
    ''' Builds "Assembly.Type", or "Assembly.Type.Method" for a method. For method Open on type Book
    ''' in assembly Lib that is "Lib.Book.Open". Nothing yields Nothing.
    ''' </summary>
    Public Shared Function GetLocation(ByVal owner As Object) As String
        Dim method As MethodBase
        Dim ownerType As Type
        If TypeOf owner Is MethodBase Then
            method = owner
            ownerType = method.DeclaringType
        ElseIf TypeOf owner Is Type Then
            ' A Type owner gives no method part.
            ownerType = owner
        ElseIf Not owner Is Nothing Then
            ownerType = owner.GetType
        End If

        If Not ownerType Is Nothing Then
            Dim location As String
            location = ownerType.Assembly.GetName.Name & "." & ownerType.Name

            If Not method Is Nothing Then
                location &= "." & method.Name
            End If

            Return location
        End If
    End Function

    Private Shared Function HasMembership(ByVal claimant As Object, ByVal owner As Object) As Boolean
        ' Membership is identity only; any other pair, including two equal but distinct objects,
        ' returns False.
        If claimant Is owner Then
            Return True
        End If
    End Function

    Public Sub New(ByVal name As String, ByVal creator As MethodBase)
        ' An empty name is also rejected with ArgumentNullException.
        If name Is Nothing OrElse name.Length = 0 Then
            Throw New ArgumentNullException("name")
        End If
        If creator Is Nothing Then
            Throw New ArgumentNullException("creator")
        End If

        mTimestamp = Date.Now
        mName = name
        ' The list starts with a non-null creator and assignees are never Nothing, so Owner and
        ' Creator are never Nothing after construction.
        mOwnershipList.Add(creator)
    End Sub

    Public ReadOnly Property Name() As String
        Get
            Return mName
        End Get
    End Property

    Public ReadOnly Property Owner() As Object
        Get
            If mOwnershipList.Count > 0 Then
                Return mOwnershipList.Item(mOwnershipList.Count - 1)
            End If
        End Get
    End Property

    Public ReadOnly Property Creator() As MethodBase
        Get
            If mOwnershipList.Count > 0 Then
                Return mOwnershipList.Item(0)
            End If
        End Get
    End Property

    <MethodImplAttribute(MethodImplOptions.NoInlining)> _
    Public Sub AssignOwnership(ByVal assignee As Object)
        If assignee Is Nothing Then
            Throw New ArgumentNullException("assignee")
        End If

        ' Only a repeat of the current owner is skipped. An earlier owner can be appended again,
        ' so A, B followed by A gives A, B, A.
        If Not assignee Is Owner Then
            mOwnershipList.Add(assignee)
        End If
    End Sub

    <MethodImplAttribute(MethodImplOptions.NoInlining)> _
    Public Function HasCurrentOwnership(ByVal claimant As Object) As Boolean
        Return HasMembership(claimant, Owner)
    End Function

    <MethodImplAttribute(MethodImplOptions.NoInlining)> _
    Public Function HasPriorOwnership(ByVal claimant As Object) As Boolean
        ' Scans the whole list, so the current owner counts as a prior owner too.
        For Each listedOwner As Object In mOwnershipList
            If HasMembership(claimant, listedOwner) Then
                Return True
            End If
        Next
    End Function

    <MethodImplAttribute(MethodImplOptions.NoInlining)> _
    Public Function GetOwnershipTrace() As String
        Dim builder As StringBuilder = New StringBuilder
        builder.Append("Ownership Trace:")
        Dim i As Integer
        ' Newest owner first: a list of creator M then instance X prints X's location above M's.
        For i = mOwnershipList.Count - 1 To 0 Step -1
            Dim location As String
            location = GetLocation(mOwnershipList(i))
            builder.Append(vbLf & "   by " & location)
        Next

        Return builder.ToString()
    End Function
End Class

End Namespace
