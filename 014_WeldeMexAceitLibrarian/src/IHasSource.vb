' Lets an object get and set its associated SourceBase.
Imports WeldeMex.Aceit.Workspace

Public Interface IHasSource

	Property Source() As SourceBase

End Interface
