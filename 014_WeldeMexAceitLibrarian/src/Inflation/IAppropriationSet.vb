Imports System.Runtime.InteropServices
Imports WeldeMex.Aceit.Workspace

Namespace Inflation

''' <summary>
''' This is a dual COM interface under a fixed GUID, so member order is the vtable order; append new
''' members, never insert them. StartMonth goes with IsFiscal, but the interface does not tie them
''' together, so a start month can be set on a non-fiscal set and the implementation decides what
''' that means. Library, IsSystem, IsModified and Appropriations are read-only. Name, Description,
''' Table, IsFiscal, StartMonth, Revision and Source can change, and Commit is the documented step
''' that writes those changes and those of every element. Commit throws on database or XML errors.
''' </summary>
<Guid("71BFAEA8-3B65-4F24-B8B6-3A19C8A11F90"), InterfaceType(ComInterfaceType.InterfaceIsDual), ComVisible(True)>
Public Interface IAppropriationSet    ' ... interface AppropriationSet

	''' <summary>
	''' Gets the Library which contains this <see cref="AppropriationSet">Set</see>.
	''' </summary>
	''' <value>The <see cref="Library">Library</see> which contains this <see cref="AppropriationSet">Set</see>.</value>
	ReadOnly Property Library() As Library

	''' <summary>
	''' Returns a boolean value that indicates whether or not the <see cref="AppropriationSet">Set</see> is a system set.
	''' </summary>
	''' <value>The value <b>True</b> if the <see cref="AppropriationSet">Set</see> is a system set; otherwise, <b>False</b>.</value>
	ReadOnly Property IsSystem() As Boolean

	''' <summary>
	''' Indicates whether or not any modification have been made to the <see cref="AppropriationSet">Set</see>.
	''' </summary>
	''' <value>The value <b>True</b> is any modifications have been made; otherwise, <b>False</b>.</value>
	ReadOnly Property IsModified() As Boolean

	''' <summary>
	''' Gets or sets the name of the <see cref="AppropriationSet">Set</see>.
	''' </summary>
	''' <value>The <see cref="String">name</see> of the <see cref="AppropriationSet">Set</see>.</value>
	Property Name() As String

	''' <summary>
	''' Gets or sets the description of the <see cref="AppropriationSet">Set</see>.
	''' </summary>
	''' <value>The <see cref="String">description</see> of the <see cref="AppropriationSet">Set</see>.</value>
	Property Description() As String

	''' <summary>
	''' Gets or sets the table associated with the <see cref="AppropriationSet">Set</see>.
	''' </summary>
	''' <value>The <see cref="String">table</see> associated with the <see cref="AppropriationSet">Set</see>.</value>
	Property Table() As String

	''' <summary>
	''' Gets or Sets whether or not the CCC is defined according to fiscal years.
	''' </summary>
	''' <value>True if the CCC is defined according to fiscal years; otherwise, False.</value>
	Property IsFiscal() As Boolean

	''' <summary>
	''' Gets or Sets the start month if the CCC is defined according to fiscal years.
	''' </summary>
	''' <value>The start month for the fiscal year, if the CCC is defined according to fiscal years.</value>
	Property StartMonth() As Short

	''' <summary>
	''' Gets or sets the revision date of the <see cref="AppropriationSet">Set</see>.
	''' </summary>
	''' <value>The revision <see cref="Date">date</see> of the <see cref="AppropriationSet">Set</see>.</value>
	Property Revision() As DateTime

	''' <summary>
	''' Gets a collection of <see cref="Appropriation">Appropriations</see>.
	''' </summary>
	''' <value>The <see cref="AppropriationCollection">AppropriationCollection</see> that contains this <see cref="AppropriationSet">Set's</see>
	''' <see cref="Appropriation">Appropriations</see>.</value>
	ReadOnly Property Appropriations() As AppropriationCollection

	''' <summary>
	''' Gets or sets the <see cref="SourceBase">Source</see> of this <see cref="AppropriationSet">Set</see>.
	''' </summary>
	''' <value>The <see cref="SourceBase">SourceBase</see> instance mapped to this <see cref="AppropriationSet">Set</see>.</value>
	Property Source() As SourceBase

	''' <summary>
	''' Updates modifications to the <see cref="AppropriationSet">Set</see> and all of its 
	''' elements.
	''' </summary>
	''' <exception cref="Exception">Appropriate exceptions are thrown
	''' in the event of any database or XML errors.</exception>
	Sub Commit()

End Interface

End Namespace
