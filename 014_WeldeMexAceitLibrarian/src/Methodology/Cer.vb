Option Compare Text

Imports System.Collections.Specialized
Imports System.Runtime.InteropServices
Imports System.Xml
Imports WeldeMex.Aceit.Librarian.Aceit
Imports WeldeMex.Aceit.Methodology

Namespace Methodology
''' <summary>
''' A cost estimating relationship. It adds subject keywords, phase codes, fields and an equation to
''' CerBase, and saves all of them as attributes of one cer-item element. Option Compare Text makes
''' the string comparisons in this file case-insensitive.
''' </summary>
<ComVisible(True)> <Guid("8E62F253-78F6-440C-A22D-49F71EE29C2A")> _
Public Class Cer
	Inherits CerBase
	Implements IEquationString
	Implements IFields
	Implements ICer

	''' <summary>
	''' Initializes a new instance of the Cer class.
	''' </summary>
	''' <remarks></remarks>
	Public Sub New()
		''' Define aggregates
		mAggregatesTracker = New WeldeMex.Aceit.Util.Events.AggregatesTracker(Me, AddressOf OnModified, _
		 mSubjectKeywords, mPhaseCodes, mFields, mEquation)
	End Sub
	
	''' <summary>
	''' Initializes a new instance of the Cer class for a given library.
	''' </summary>
	''' <param name="library">A library for which to instantiate a cer object</param>
	''' <remarks></remarks>
	Public Sub New(ByVal library As Library)
		' Field initializers run after MyBase.New and before this line, so the collections passed
		' to the tracker already exist. Every constructor must build the tracker, or IsModified
		' dereferences Nothing.
		MyBase.New(library)
		''' Define aggregates
		mAggregatesTracker = New WeldeMex.Aceit.Util.Events.AggregatesTracker(Me, AddressOf OnModified, _
		 mSubjectKeywords, mPhaseCodes, mFields, mEquation)
	End Sub
	
	''' <summary>
	''' Initializes a new instance of the Cer class for a given library
	''' from its xml representation.
	''' </summary>
	''' <param name="library">A library for which to instantiate a cer object</param>
	''' <param name="xmlString">String formatted as an xml document containing a cer-item element</param>
	''' <remarks></remarks>
	Public Sub New(ByVal library As Library, ByVal xmlString As String)
		' SetXml runs last, so the tracker already watches the aggregates that SetXml fills.
		MyBase.New(library)
		''' Define aggregates.
		mAggregatesTracker = New WeldeMex.Aceit.Util.Events.AggregatesTracker(Me, AddressOf OnModified, _
		 mSubjectKeywords, mPhaseCodes, mFields, mEquation)
		''' Set the object from the xml string.
		SetXml(xmlString)
	End Sub
	
	''' <summary>
	''' Initializes a new instance of the Cer class for a given parent.
	''' </summary>
	''' <param name="parent">Parent of this cer instance</param>
	''' <remarks></remarks>
	Public Sub New(ByVal parent As CerBase)
		MyBase.New(parent)
		''' Define aggregates.
		mAggregatesTracker = New WeldeMex.Aceit.Util.Events.AggregatesTracker(Me, AddressOf OnModified, _
		 mSubjectKeywords, mPhaseCodes, mFields, mEquation)
	End Sub
	
	''' <summary>
	''' Initializes a new instance of the Cer class for a given
	''' parent from its XML representation.
	''' </summary>
	''' <param name="parent">Parent of this cer instance</param>
	''' <param name="xmlString">String formatted as an xml document containing a cer-item element</param>
	''' <remarks></remarks>
	Public Sub New(ByVal parent As CerBase, ByVal xmlString As String)
		MyBase.New(parent)
		''' Define aggregates.
		mAggregatesTracker = New WeldeMex.Aceit.Util.Events.AggregatesTracker(Me, AddressOf OnModified, _
		 mSubjectKeywords, mPhaseCodes, mFields, mEquation)
		''' Set the object from the xml string.
		SetXml(xmlString)
	End Sub
	
	''' <summary>
	''' Initializes a new instance of the Cer class for a given
	''' parent with a description and a definition keyword.
	''' </summary>
	''' <param name="parent">Parent of this cer instance</param>
	''' <param name="description">Cer description</param>
	''' <param name="definitionKeyword">Cer definition keyword</param>
	''' <remarks></remarks>
	Public Sub New(ByVal parent As CerBase, ByVal description As String, _
	   ByVal definitionKeyword As String)
		' The base stores description and keyword straight into its fields, so they do not count
		' as a modification.
		MyBase.New(parent, description, definitionKeyword)
		''' Define aggregates.
		mAggregatesTracker = New WeldeMex.Aceit.Util.Events.AggregatesTracker(Me, AddressOf OnModified, _
		 mSubjectKeywords, mPhaseCodes, mFields, mEquation)
	End Sub

	''' <summary>
	''' Values is the subject keyword list. The name comes from ISubjectKeywords through CerBase.
	''' </summary>
	Public Overrides ReadOnly Property Values As System.Collections.Specialized.StringCollection
		Get
			Return mSubjectKeywords
		End Get
	End Property
	
	Public Overrides ReadOnly Property PhaseCodes As System.Collections.Specialized.StringCollection
		Get
			Return mPhaseCodes
		End Get
	End Property
	
	Public ReadOnly Property Equation As Equation Implements ICer.Equation
		Get
			Return mEquation
		End Get
	End Property
 
	''' <summary>
	''' Setting Nothing or an empty string removes the field instead of storing it, so a stored
	''' field is never empty.
	''' </summary>
	Default Public Property Field(ByVal fieldId As FieldIdEnum) As String Implements ICer.Field, IFields.Value
		Get
			Return mFields(fieldId)
		End Get
		Set(ByVal value As String)
			If Not value Is Nothing AndAlso value.Length > 0 Then
				mFields(fieldId) = value
			Else
				mFields.Remove(fieldId)
			End If
		End Set
	End Property
	
	Private ReadOnly Property IFields_Values As System.Collections.ICollection Implements IFields.Values
		Get
			IFields_Values = mFields.Values
		End Get
	End Property

	''' <summary>
	''' Exposes the equation as text. Setting the text goes through Parse.
	''' </summary>
	Private Property IEquationString_Value As String Implements IEquationString.Value
		 Get
			Return Equation.ToString
		 End Get
		 Set(ByVal value As String)
			mEquation.Parse(value)
		 End Set
	End Property
	
	''' <summary>
	''' A cer counts as modified when any of its own properties or any tracked aggregate has
	''' changed.
	''' </summary>
	Public Overrides ReadOnly Property IsModified() As Boolean
		Get
			''' Return true if this cer is modified.
			Return PropertiesTracker.HasModifiedValues OrElse _
				   AggregatesTracker.HasModifiedItems
		End Get
	End Property
	
	Protected Overrides ReadOnly Property AggregatesTracker() As WeldeMex.Aceit.Util.Events.AggregatesTracker
		Get
			Return mAggregatesTracker
		End Get
	End Property
	
	''' <summary>
	''' Writes one indented cer-item element. Every value is an attribute and there are no child
	''' elements. SetXml reads back the same shape.
	''' </summary>
	Public Overrides Function GetXml() As String
		''' Create a new string writer.
		Dim buffer As System.IO.StringWriter = New System.IO.StringWriter
		''' Create an xml writer to write to the string writer.
		Dim writer As XmlTextWriter = New XmlTextWriter(buffer)
		''' Specify that xml should be indented.
		writer.Formatting = Formatting.Indented
		''' Start the cer-item element.
		writer.WriteStartElement("cer-item")
		''' Write this cer's properties as attributes.
		GetAttributes.Write(writer)
		''' Close the cer-item element.
		writer.WriteEndElement()
		''' Return the xml string.
		Return buffer.ToString
	End Function
	
	''' <summary>
	''' Loading replaces, it does not merge. Tracking is suspended and the object is cleared first.
	''' The Finally block resumes tracking even if reading throws.
	''' </summary>
	Public Overrides Sub SetXml(ByVal xmlString As String)
		''' Stop triggering events as a result of setting the object.
		Me.SuspendModificationTracking()
		''' Clear this object before setting it from the xml.
		Me.Clear()
		''' Create a new ElementReader to read the xml.
		Dim ElementReader As WeldeMex.Aceit.Util.Xml.ElementReader = _
		   New WeldeMex.Aceit.Util.Xml.ElementReader(xmlString)
		' Only the top-level cer-item element is applied. Nested cer-item elements and other
		' elements are ignored.
		Try
			''' Execute this loop for each xml node.
			While ElementReader.Read
				''' If the cer-item element is read, set the properties.
				If ElementReader.CurrentElement = "cer-item" AndAlso _
				   ElementReader.ParentElement = String.Empty Then
					''' Set attributes for this cer.
					Me.SetAttributes(ElementReader.GetAttributes)
				End If
			End While
		Finally
			''' Release the reader and resume tracking.
			If ElementReader IsNot Nothing Then
				ElementReader.Dispose()
			End If
			Me.ResumeModificationTracking()
		End Try
	End Sub
	
	''' <summary>
	''' Returns the xml attributes for this cer.
	''' </summary>
	''' <remarks></remarks>
	Protected Overrides Function GetAttributes() As WeldeMex.Aceit.Util.Xml.AttributesCollection
		''' Get base attributes.
		GetAttributes = MyBase.GetAttributes()
		''' Get equation.
		GetAttributes.Set("equation", Me.Equation.ToString, False)
		''' Get fields.
		GetAttributes.Copy(mFields.GetAttributes, False)
	End Function
	
	''' <summary>
	''' Sets this cer with attributes values provided
	''' in the given collection
	''' </summary>
	''' <remarks></remarks>
	Protected Overrides Sub SetAttributes(ByVal attributes As WeldeMex.Aceit.Util.Xml.AttributesCollection)
		''' Set base attributes.
		MyBase.SetAttributes(attributes)
		''' Set equation.
		mEquation.BeginUpdate()
		' BeginUpdate and EndUpdate bracket the parse so the equation changes as a single update.
		mEquation.Parse(attributes("equation"))
		mEquation.EndUpdate(True)
		''' Set Fields.
		mFields.Events = False
		' Field events are off during the load, so each field set is not reported on its own.
		mFields.SetAttributes(attributes)
		mFields.Events = True
	End Sub
	
	''' <summary>
	''' Sets this cer with the specified subject keywords.
	''' </summary>
	''' <remarks></remarks>
	Protected Overrides Sub SetSubjectKeywords(ByVal xmlKeywords As String)
		''' Set the keywords.
		mSubjectKeywords.Clear()
		If Not xmlKeywords Is Nothing Then
			' Keywords are split on single spaces, matching how CerBase joins them. A keyword that
			' contains a space comes back as two, and a double space yields an empty entry. A null
			' attribute leaves the list empty.
			mSubjectKeywords.AddRange(xmlKeywords.Split(" "c))
		End If
	End Sub
	
	''' <summary>
	''' Sets this cer with the specified phase codes.
	''' </summary>
	''' <remarks></remarks>
	Protected Overrides Sub SetPhaseCodes(ByVal xmlCodes As String)
		''' Set the Phases.
		mPhaseCodes.Clear()
		If Not xmlCodes Is Nothing Then
			mPhaseCodes.AddRange(xmlCodes.Split(" "c))
		End If
	End Sub
	
	''' <summary>
	''' SetXml calls this. It clears the base properties and then every aggregate, so nothing from
	''' an earlier load remains.
	''' </summary>
	Protected Overrides Sub Clear()
		MyBase.Clear()
		''' Clears the collection.
		mPhaseCodes.Clear()
		mSubjectKeywords.Clear()
		mFields.Clear()
		mEquation.Clear()
	End Sub
	
	''' ========================================================================
	'''  Member data
	''' ========================================================================
	
	Private mSubjectKeywords As StringCollection = New StringCollection
	Private mAggregatesTracker As WeldeMex.Aceit.Util.Events.AggregatesTracker
	
	Private mPhaseCodes As StringCollection = New StringCollection
	Private mFields As FieldCollection = New FieldCollection
	Private mEquation As Equation = New Equation

End Class
End Namespace
