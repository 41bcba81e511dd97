Option Strict On
Option Explicit On

''' <summary>
''' Represents a class which uses a Microsoft Help API object such as a Form to access the help file.
''' </summary>
Public Interface IHelpConsumer
  ''' <summary>
  ''' Accesses the application Help button.
  ''' </summary>
  Function GetHelpButton() As System.Windows.Forms.Button
  ''' <summary>
  ''' The help topic keyword of this consumer.
  ''' </summary>
  ReadOnly Property HelpKeyword() As String
End Interface
