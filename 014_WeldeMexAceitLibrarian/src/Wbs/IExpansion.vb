' Declares the COM contract for a WBS expansion as ten read-write string properties, such as its
' identifiers, WBS and CES numbers, subject keyword and phase code. A read-only IsModified flag is
' also part of the contract. The fixed Guid and dual type define the interface that COM clients
' bind to.
Imports System.Runtime.InteropServices
Imports WeldeMex.Aceit.Methodology
Imports WeldeMex.Aceit.Librarian.Aceit

Namespace Wbs
<ComVisible(True)> <Guid("978733E7-8900-4511-8287-AD679F52272E")> _
<InterfaceType(ComInterfaceType.InterfaceIsDual)> _
Public Interface IExpansion

  Property Description As String
  
  Property DefinitionKeyword As String
  
  Property UniqueId As String
  
  Property AppropriationId As String
      
  Property ExpansionId As String
  
  Property ExecCode As String
  
  Property WbsNumber As String
      
  Property CesNumber As String
      
  Property SubjectKeyword As String
  
  Property PhaseCode As String

  ReadOnly Property IsModified As Boolean
  
End Interface
End Namespace
