Option Strict On
Option Explicit On

Namespace Broadcasting
  ''' <summary>
  ''' The type of broadcast to invoke. Flags used to mask against mTypes; therefore, must have increasing power of 2 values.
  ''' </summary>
  <System.Runtime.InteropServices.ComVisible(True)> _
  <Flags()> _
  Public Enum BroadcastTypeFlags
    ''' <summary>
    ''' identifies the broadcast as a pulse to prevent the receipient from timing out.
    ''' </summary>
    Heartbeat = 1

    ''' <summary>
    ''' A simple string to be converted to a <see cref="WeldeMex.Aceit.Util.Broadcasting.BroadcastTypeFlags.Message">Message</see> insertion.
    ''' Corresponds to <see cref="WeldeMex.Aceit.Util.Broadcasting.MessageBroadcastArgs">MessageBroadcastArgs</see>.
    ''' </summary>
    Message = 2

    ''' <summary>
    ''' Corresponds to <see cref="WeldeMex.Aceit.Util.Broadcasting.ModifyBroadcastArgs">ModifyBroadcastArgs</see>.
    ''' </summary>
    Modify = 4

    ''' <summary>
    ''' Corresponds to <see cref="WeldeMex.Aceit.Util.Broadcasting.ProgressBroadcastArgs">ProgressBroadcastArgs</see>.
    ''' </summary>
    Progress = 8
  End Enum
End Namespace
