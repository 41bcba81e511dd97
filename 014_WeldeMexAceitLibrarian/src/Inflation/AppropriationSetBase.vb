' Specializes InflationSet for appropriation items by supplying the hooks the base class calls:
' XML element names, item construction from XML, cloning, lookup, adding and clearing. Items are
' kept in one AppropriationCollection that is created on first request. The public Appropriations
' property asks the base to load the source before returning that collection.
Imports WeldeMex.Aceit.Util.Collections
Imports WeldeMex.Aceit.Workspace

Namespace Inflation
    Public Class AppropriationSetBase
        Inherits InflationSet


#Region "  Member variables  "

        ''' <summary>
        ''' Stays Nothing until GetItemCollection creates it. ClearItems checks for Nothing, and
        ''' Dispose resets it to Nothing.
        ''' </summary>
        Private mAppropriations As AppropriationCollection

#End Region ' Member variables

#Region "  Constructors  "

        Public Sub New()
            Call MyBase.New()
        End Sub

        Public Sub New(ByVal appropriationSetBase As AppropriationSetBase)
            Call MyBase.New(appropriationSetBase)
        End Sub

        Public Sub New(ByVal name As String)
            Call MyBase.New(name)
        End Sub

        Public Sub New(ByVal name As String, ByVal source As SourceBase)
            Call MyBase.New(name, source)
        End Sub

        Public Sub New(ByVal source As SourceBase)
            Call MyBase.New(source)
        End Sub

#End Region ' Constructors

#Region "  Properties  "

        Public Overridable ReadOnly Property Appropriations() As AppropriationCollection
            Get
                ' Asks the base to load the source before returning the field, so callers see
                ' loaded items rather than a collection that has not been filled yet.
                Call Me.LoadSource(False, True)
                Return mAppropriations
            End Get
        End Property

#End Region ' Properties

#Region "  Protected methods  "

        Protected Overrides ReadOnly Property XmlRootElementName() As String
            Get
                Return "appropriations"
            End Get
        End Property

        Protected Overrides ReadOnly Property XmlItemElementName() As String
            Get
                Return "appropriation"
            End Get
        End Property

        Protected Overrides Function ItemFactory(ByVal xmlString As String) As InflationData
            ' Items built from XML receive this set's collection, which is passed as the first
            ' constructor argument.
            Return New Appropriation(mAppropriations, xmlString)
        End Function

        Protected Overrides Function ItemClone(ByVal data As InflationData) As InflationData
            ' The clone receives Nothing in place of a collection, so it is not tied to this set.
            ' Data that is not an Appropriation yields Nothing.
            If TypeOf data Is Appropriation Then Return New Appropriation(Nothing, CType(data, Appropriation))
            Return Nothing
        End Function

        Protected Overrides Sub AddItem(ByVal data As InflationData)
            If TypeOf data Is Appropriation Then Call mAppropriations.Add(CType(data, Appropriation))
        End Sub

        Protected Overrides Function FindItem(ByVal items As System.Collections.ICollection, ByVal data As InflationData) As InflationData
            If TypeOf data Is Appropriation Then
                Dim item As Appropriation = CType(data, Appropriation)
                ' An item matches only when its name, term and code all agree.
                Return Appropriation.Find(items, item.Name, item.Term, item.Code)
            End If
            Return Nothing
        End Function

        Protected Overrides Function GetItemCollection() As System.Collections.ICollection
            ' Created lazily with this set as the collection's owner argument.
            If mAppropriations Is Nothing Then mAppropriations = New AppropriationCollection(Me)
            Return mAppropriations
        End Function

        Protected Overrides Sub ClearItems()
            If mAppropriations IsNot Nothing Then mAppropriations.Clear()
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                ' Releases the collection only on an explicit dispose. The base Dispose runs in
                ' both cases.
                mAppropriations = Nothing
            End If
            Call MyBase.Dispose(disposing)
        End Sub

#End Region ' Protected methods

    End Class
End Namespace
