Imports System.Runtime.InteropServices

Namespace Inflation

''' <summary>
''' Only Name, IsModified and Commit are exposed. A single Commit writes the set and all of its
''' elements, and throws on database or XML errors.
''' </summary>
<Guid("C2AD40CE-2052-4639-AFC8-6D21C25A0215"), InterfaceType(ComInterfaceType.InterfaceIsDual), ComVisible(True)>
Public Interface IInflationSet    ' ... interface InflationSet

	''' <summary>
	''' Indicates whether or not any modification have been made to the <see cref="InflationSet">Set</see>.
	''' </summary>
	''' <value>The value <b>True</b> is any modifications have been made; otherwise, <b>False</b>.</value>
	ReadOnly Property IsModified() As Boolean

	''' <summary>
	''' Gets (or sets) the name of the <see cref="InflationSet">Set</see>.
	''' </summary>
	''' <value>The <see cref="String">name</see> of the <see cref="InflationSet">Set</see>.</value>
	Property Name() As String


	''' <summary>
	''' Updates modifications to the <see cref="InflationSet">Set</see> and all of its elements.
	''' </summary>
	''' <exception cref="Exception">Appropriate exceptions are thrown in the event of any database of XML errors.</exception>
	Sub Commit()

End Interface

End Namespace
