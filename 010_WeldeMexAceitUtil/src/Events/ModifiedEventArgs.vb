Option Explicit On

Imports System.Reflection

Namespace Events
  ' ------------------------- MODIFIEDEVENTARGS ----------------------------
  ' Argument object for the IModificationEvents.Modified event
  ' ------------------------------------------------------------------------
  ' ------------------------------------------------------------------------
  ' INPUTS:
  '       callingMethod = the method that is causing the modification
  '                       event to be raised

  ' ----------------------------- MODIFIEDEVENTARGS --------------------------
  Public Class ModifiedEventArgs
    Inherits EventArgs

#Region "Constructor"
    ''' <summary>
    ''' CallingMethod may be Nothing; AggregatesTracker raises events without one.
    ''' </summary>
    Public Sub New(ByVal callingMethod As MethodBase)
      Me.CallingMethod = callingMethod
    End Sub
    Public Sub New(ByVal callingMethod As MethodBase,
                   ByVal isReverted As Boolean)
      Me.CallingMethod = callingMethod
      Me.IsReverted = isReverted
    End Sub
#End Region
#Region "Public Member Variables"
    Public ReadOnly CallingMethod As MethodBase
    ''' <summary>
    ''' This is True when the change put the sender back to its unmodified state; AggregatesTracker
    ''' then drops the sender's pending entry.
    ''' </summary>
    Public ReadOnly IsReverted As Boolean
#End Region

  End Class
End Namespace
