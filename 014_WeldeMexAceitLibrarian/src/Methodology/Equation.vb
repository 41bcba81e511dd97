' Keeps one equation string. Parse sends the new text through a PropertiesTracker, which records
' the change behind IsModified and calls OnModified. The string constructor and Clear write the
' field directly, so they bypass the tracker and leave IsModified unchanged. ToString returns the
' stored text as it is, and that is Nothing after Clear or after the parameterless constructor.
Imports System.Runtime.InteropServices
Imports WeldeMex.Aceit.Util
Imports WeldeMex.Aceit.Util.Events

Namespace Methodology

  <Guid("37B96F3B-0145-4285-AC88-9D2B2DB88A9C")>
  <ComVisible(True)>
  Public Class Equation
    Inherits ModifiedObjectBase
    Implements IEquation

    Public Sub New()
    End Sub

    Public Sub New(ByVal equation As String)
      If Not equation Is Nothing Then mEquation = equation
    End Sub

    Public Overrides ReadOnly Property IsModified As Boolean
      Get
        Return mPropertiesTracker.HasModifiedValues
      End Get
    End Property

#Region " Private Members "

    Private Property EquationValue As String
      Set(ByVal value As String)
        mPropertiesTracker.SetValue(mEquation, value)
      End Set
      Get
        Return mEquation
      End Get
    End Property

    Private mEquation As String

    ''' <summary>
    ''' The tracker gets this instance and OnModified as its callback, so edits made through
    ''' EquationValue are reported back to ModifiedObjectBase.
    ''' </summary>
    Private mPropertiesTracker As New PropertiesTracker(Me, AddressOf OnModified)

#End Region

#Region " Method "

    ''' <summary>
    ''' Parse the equation
    ''' </summary>
    ''' <param name="equation">String value representing the equation</param>
    Public Sub Parse(equation As String) Implements IEquation.Parse
      ' Going through the private property instead of the field is what makes Parse count as a
      ' modification.
      EquationValue = equation
    End Sub
    ''' <summary>
    ''' Convert to string
    ''' </summary>
    ''' <returns>string</returns>
    Public Overrides Function ToString() As String Implements IEquation.ToString
      Return mEquation
    End Function

    Public Sub Clear() Implements IEquation.Clear
      mEquation = Nothing
    End Sub

#End Region

  End Class


End Namespace
