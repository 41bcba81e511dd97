' Keeps two registries: named commands mapped to CommandEvent objects, and groups of CommandButton
' definitions keyed by group id. A caller registers a handler with RegisterAction, and Run later
' looks it up through Find, wraps the arguments in a fresh CommandEventArgs and invokes the
' handler. Run returns False when the name is unregistered, the handler is Nothing, the handler
' sets Cancel, or the handler throws UserCanceledException. Button groups are stored once by
' AddButtons and read back through GetButtons or GetButton.
Option Strict On
Option Explicit On

Imports System
Imports Aceit.Licenser

Namespace Macros
    ''' <summary>
    ''' Maintains a map the command names and event handlers that
    ''' are activated when the command is executed.
    ''' </summary>
    Public Class CommandEventManager

        ''' <summary>
        ''' Command names match ignoring case under the current culture, so "Save" and "SAVE" name
        ''' the same command.
        ''' </summary>
        Private mCommandMap As Hashtable = _
            New Hashtable(System.StringComparer.CurrentCultureIgnoreCase)

        ''' <summary>
        ''' Uses the default string comparer, so group ids are case-sensitive, unlike command names.
        ''' </summary>
        Private mCommandButtons As Generic.Dictionary(Of String, CommandButton()) = _
            New Generic.Dictionary(Of String, CommandButton())

        ''' <summary>
        ''' Registers an event handler for the named command.
        ''' </summary>
        Public Function RegisterAction(ByVal name As String, ByVal handler As CommandEventHandler) As CommandEvent
            If name Is Nothing OrElse name.Length = 0 Then
                Throw New System.ArgumentException("name must be specified")
            End If

            Dim commandEvent As CommandEvent = _
                New CommandEvent(name, handler)
            ' Indexer assignment overwrites an existing entry, so registering a name twice
            ' replaces the earlier handler instead of failing.
            mCommandMap(name) = commandEvent

            Return commandEvent
        End Function

        ''' <summary>
        ''' Removes a registered action.
        ''' </summary>
        Public Sub UnregisterAction(ByVal name As String)
            If name Is Nothing OrElse name.Length = 0 Then
                Throw New System.ArgumentException("name must be specified")
            End If

            ' Removing a name that was never registered does nothing.
            If mCommandMap.ContainsKey(name) Then mCommandMap.Remove(name)
        End Sub

        ''' <summary>
        ''' Returns the event handler for the object.
        ''' </summary>
        Public Function Find(ByVal name As String) As CommandEvent
            If name Is Nothing OrElse name.Length = 0 Then
                Throw New System.ArgumentException("name must be specified")
            Else
                Dim value As CommandEvent = Nothing
                ' An unregistered name yields Nothing, which Run treats as a failed command.
                If mCommandMap.ContainsKey(name) Then value = CType(mCommandMap(name), CommandEvent)
                Return value
            End If
        End Function

        ''' <summary>
        ''' Runs the given command.
        ''' </summary>
        ''' <returns>True if the command was not canceled.</returns>
        Public Function Run(ByVal name As String, ByVal arguments() As Object) As Boolean
            ' Find throws ArgumentException for a null or empty name, so Run raises that rather
            ' than returning False.
            Dim commandEvent As CommandEvent = Find(name)
            If commandEvent IsNot Nothing Then
                Dim handler As CommandEventHandler = commandEvent.Handler
                If handler IsNot Nothing Then
                    Try
                        Dim args As CommandEventArgs = _
                            New CommandEventArgs(arguments)
                        handler.Invoke(commandEvent, args)
                        ' Only UserCanceledException is turned into False; any other exception
                        ' from the handler reaches the caller of Run.
                        Return Not args.Cancel
                    Catch exUser As UserCanceledException
                        Return False
                    End Try
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End Function

        Public Sub AddButtons(ByVal groupId As String, ByVal ParamArray definitions() As CommandButton)
            ' Dictionary.Add throws if the group id already exists, so each group can be defined
            ' only once; calling with no buttons stores an empty array.
            mCommandButtons.Add(groupId, definitions)
        End Sub

        Public Function GetButtons(ByVal groupId As String) As CommandButton()
            If mCommandButtons.ContainsKey(groupId) Then
                Return mCommandButtons(groupId)
            Else
                ' Unknown groups give an empty array, so callers can loop without a null check.
                Return New CommandButton() {}
            End If
        End Function

        Public Function GetButton(ByVal groupId As String) As CommandButton
            Return GetButton(groupId, 0)
        End Function

        Public Function GetButton(ByVal groupId As String, ByVal index As Integer) As CommandButton
            Dim definitions() As CommandButton
            ' Unlike GetButtons, the indexer throws KeyNotFoundException for an unknown group id.
            definitions = mCommandButtons(groupId)

            ' An index outside the array returns Nothing; with two buttons, index 2 or -1 both
            ' give Nothing.
            If index >= 0 AndAlso definitions IsNot Nothing AndAlso _
                    index < definitions.Length Then
                Return definitions(index)
            Else
                Return Nothing
            End If
        End Function

    End Class

End Namespace
