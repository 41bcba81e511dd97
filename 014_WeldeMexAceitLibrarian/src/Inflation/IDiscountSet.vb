Imports System.Runtime.InteropServices
Imports WeldeMex.Aceit.Workspace

Namespace Inflation

''' <summary>
''' Unlike IAppropriationSet, this interface has no IsFiscal, StartMonth or Source. Its contents are
''' DiscountTables. Commit writes the set and every element, and throws on database or XML errors.
''' Member order is the dual COM vtable order under this GUID, so append rather than insert.
''' </summary>
<Guid("55BB9080-D271-4CFC-88C6-DFCE4B2886ED"), InterfaceType(ComInterfaceType.InterfaceIsDual), ComVisible(True)>
Public Interface IDiscountSet    ' ... interface DiscountSet

	''' <summary>
	''' Gets the <see cref="Library">Library</see> which contains this <see cref="DiscountSet">Set</see>.
	''' </summary>
	''' <value>The <see cref="Library">Library</see> which contains this <see cref="DiscountSet">Set</see>.</value>
	ReadOnly Property Library() As Library

	''' <summary>
	''' Returns a boolean value that indicates whether or not the <see cref="DiscountSet">Set</see> is a system set.
	''' </summary>
	''' <value>The value <b>True</b> if the <see cref="DiscountSet">Set</see> is a system set; otherwise, <b>False</b>.</value>
	ReadOnly Property IsSystem() As Boolean

	''' <summary>
	''' Indicates whether or not any modification have been made to the <see cref="DiscountSet">Set</see>.
	''' </summary>
	''' <value>The value <b>True</b> is any modifications have been made; otherwise, <b>False</b>.</value>
	ReadOnly Property IsModified() As Boolean

	''' <summary>
	''' Gets or sets the name of the <see cref="DiscountSet">Set</see>.
	''' </summary>
	''' <value>The <see cref="String">name</see> of the <see cref="DiscountSet">Set</see>.</value>
	Property Name() As String

	''' <summary>
	''' Gets or sets the description of the <see cref="DiscountSet">Set</see>.
	''' </summary>
	''' <value>The <see cref="String">description</see> of the <see cref="DiscountSet">Set</see>.</value>
	Property Description() As String

	''' <summary>
	''' Gets or sets the table associated with the <see cref="DiscountSet">Set</see>.
	''' </summary>
	''' <value>The <see cref="String">table</see> associated with the <see cref="DiscountSet">Set</see>.</value>
	Property Table() As String

	''' <summary>
	''' Gets or sets the revision date of the <see cref="DiscountSet">Set</see>.
	''' </summary>
	''' <value>The revision <see cref="Date">date</see> of the <see cref="DiscountSet">Set</see>.</value>
	Property Revision() As DateTime

	''' <summary>
	''' Gets a collection of <see cref="DiscountTable">Discount Tables</see>.
	''' </summary>
	''' <value>The <see cref="DiscountTableCollection">DiscountTableCollection</see> that contains this <see cref="DiscountSet">Set's</see>
	''' <see cref="DiscountTable">Discount Tables</see>.</value>
	ReadOnly Property DiscountTables() As DiscountTableCollection

	''' <summary>
	''' Updates modifications to the <see cref="DiscountSet">Set</see> and all of its 
	''' elements.
	''' </summary>
	''' <exception cref="Exception">Appropriate exceptions are thrown
	''' in the event of any database or XML errors.</exception>
	Sub Commit()

End Interface

End Namespace
