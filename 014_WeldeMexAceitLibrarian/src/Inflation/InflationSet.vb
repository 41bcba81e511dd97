' Abstract signed-XML container for a named set of inflation data items. Derived classes supply
' the element names and the item factory, cloning, lookup and storage. Reading Data loads the
' document from the source, while a shallow load reads only the root element's attributes through
' LoadAttributes. LoadData rebuilds the items from XML, reusing existing item objects that
' FindItem matches, and GetUnsignedXml writes the root, its attributes and each item back out.
' Modification state comes from the aggregates tracker, and a source change raises a cancellable
' Reloading event before any reload.
Option Compare Text

Imports System.Runtime.InteropServices
Imports System.Xml
Imports Aceit = WeldeMex.Aceit
Imports Generic = System.Collections.Generic
Imports Util = WeldeMex.Aceit.Util
Imports Workspace = WeldeMex.Aceit.Workspace


Namespace Inflation
    <Guid("FF24674F-87FA-47C3-A385-B881E01A0350"), _
     ComVisible(True)> _
    Partial Public MustInherit Class InflationSet
        Inherits Workspace.SignedXmlDataObjectBase
        Implements IInflationSet, _
                   Workspace.ISourceEvents, _
                   IHasSource


#Region "Private Member Variables"

        Private mName As String
        ''' <summary>
        ''' The item store that Data, GetUnsignedXml, LoadData and Dispose all work on; Dispose sets
        ''' it to Nothing.
        ''' </summary>
        Private mItems As Collections.ICollection
        Private mAggregatesTracker As Util.Events.AggregatesTracker


#Region "Source Events"

        ''' <summary>
        ''' Raised from HandleModifiedSource before a reload; a handler that sets Cancel keeps the
        ''' current in-memory state.
        ''' </summary>
        Public Event Reloading(ByVal sender As Object, _
                               ByVal e As Util.Events.CancelEventArgs) Implements Workspace.ISourceEvents.Reloading

#End Region

#End Region


#Region "Public Properties"

        Public Overridable Property Name() As String Implements IInflationSet.Name
            Get
                Return mName
            End Get
            Set(ByVal value As String)
                mName = value
            End Set
        End Property


        Public Overrides Property Source() As Workspace.SourceBase Implements IHasSource.Source
            Get
                Return MyBase.Source
            End Get
            Set(ByVal value As Workspace.SourceBase)
                MyBase.Source = value
            End Set
        End Property


        Public Overrides ReadOnly Property IsModified() As Boolean Implements IInflationSet.IsModified
            Get
                ' Reports item-level changes only; AppropriationSet ORs in its own properties
                ' tracker on top of this.
                Return mAggregatesTracker.HasModifiedItems
            End Get
        End Property


        Public Overridable ReadOnly Property Data() As Collections.ICollection
            Get
                LoadSource(False, True)

                Return mItems
            End Get
        End Property


#End Region


#Region "Private Properties"

        Protected MustOverride ReadOnly Property XmlRootElementName() As String

        Protected MustOverride ReadOnly Property XmlItemElementName() As String


        Protected MustOverride Function ItemFactory(ByVal xmlString As String) As InflationData

        Protected MustOverride Function ItemClone(ByVal data As InflationData) As InflationData


        Protected MustOverride Sub AddItem(ByVal data As InflationData)
        Protected MustOverride Function FindItem(ByVal list As Collections.ICollection, _
                                                 ByVal data As InflationData) As InflationData
        Protected MustOverride Sub ClearItems()


        Protected Overrides ReadOnly Property AggregatesTracker() As Util.Events.AggregatesTracker
            Get
                Return mAggregatesTracker
            End Get
        End Property

#End Region


#Region "Public Methods"

        Public Overrides Sub SetXml(ByVal xmlString As String)

            ' Parsing replaces the attributes and items in place; LoadData shows how matching item
            ' objects are kept.
            LoadData(xmlString)

        End Sub

        ''' <summary>
        ''' Writes items straight from mItems without loading, so the output reflects what is
        ''' currently in memory. Items that are not XmlDataObjectBase, or whose XML is empty, are
        ''' skipped. Each kept item is inserted raw between line breaks instead of going through the
        ''' writer's element methods.
        ''' </summary>
        Public Overrides Function GetUnsignedXml() As String

            Dim writer As IO.StringWriter = New IO.StringWriter
            Dim xmlWriter As XmlTextWriter = New XmlTextWriter(writer)

            ' Don't use xmlWriter.WriteStartDocument() because it generates the tag:
            '   <?xml version="1.0" encoding="utf-16"?>

            xmlWriter.Formatting = Formatting.Indented
            xmlWriter.WriteRaw("<?xml version=""1.0""?>")

            ' Write the start element
            xmlWriter.WriteStartElement(XmlRootElementName)

            ' Write the attributes
            Dim attributes As Util.Xml.AttributesCollection = GetAttributes()

            ' This check lets an override return Nothing so that no attributes are written.
            If Not (attributes Is Nothing) Then
                attributes.Write(xmlWriter)
            End If

            ' Write the data
            For Each value As Object In mItems
                If TypeOf value Is Workspace.XmlDataObjectBase Then
                    Dim dataString As String = CType(value, Workspace.XmlDataObjectBase).GetXml

                    If dataString <> String.Empty Then
                        xmlWriter.WriteRaw(vbCrLf & dataString & vbCrLf)
                    End If
                End If
            Next

            ' Write the end element
            xmlWriter.WriteEndElement()

            ' Return the string value of the writer
            Return writer.ToString

        End Function


        ''' <summary>
        ''' Appends clones rather than replacing: existing items are kept, a Nothing source does
        ''' nothing, and Nothing entries are skipped. Reading inflationSet.Data makes the source
        ''' load first, and Name goes through the overridable property.
        ''' </summary>
        Public Overridable Sub Copy(ByVal inflationSet As InflationSet)

            If Not (inflationSet Is Nothing) Then
                ' Copy the name
                Name = inflationSet.Name

                ' Copy each item from the inflation set
                For Each item As InflationData In inflationSet.Data
                    If Not (item Is Nothing) Then
                        AddItem(ItemClone(item))
                    End If
                Next
            End If

        End Sub


        Public Overrides Sub Commit() Implements IInflationSet.Commit

            MyBase.Commit()

        End Sub

#End Region


#Region "Private Methods"

        Protected Overrides Sub HandleModifiedSource(ByVal timestamp As Date)

            Dim e As Util.Events.CancelEventArgs = New Util.Events.CancelEventArgs(Me)

            RaiseEvent Reloading(Me, e)

            ' A cancelled reload skips the base handling entirely. An exception from the reload is
            ' shown in a message box and not rethrown, so the caller carries on.
            If Not (e.Cancel) Then
                Try
                    MyBase.HandleModifiedSource(timestamp)
                Catch ex As Exception
                    MsgBox(ex.ToString())
                End Try
            End If

        End Sub


        Protected Overrides Function OnLoadingSource(ByVal reloading As Boolean, _
                                                     ByVal deep As Boolean) As Boolean

            ' When the base reports the load handled, nothing else runs. Otherwise a shallow
            ' request reads only the root attributes, and a deep request falls through and returns
            ' False.
            If MyBase.OnLoadingSource(reloading, deep) Then
                Return True
            ElseIf Not deep Then
                Return LoadAttributes()
            End If

        End Function


        Private Function LoadAttributes() As Boolean

            If Not (MyBase.Source Is Nothing) Then
                Return LoadAttributes(MyBase.Source.GetData(Encoding))
            End If

        End Function


        ''' <summary>
        ''' Only the first element is examined. If it is the root element, its attributes are
        ''' applied and True is returned. An empty document or a different first element returns
        ''' False, with Clear having already emptied the set.
        ''' </summary>
        Private Function LoadAttributes(ByVal xmlString As String) As Boolean

            ' Clear any previously loaded data
            Clear()

            Using elementReader As Util.Xml.ElementReader = New Util.Xml.ElementReader(xmlString)
                If (elementReader.Read) Then
                    If (elementReader.CurrentElement = XmlRootElementName) Then
                        SetAttributes(elementReader.GetAttributes)

                        Return True
                    End If
                End If
            End Using

        End Function


        Private Function LoadData() As Boolean

            If Not (MyBase.Source Is Nothing) Then
                Return LoadData(MyBase.Source.GetData(Encoding))
            End If

        End Function


        ''' <summary>
        ''' Tracking is suspended so rebuilding does not count as an edit, and Finally resumes it
        ''' even if parsing throws. Old items are copied to oldValues before ClearItems so they can
        ''' still be matched. Example: old X and Y, then XML holding items that match Y and a new Z.
        ''' Y is updated with SetXml and re-added, Z's fresh instance is added and X is dropped.
        ''' Removing each match keeps two XML items from reusing one object.
        ''' </summary>
        Private Function LoadData(ByVal xmlString As String) As Boolean

            Dim oldValues As ArrayList

            SuspendModificationTracking()

            oldValues = New ArrayList(mItems)

            ClearItems()
            Clear()

            Try
                Using elementReader As Util.Xml.ElementReader = New Util.Xml.ElementReader(xmlString)
                    While (elementReader.Read)
                        ' The root is recognised only at top level and items only as its direct
                        ' children, so nested elements with the same names are ignored.
                        If (elementReader.CurrentElement = XmlRootElementName) AndAlso _
                           (elementReader.ParentElement = String.Empty) Then
                            SetAttributes(elementReader.GetAttributes)
                        ElseIf (elementReader.CurrentElement = XmlItemElementName) AndAlso _
                               (elementReader.ParentElement = XmlRootElementName) Then
                            Dim attributes As Util.Xml.AttributesCollection = elementReader.GetAttributes()
                            Dim itemXml As String = elementReader.ReadOuterXml()
                            Dim newData As InflationData = ItemFactory(itemXml)
                            Dim foundData As InflationData

                            foundData = FindItem(oldValues, newData)

                            If Not (foundData Is Nothing) Then
                                foundData.SetXml(itemXml)
                                oldValues.Remove(foundData)
                                AddItem(foundData)
                            Else
                                AddItem(newData)
                            End If
                        ElseIf (elementReader.CurrentElement = "Signature") AndAlso _
                               (elementReader.ParentElement = XmlRootElementName) Then
                            ' The whole document is passed to AttachSignature, not just the
                            ' signature element; ReadOuterXml is then called on the signature
                            ' element as it is for items.
                            AttachSignature(xmlString)

                            elementReader.ReadOuterXml()
                        End If
                    End While
                End Using
            Finally
                ResumeModificationTracking()
            End Try

            Return True

        End Function

#End Region


#Region "Protected Methods"

        Protected Overridable Function GetAttributes() As Util.Xml.AttributesCollection
            Return New Util.Xml.AttributesCollection
        End Function


        Protected Overridable Sub SetAttributes(ByVal attributes As Util.Xml.AttributesCollection)
        End Sub


        ''' <summary>
        ''' Overrides reset their own fields and call this so the items are cleared too; LoadData
        ''' and LoadAttributes run it before applying new XML.
        ''' </summary>
        Protected Overridable Sub Clear()

            ClearItems()

        End Sub


        Protected Overridable Function GetItemCollection() As Collections.ICollection
            Return New Util.Collections.GenericCollection(Of InflationData)
        End Function

#End Region


#Region "Private Methods"

        ''' <summary>
        ''' Order: the collection is disposed first, then Clear lets derived classes reset their
        ''' state, then the reference is dropped.
        ''' </summary>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)

            If disposing Then
                If (TypeOf mItems Is IDisposable) Then
                    CType(mItems, IDisposable).Dispose()
                End If

                Clear()

                mItems = Nothing
            End If

            MyBase.Dispose(disposing)

        End Sub

#End Region


#Region "Construction"

        Public Sub New()

            MyBase.new()

            Initialize()

        End Sub

        ''' <summary>
        ''' Copy is overridable, so an override such as AppropriationSet.Copy runs here, before the
        ''' derived constructor's body.
        ''' </summary>
        Public Sub New(ByVal inflationSet As InflationSet)

            Me.New()

            Copy(inflationSet)

        End Sub

        ''' <summary>
        ''' Assigns the field directly, bypassing the overridable Name setter.
        ''' </summary>
        Public Sub New(ByVal name As String)

            Me.New()

            mName = name

        End Sub


        Public Sub New(ByVal source As Workspace.SourceBase)

            MyBase.new(source)

            Initialize()

        End Sub

        Public Sub New(ByVal name As String, ByVal source As Workspace.SourceBase)

            Me.New(source)

            mName = name

        End Sub

#End Region

    End Class
End Namespace
