' Filters items by text, either through the inherited comparative relationships or through
' Contains, StartsWith and EndsWith matching, with optional case folding and inversion. Validate
' hands the item to the inherited ValidateItem. This class overrides the ValidateValue, Comparer,
' GetReferenceValue and GetValueRelationship members of the base class to supply its text rules
' and reference text.
Imports System.Runtime.InteropServices
Imports WeldeMex.Aceit.Util.SelectionHelpers

Namespace Filtering
	<GuidAttribute("FEF77087-4B06-4FA4-8E3D-7622650585A2"), ComVisibleAttribute(True)> _
		Public Class TextFilterNode
		Inherits ComparativeFilterNodeBase
		Implements ITextFilterNode

#Region "Constructors"
		Public Sub New()
		End Sub


		Public Sub New(ByVal text As String)
			mText = text
		End Sub


		''' <summary>
		''' Sets the relationship and case handling together. The single-text constructor leaves
		''' both at their defaults, so matching is case-sensitive.
		''' </summary>
		Public Sub New(ByVal text As String, ByVal relationship As TextualRelationshipEnum, ByVal caseInsensitive As Boolean)
			mText = text
			mTextualRelationship = relationship
			mCaseInsensitive = caseInsensitive
		End Sub


		Public Sub New(ByVal text As String, ByVal relationship As TextualRelationshipEnum, ByVal caseInsensitive As Boolean, ByVal invert As Boolean)
			MyBase.New(invert)
			mText = text
			mTextualRelationship = relationship
			mCaseInsensitive = caseInsensitive
		End Sub
#End Region

#Region "Private Fields"
		Private mText As String
		Private mTextualRelationship As TextualRelationshipEnum
		Private mCaseInsensitive As Boolean
#End Region

#Region "Public Properties"
		''' <summary>
		''' Gets/Sets the text used as a reference for validating.
		''' </summary>
		Public Property Text() As String Implements ITextFilterNode.Text
			Get
				Text = mText
			End Get
			Set(ByVal Value As String)
				mText = Value
			End Set
		End Property


		''' <summary>
		''' Gets/Sets the textual relationship of the filter
		''' </summary>
		Public Property Relationship() As TextualRelationshipEnum Implements ITextFilterNode.Relationship
			Get
				Relationship = mTextualRelationship
			End Get
			Set(ByVal Value As TextualRelationshipEnum)
				mTextualRelationship = Value
			End Set
		End Property


		''' <summary>
		''' Gets/Sets whether comparison of textual information should be 
		''' insensitive to case
		''' </summary>
		Public Property CaseInsensitive() As Boolean Implements ITextFilterNode.CaseInsensitive
			Get
				CaseInsensitive = mCaseInsensitive
			End Get
			Set(ByVal Value As Boolean)
				mCaseInsensitive = Value
			End Set
		End Property

		''' <summary>
		''' Returns a new CaseInsensitiveComparer on each read when case is ignored, and Nothing
		''' otherwise.
		''' </summary>
		Protected Overrides ReadOnly Property Comparer() As System.Collections.IComparer
			Get
				If mCaseInsensitive Then
					Comparer = New CaseInsensitiveComparer
				End If
			End Get
		End Property

		Protected Shadows Property Invert() As Boolean Implements ITextFilterNode.Invert
			Get
				Invert = MyBase.Invert
			End Get
			Set(ByVal Value As Boolean)
				MyBase.Invert = Value
			End Set
		End Property
#End Region

#Region "Public Methods"
		''' <summary>
		''' Validates whether the item meets the requirements set by the 
		''' filter node.
		''' </summary>
		''' <param name="item">The item to validate</param>
		''' <returns>Returns true if the item meets the requirements set
		''' by the filter node</returns>
		Public Overrides Function Validate(ByVal item As Object) As Boolean Implements ITextFilterNode.Validate
			Return ValidateItem(item)
		End Function
#End Region

#Region "Protected Methods"
		Protected Overrides Function ValidateValue(ByVal value As Object) As Boolean
			' Relationships that the base class classifies as comparative are handed back to it
			' along with the textual relationship. Only the remaining relationships get the string
			' matching below.
			If ComparativeFilterNodeBase.IsComparativeRelationship(mTextualRelationship) Then
				Return MyBase.ValidateValue(value, mTextualRelationship)
			ElseIf TypeOf (value) Is String Then
				Dim itemText As String = CStr(value)
				Dim refText As String = mText

				If itemText IsNot Nothing AndAlso refText IsNot Nothing Then
					' ToLower uses the current culture on both sides, so case folding follows the
					' running thread's culture.
					If mCaseInsensitive Then
						itemText = itemText.ToLower()
						refText = refText.ToLower()
					End If

					' Inversion is applied here with Xor. Example: item "Steel-Joint", reference
					' "joint", EndsWith, case-insensitive. Both sides lowercase to "steel-joint"
					' and "joint", so EndsWith is True, and the result is True with Invert False
					' or False with Invert True.
					If mTextualRelationship = TextualRelationshipEnum.Contains Then
						Return ((itemText.IndexOf(refText) >= 0) Xor Invert)
					ElseIf mTextualRelationship = TextualRelationshipEnum.StartsWith Then
						Return (itemText.StartsWith(refText) Xor Invert)
					ElseIf mTextualRelationship = TextualRelationshipEnum.EndsWith Then
						Return (itemText.EndsWith(refText) Xor Invert)
					End If
				ElseIf itemText Is Nothing AndAlso refText Is Nothing Then
					Return (Not Invert)
				End If
			End If
		End Function


		Protected Overrides Function GetReferenceValue() As Object
			Return mText
		End Function


		Protected Overrides Function GetValueRelationship() As Integer
			Return mTextualRelationship
		End Function
#End Region

	End Class
End Namespace
