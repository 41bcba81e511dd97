' Pairs a sender with its ModifiedEventArgs so ModifiedObjectBase can queue a Modified event and
' raise it later.
Option Explicit On 


Namespace Events

  Friend Class ModifiedEventInfo
#Region "Public Member Variables"
    Public Sender As Object
    Public e As ModifiedEventArgs
#End Region
#Region "Constructor"
    Public Sub New(ByVal sender As Object,
                   ByVal e As ModifiedEventArgs)
      Me.Sender = sender
      Me.e = e
    End Sub
#End Region
  End Class
End Namespace
