' An immutable pairing of a command name with its CommandEventHandler; only code in the same
' assembly can create one.
Namespace Macros
   Public Class CommandEvent

#Region "Constructors and finalizers"

      ''' <summary>
      ''' Both arguments are checked before any field is set, so an instance never holds a null name
      ''' or handler; an empty name is still accepted.
      ''' </summary>
      Friend Sub New(ByVal name As String, ByVal handler As CommandEventHandler)
         If name Is Nothing Then
            Throw New ArgumentNullException("name")
         End If
         If handler Is Nothing Then
            Throw New ArgumentNullException("handler")
         End If
         mName = name
         mHandler = handler
      End Sub

#End Region

#Region "Properties and methods"

      Public ReadOnly Property Name() As String
         Get
            Return mName
         End Get
      End Property

      Public ReadOnly Property Handler() As CommandEventHandler
         Get
            Return mHandler
         End Get
      End Property

#End Region

#Region "Supporting classes, functions and methods"

      Private mName As String
      Private mHandler As CommandEventHandler

#End Region

   End Class
End Namespace
