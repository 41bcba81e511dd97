' Keeps an ordered ArrayList of SourceBase items behind ISourceCollection and ICollection, and is
' itself a broadcaster whose InstanceName can be prefixed by a parent's name. Option Compare Text
' makes the name comparison in Find case-insensitive. Apart from InstanceName, the members
' delegate directly to the inner list. Add, AddRange and Find are the members used outside the
' interface contract.
Option Compare Text

Imports System.Runtime.InteropServices
Imports WeldeMex.Aceit.Util.Broadcasting

<Guid("A913A009-C276-4BEF-8D8B-C00F16697F79"), ComVisible(True)> _
Public Class SourceCollection
    Inherits BroadcasterBase
    Implements ISourceCollection

    '**************************************************************************************************
    '* MEMBERS
    '**************************************************************************************************
    Private mParentInstanceName As String
    ''' <summary>
    ''' Untyped, so Item, Find and For Each over the collection cast each element to SourceBase;
    ''' anything else added through AddRange makes those casts throw InvalidCastException.
    ''' </summary>
    Private mInnerList As New ArrayList

    '**************************************************************************************************
    '* CONSTRUCTOR METHODS
    '**************************************************************************************************
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal parentInstanceName As String)
        MyBase.New()

        ' Kept only to build InstanceName; Nothing or an empty string means no prefix.
        mParentInstanceName = parentInstanceName
    End Sub

    '**************************************************************************************************
    '* PROPERTIES
    '**************************************************************************************************
    Public ReadOnly Property Item(ByVal index As Integer) As SourceBase _
        Implements ISourceCollection.Item
        Get
            ' An index outside 0 to Count minus 1 makes the ArrayList throw
            ' ArgumentOutOfRangeException.
            Return CType(mInnerList(index), SourceBase)
        End Get
    End Property

    Public ReadOnly Property Count() As Integer _
        Implements ISourceCollection.Count, System.Collections.ICollection.Count
        Get
            Return mInnerList.Count
        End Get
    End Property

    Protected Overrides ReadOnly Property InstanceName() As String
        Get
            ' For example, a parent name of "Packager" gives "Packager.SourceCollection", while
            ' Nothing or "" gives just the type name; a derived class's own name is used in its
            ' place.
            If Not mParentInstanceName Is Nothing AndAlso mParentInstanceName.Length > 0 Then
                Return String.Format("{0}.{1}", mParentInstanceName, TypeName(Me))
            Else
                Return TypeName(Me)
            End If
        End Get
    End Property

    '**************************************************************************************************
    '* PUBLIC METHODS
    '**************************************************************************************************
    Private ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
        Get
            ' Private, so it can only be reached through ICollection; a plain ArrayList created
            ' with New reports False.
            Return mInnerList.IsSynchronized
        End Get
    End Property

    Private ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
        Get
            ' Callers that need to lock the collection lock the inner list's SyncRoot, which is
            ' the same object the ArrayList itself exposes.
            Return mInnerList.SyncRoot
        End Get
    End Property

    Public Sub Add(ByVal source As SourceBase)
        ' Duplicates and Nothing are accepted without any check.
        mInnerList.Add(source)
    End Sub

    Public Sub AddRange(ByVal sources As ICollection)
        ' Appends the items in the collection's own enumeration order; a null argument makes
        ' ArrayList throw ArgumentNullException.
        mInnerList.AddRange(sources)
    End Sub

    Public Sub Remove(ByVal source As SourceBase) _
        Implements ISourceCollection.Remove
        ' Removes only the first item equal to the argument, and does nothing if there is no such
        ' item.
        mInnerList.Remove(source)
    End Sub

    Public Sub RemoveAt(ByVal index As Integer) _
        Implements ISourceCollection.RemoveAt
        mInnerList.RemoveAt(index)
    End Sub

    Public Sub Clear() _
        Implements ISourceCollection.Clear
        mInnerList.Clear()
    End Sub

    Public Function IndexOf(ByVal source As SourceBase) As Integer _
        Implements ISourceCollection.IndexOf
        ' Returns -1 when the source is not present.
        Return mInnerList.IndexOf(source)
    End Function

    Public Function Find(ByVal name As String) As SourceBase _
        Implements ISourceCollection.Find
        ' Scans in list order and returns the first match, so "Data" and "DATA" are treated as the
        ' same name. With no match the loop ends and the function returns Nothing.
        For Each source As SourceBase In mInnerList
            If source.Name = name Then
                Return source
            End If
        Next source
    End Function

    Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) _
                Implements System.Collections.ICollection.CopyTo
        ' Copies the items in list order starting at the given index of the target array; the
        ' ArrayList throws if the target is too small.
        mInnerList.CopyTo(array, index)
    End Sub

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        ' This is the ArrayList's own enumerator, so changing the collection while enumerating
        ' makes the next MoveNext throw InvalidOperationException.
        Return mInnerList.GetEnumerator
    End Function
End Class
