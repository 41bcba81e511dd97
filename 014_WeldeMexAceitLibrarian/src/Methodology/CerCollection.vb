' Holds CER items (CerBase) and builds such collections either from given items or from the
' libraries an ILibrariesProvider exposes. Each library-based constructor hands Library.GetItems a
' depth, an ancestor-search flag, a per-library getter chosen by the requested visibility, and a
' filter that admits methodology or base libraries. Every getter starts from a
' MethodologyLibrary's top-level Cers and walks down through CerGroup children. Flatten runs the
' same walks over a collection already built. Under Option Compare Text, the string equality in
' Find ignores case.
Option Compare Text
Imports System.Collections
Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports WeldeMex.Aceit.Util
Imports WeldeMex.Aceit.Util.Collections
Imports WeldeMex.Aceit.Util.Xml
Imports WeldeMex.Aceit.Util.Events

Namespace Methodology
    <Guid("CD4D9957-BDC3-45DE-9DBE-441B77AEFBF3")> _
    <ComVisible(True)> _
    Public Class CerCollection
        Inherits GenericCollection(Of CerBase)
        Implements ICerCollection

#Region "Enumeration Getter Methods"         ' Keyed to Library.GetItemCollectionDelegate 
        Public Sub New(ByVal items As IEnumerable)
            MyBase.New(items)
        End Sub
        ''' <summary>
        ''' Library filter handed to Library.GetItems: it admits MethodologyLibrary instances and
        ''' anything Library.IsBaseLibrary accepts.
        ''' </summary>
        Private Shared Function IsMethodologyLibrary(ByVal library As Library) As Boolean
            Return (TypeOf library Is MethodologyLibrary OrElse Library.IsBaseLibrary(library))
        End Function

        ''' <summary>
        ''' Maps a visibility to the matching per-library getter. Any value outside the four handled
        ''' cases yields Nothing, and that Nothing is passed straight on to Library.GetItems.
        ''' </summary>
        Private Shared Function GetAppropriateCerDelegate(ByVal cerVisibility As HierarchicalVisibilityEnum) As Library.GetItemCollectionDelegate
            Dim result As Library.GetItemCollectionDelegate
            Select Case cerVisibility
                Case HierarchicalVisibilityEnum.All
                    result = AddressOf GetAllCers
                Case HierarchicalVisibilityEnum.Leaves
                    result = AddressOf GetLeafCers
                Case HierarchicalVisibilityEnum.Branches
                    result = AddressOf GetBranchCers
                Case HierarchicalVisibilityEnum.Roots
                    result = AddressOf GetRootCers
                Case Else
                    result = Nothing
            End Select
            Return result
        End Function

        ''' <summary>
        ''' Returns the library's own top-level Cers collection rather than a copy. A library that
        ''' is not a MethodologyLibrary gives Nothing.
        ''' </summary>
        Private Shared Function GetRootCers(ByVal library As Library) As ICollection
            Dim result As ICollection
            If TypeOf library Is MethodologyLibrary Then
                result = DirectCast(library, MethodologyLibrary).Cers
            End If
            Return result
        End Function

        Private Shared Function GetAllCers(ByVal library As Library) As ICollection
            Dim result As ICollection
            If TypeOf library Is MethodologyLibrary Then
                result = GetAllCers(DirectCast(library, MethodologyLibrary).Cers, 0)
            End If
            Return result
        End Function

        ''' <summary>
        ''' Depth-first pre-order walk: each item comes just before its descendants. For roots A,
        ''' G1{B, G2{}}, G3{} the result is A, G1, B, G2, G3. atDepth is only passed down, and a
        ''' Nothing collection gives an empty list.
        ''' </summary>
        Private Shared Function GetAllCers(ByVal cers As ICollection, ByVal atDepth As Integer) As ICollection
            Dim result As New ArrayList
            If Not cers Is Nothing Then
                For Each cer As CerBase In cers
                    result.Add(cer)
                    If TypeOf cer Is CerGroup Then
                        With DirectCast(cer, CerGroup)
                            result.AddRange(GetAllCers(.Cers, atDepth + 1))
                        End With
                    End If
                Next
            End If
            Return result
        End Function

        ''' <summary>
        ''' Nothing when the library is not a MethodologyLibrary; otherwise the leaf walk starts at
        ''' depth 0.
        ''' </summary>
        Private Shared Function GetLeafCers(ByVal library As Library) As ICollection
            Dim result As ICollection
            If TypeOf library Is MethodologyLibrary Then
                result = GetLeafCers(DirectCast(library, MethodologyLibrary).Cers, 0)
            End If
            Return result
        End Function

        ''' <summary>
        ''' Leaves are Cer items plus groups with no children, and a non-empty group is replaced by
        ''' its own leaves. For roots A, G1{B, G2{}}, G3{} this gives A, B, G2, G3. A CerBase that
        ''' is neither Cer nor CerGroup is skipped.
        ''' </summary>
        Private Shared Function GetLeafCers(ByVal cers As ICollection, ByVal atDepth As Integer) As ICollection
            Dim result As New ArrayList
            If Not cers Is Nothing Then
                For Each cer As CerBase In cers
                    If TypeOf cer Is CerGroup Then
                        With DirectCast(cer, CerGroup)
                            If .Cers.Count > 0 Then
                                result.AddRange(GetLeafCers(.Cers, atDepth + 1))
                            Else
                                result.Add(cer)
                            End If
                        End With
                    ElseIf TypeOf cer Is Cer Then
                        result.Add(cer)
                    End If
                Next
            End If
            Return result
        End Function

        ''' <summary>
        ''' Nothing when the library is not a MethodologyLibrary; otherwise the branch walk starts
        ''' at depth 0.
        ''' </summary>
        Private Shared Function GetBranchCers(ByVal library As Library) As ICollection
            Dim result As ICollection
            If TypeOf library Is MethodologyLibrary Then
                result = GetBranchCers(DirectCast(library, MethodologyLibrary).Cers, 0)
            End If
            Return result
        End Function

        ''' <summary>
        ''' Every non-empty group is kept, at any depth, and its subtree is searched for more
        ''' groups. Non-group items and empty groups are kept only at depth 0. For roots A, G1{B,
        ''' G2{}}, G3{} the result is A, G1, G3: B and G2 are dropped because they sit at depth 1.
        ''' </summary>
        Private Shared Function GetBranchCers(ByVal cers As ICollection, ByVal atDepth As Integer) As ICollection
            Dim result As New ArrayList
            If Not cers Is Nothing Then
                For Each cer As CerBase In cers
                    If TypeOf cer Is CerGroup Then
                        With DirectCast(cer, CerGroup)
                            If .Cers.Count > 0 Then
                                result.Add(cer)
                                result.AddRange(GetBranchCers(.Cers, atDepth + 1))
                            ElseIf atDepth = 0 Then
                                ' It's an empty group and it is a root-level member
                                result.Add(cer)
                            End If
                        End With
                    Else
                        If atDepth = 0 Then
                            result.Add(cer)
                        End If
                    End If
                Next
            End If
            Return result
        End Function
#End Region

#Region "New"
        Public Sub New()
            MyBase.New()
        End Sub
        ''' <summary>
        ''' The shorter overloads fill in -1 for the depth and False for the ancestor search where
        ''' the caller gives none.
        ''' </summary>
        Public Sub New(ByVal librariesProvider As ILibrariesProvider, ByVal cerVisibility As HierarchicalVisibilityEnum)
            MyBase.New(Library.GetItems(librariesProvider, _
                -1, _
                False, _
                GetAppropriateCerDelegate(cerVisibility), _
                AddressOf IsMethodologyLibrary))
        End Sub
        Public Sub New(ByVal librariesProvider As ILibrariesProvider, ByVal searchAncestors As Boolean, _
                       ByVal cerVisibility As HierarchicalVisibilityEnum)
            MyBase.New(Library.GetItems(librariesProvider, _
                -1, _
                searchAncestors, _
                GetAppropriateCerDelegate(cerVisibility), _
                AddressOf IsMethodologyLibrary))
        End Sub
        Public Sub New(ByVal librariesProvider As ILibrariesProvider, ByVal toDepth As Integer, _
                       ByVal cerVisibility As HierarchicalVisibilityEnum)
            MyBase.New(Library.GetItems(librariesProvider, _
                toDepth, _
                False, _
                GetAppropriateCerDelegate(cerVisibility), _
                AddressOf IsMethodologyLibrary))
        End Sub
        Public Sub New(ByVal librariesProvider As ILibrariesProvider, ByVal toDepth As Integer, _
                       ByVal searchAncestors As Boolean, ByVal cerVisibility As HierarchicalVisibilityEnum)
            MyBase.New(Library.GetItems(librariesProvider, _
                toDepth, _
                searchAncestors, _
                GetAppropriateCerDelegate(cerVisibility), _
                AddressOf IsMethodologyLibrary))
        End Sub
#End Region

#Region "ICerCollection"
        Default Public Overloads Overrides ReadOnly Property Item(ByVal index As Integer) As CerBase
            Get
                Return MyBase.Item(index)
            End Get
        End Property
        ''' <summary>
        ''' Linear scan that returns the first item whose Description matches, ignoring case under
        ''' Option Compare Text. If nothing matches, the function falls through and returns Nothing.
        ''' </summary>
        Public Overloads Function Find(ByVal description As String) As CerBase
            For Each cer As CerBase In Me
                If cer.Description = description Then
                    Return cer
                End If
            Next
        End Function
        Public Overloads Overrides ReadOnly Property Count() As Integer Implements ICerCollection.Count
            Get
                Return MyBase.Count
            End Get
        End Property

        ''' <summary>
        ''' Roots returns this collection itself, not a copy. Any unhandled visibility returns an
        ''' empty array, not Nothing, so callers can always enumerate the result.
        ''' </summary>
        Public Function Flatten(ByVal visibility As HierarchicalVisibilityEnum) As ICollection
            Dim result As ICollection
            Select Case visibility
                Case HierarchicalVisibilityEnum.All
                    result = GetAllCers(Me, 0)
                Case HierarchicalVisibilityEnum.Leaves
                    result = GetLeafCers(Me, 0)
                Case HierarchicalVisibilityEnum.Branches
                    result = GetBranchCers(Me, 0)
                Case HierarchicalVisibilityEnum.Roots
                    result = Me
                Case Else
                    result = New Object() {}
            End Select
            Return result
        End Function
#End Region
    End Class
End Namespace
