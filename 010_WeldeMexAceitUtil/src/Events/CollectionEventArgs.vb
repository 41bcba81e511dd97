' Carries the items affected by an Added or Removed collection event. Each constructor turns
' Nothing into an empty array. Items hands out a new ArrayList copy on each read, so one handler
' cannot change the list another handler gets.
Option Explicit On

Namespace Events
  ' ----------------------------- COLLECTIONEVENTARGS --------------------------
  '   Argument object for the ICollectionEvents (Added & Removed) events
  ' ----------------------------------------------------------------------------
  ' ----------------------------------------------------------------------------
  ' INPUTS:
  '       items = the item or items to include in the change event arg object
#Region "CollectionEventArgs Interface"
  Public Class CollectionEventArgs
    Inherits EventArgs

#Region "Private Member Variables"
    Private mItems As ICollection
#End Region
#Region "Constructors"
    Public Sub New(ByVal ParamArray items() As Object)
      If Not (items Is Nothing) Then mItems = items Else mItems = New Object(-1) {}
    End Sub
    ''' <summary>
    ''' Keeps the caller's collection itself, so later changes to that collection show up in Items.
    ''' </summary>
    Public Sub New(ByVal items As ICollection)
      If Not (items Is Nothing) Then mItems = items Else mItems = New Object(-1) {}
    End Sub
    ''' <summary>
    ''' Copies the sequence at construction, so later changes to the source do not show up.
    ''' </summary>
    Public Sub New(ByVal items As IEnumerable)
      If Not (items Is Nothing) Then
        Dim aList As New ArrayList
        mItems = aList
        For Each o As Object In items
          aList.Add(o)
        Next
      Else : mItems = New Object(-1) {}
      End If

    End Sub
#End Region
#Region "Public Properties"
    Public ReadOnly Property Items() As ICollection
      Get
        Return New ArrayList(mItems)
      End Get
    End Property
#End Region

  End Class ' CollectionEventArgs
#End Region
End Namespace
