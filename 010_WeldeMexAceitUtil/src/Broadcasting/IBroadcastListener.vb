#Region " Imports "

Imports System.Runtime.InteropServices

#End Region

Namespace Broadcasting
  ''' <summary>
  ''' OnBroadcastReceived has the same signature as BroadcastDelegate, so a listener's method can be
  ''' wrapped in that delegate.
  ''' </summary>
  <System.Runtime.InteropServices.Guid("47138B27-F306-410A-B165-8FED152784DE")> _
  <System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsDual)> _
  <System.Runtime.InteropServices.ComVisible(True)> _
  Public Interface IBroadcastListener

#Region " Methods "

    ''' <summary>
    ''' Handles the OnBroadcastReceived event of managed objects.
    ''' </summary>
    ''' <param name="Sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Sub OnBroadcastReceived(ByVal Sender As Object, ByVal e As BroadcastArgs)

#End Region

  End Interface
End Namespace
