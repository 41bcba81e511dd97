Option Explicit On 


Namespace Events
  ' ------------------------------ CANCELEVENTARGS ---------------------------
  ' Provides the "Cancel" field for the Adding, Removing, and Deleting events
  ' of ICollectionEvents and ICollectionSemanticsEvents interfaces
  ' --------------------------------------------------------------------------
  Public Class CancelEventArgs
    Inherits EventArgs

#Region "Constructor"
    Public Sub New(ByVal item As Object)
      Me.Item = item
    End Sub
#End Region
#Region "Public Member Variables"
    Public ReadOnly Item As Object
    ''' <summary>
    ''' This starts False; a handler sets it True to stop the add, remove or delete.
    ''' </summary>
    Public Cancel As Boolean
#End Region

  End Class

End Namespace
