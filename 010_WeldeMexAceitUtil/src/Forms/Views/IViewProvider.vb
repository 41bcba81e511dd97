Option Strict On
Option Explicit On

#Region " Imports "


#End Region

Namespace Forms.Views
  ''' <summary>
  ''' Represents a component capable of provding child Views.
  ''' </summary>
  Public Interface IViewProvider
    Inherits IProvider 'Name property.

#Region " Methods "

    ''' <summary>
    ''' Returns the views this provider provides.
    ''' </summary>
    ''' <returns>The views this provider provides.</returns>
    ''' <remarks></remarks>
    Function GetViews() As ICollection

    ''' <summary>
    ''' Updates the values fr/om the views.
    ''' </summary>
    Sub UpdateViews()

    ''' <summary>
    ''' Name is inherited from IProvider, so every view provider must also supply it alongside these
    ''' three methods.
    ''' </summary>
    Sub CommitViews()

#End Region

  End Interface
End Namespace
