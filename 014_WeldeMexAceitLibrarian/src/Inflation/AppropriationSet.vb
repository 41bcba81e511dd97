' An inflation set for appropriations that adds a description, a table name, fiscal-year settings,
' a revision date and the library that holds it. Each scalar getter calls LoadSource before
' returning its field, so values are read from the source on first use. Each setter records the
' change in the properties tracker, so IsModified reports it alongside the base's own state. The
' fields go to XML through GetAttributes and come back through SetAttributes, and Clear resets
' them before each load. Move keeps library membership consistent, and the SigningKey setter
' passes the key on to each contained appropriation.
Option Compare Text

Imports System.Runtime.InteropServices

Imports Aceit = WeldeMex.Aceit
Imports Util = WeldeMex.Aceit.Util
Imports Collections = System.Collections
Imports Filtering = WeldeMex.Aceit.Util.Filtering


Namespace Inflation

    <Guid("8FE7B14A-F8F5-4D1F-B634-AC2F365BF32D"), _
     ComVisible(True)> _
    Public Class AppropriationSet
        Inherits AppropriationSetBase
        Implements IAppropriationSet, IRevision, IDescription, IInflationTableName


#Region "Private Member Variables"

        ''' <summary>
        ''' Owning library, changed only by Move and released on Dispose; Move uses it to find the
        ''' collection the set must leave.
        ''' </summary>
        Private mLibrary As Library
        ''' <summary>
        ''' Copy takes this from the source set, and Move sets it to False whenever the target is a
        ''' non-system InflationLibrary.
        ''' </summary>
        Private mIsSystem As Boolean
        Private mDescription As String
        Private mTable As String
        Private mIsFiscal As Boolean
        ''' <summary>
        ''' Read from XML only when the set is fiscal; after loading a non-fiscal set it stays at 0,
        ''' the value Clear gives it.
        ''' </summary>
        Private mStartMonth As Short
        Private mRevision As Date
        ''' <summary>
        ''' Records assignments made through the property setters. Copy, SetAttributes and Clear
        ''' write the fields directly and bypass it.
        ''' </summary>
        Private mPropertiesTracker As Util.Events.PropertiesTracker

#End Region


#Region "Public Properties"

        Public ReadOnly Property Library() As Library Implements IAppropriationSet.Library
            Get
                Return mLibrary
            End Get
        End Property


        Public ReadOnly Property IsSystem() As Boolean Implements IAppropriationSet.IsSystem
            Get
                Return mIsSystem
            End Get
        End Property


        Public Overrides Property SigningKey() As Util.Cryptography.ISigningKey
            Get
                Return MyBase.SigningKey
            End Get
            Set(ByVal value As Util.Cryptography.ISigningKey)
                MyBase.SigningKey = value

                ' Assign the signing key to the Appropriations
                For Each item As Appropriation In Appropriations
                    ' The key is reassigned when either side is Nothing or the Ids differ.
                    ' Clearing the set's key therefore clears every item's key, while an item that
                    ' already holds a key with the same Id keeps its own instance.
                    If (item.SigningKey Is Nothing) OrElse (SigningKey Is Nothing) OrElse _
                       (item.SigningKey.Id <> SigningKey.Id) Then
                        item.SigningKey = SigningKey
                    End If
                Next
            End Set
        End Property


        Public Overrides Property Name() As String Implements IAppropriationSet.Name
            Get
                Return MyBase.Name
            End Get
            Set(ByVal value As String)
                MyBase.Name = value
            End Set
        End Property


        Public Overloads Property Source() As Workspace.SourceBase Implements IAppropriationSet.Source
            Get
                Return MyBase.Source
            End Get
            Set(ByVal value As Workspace.SourceBase)
                MyBase.Source = value
            End Set
        End Property


        Public Overloads Property Description() As String _
            Implements IAppropriationSet.Description, _
                       IDescription.Value
            Get
                ' Ensures the attributes have been read from the source before the field is
                ' returned; the other scalar getters follow the same pattern.
                LoadSource()

                Return mDescription
            End Get
            Set(ByVal value As String)
                ' Assigning through the tracker rather than directly is what lets IsModified see
                ' the edit through HasModifiedValues.
                mPropertiesTracker.SetValue(mDescription, value)
            End Set
        End Property


        Public Overloads Property Table() As String _
            Implements IAppropriationSet.Table, _
                       IInflationTableName.Value
            Get
                LoadSource()

                Return mTable
            End Get
            Set(ByVal value As String)
                mPropertiesTracker.SetValue(mTable, value)
            End Set
        End Property


        Public Property IsFiscal() As Boolean Implements IAppropriationSet.IsFiscal
            Get
                LoadSource()

                Return mIsFiscal
            End Get
            Set(ByVal value As Boolean)
                mPropertiesTracker.SetValue(mIsFiscal, value)
            End Set
        End Property


        Public Property StartMonth() As Short Implements IAppropriationSet.StartMonth
            Get
                LoadSource()

                Return mStartMonth
            End Get
            Set(ByVal value As Short)
                mPropertiesTracker.SetValue(mStartMonth, value)
            End Set
        End Property


        Public Overloads Property Revision() As Date _
            Implements IAppropriationSet.Revision, _
                       IRevision.Value
            Get
                LoadSource()

                Return mRevision
            End Get
            Set(ByVal value As Date)
                mPropertiesTracker.SetValue(mRevision, value)
            End Set
        End Property


        Public Overrides ReadOnly Property Appropriations() As AppropriationCollection Implements IAppropriationSet.Appropriations
            Get
                Return MyBase.Appropriations
            End Get
        End Property


        Public Overrides ReadOnly Property IsModified() As Boolean Implements IAppropriationSet.IsModified
            Get
                ' Combines the base's item-level state with this set's own property edits; either
                ' one alone makes the set modified.
                Return MyBase.IsModified OrElse mPropertiesTracker.HasModifiedValues
            End Get
        End Property

#End Region


#Region "Protected Properties"

        Protected Overrides ReadOnly Property PropertiesTracker() As Util.Events.PropertiesTracker
            Get
                Return mPropertiesTracker
            End Get
        End Property

#End Region


#Region "Public Methods"

        ''' <summary>
        ''' Worked cases follow. System to system: the set is removed, re-added and keeps IsSystem.
        ''' System to non-system: it is removed, re-added and IsSystem becomes False. Non-system
        ''' InflationLibrary to system: the removal is skipped and the call throws. A target that is
        ''' not an InflationLibrary: the set only leaves the old library and mLibrary is repointed.
        ''' </summary>
        Public Sub Move(ByVal library As Library)

            ' Default means the old library was not an InflationLibrary, which the system check
            ' below treats as non-system.
            Dim _IsSystem As Util.TriState = Util.TriState.Default

            ' Save the IsSystem tag if the Library being moved 
            ' from is an InflationLibrary
            If (TypeOf mLibrary Is InflationLibrary) Then
                With CType(mLibrary, InflationLibrary)
                    ' Save the IsSystem tag of the Library set being moved
                    _IsSystem = Util.Convert.ToTriState(.IsSystem)

                    ' Remove from the old Library, unless the move into a system library is refused below
                    If Not ((TypeOf library Is InflationLibrary) AndAlso CType(library, InflationLibrary).IsSystem AndAlso Not .IsSystem) Then
                        ' This condition matches the case that throws below, so a refused move
                        ' never takes the set out of its old library.
                        .InflationSets.Remove(Me)
                    End If
                End With
            End If

            ' Add to the new Library
            If (TypeOf library Is InflationLibrary) Then
                With CType(library, InflationLibrary)
                    ' If we are moving to a non-system library...
                    If Not (.IsSystem) Then

                        ' A set moved into a non-system library loses its system flag, whatever it
                        ' came from.
                        mIsSystem = False

                        ' Add to the new library
                        .InflationSets.Add(Me)

                        ' If we are "moving" from and to a system library
                    ElseIf (.IsSystem) AndAlso (_IsSystem = Util.TriState.True) Then

                        ' Add to the new library
                        .InflationSets.Add(Me)

                    Else
                        ' The set is still in the old library's InflationSets, and mLibrary still
                        ' refers to the old library.
                        Throw New InvalidOperationException("Appropriations cannot be moved to system libraries from non-system libraries")
                    End If
                End With
            End If

            ' Set to the new Library
            mLibrary = library

        End Sub


        ''' <summary>
        ''' The base copies the name and appends cloned items. The appropriation fields are then
        ''' read through the source's properties, which load that source first, and are assigned
        ''' directly, bypassing the properties tracker. A source of another InflationSet type leaves
        ''' these fields as they were.
        ''' </summary>
        Public Overrides Sub Copy(ByVal inflationSet As InflationSet)

            MyBase.Copy(inflationSet)

            If (TypeOf inflationSet Is AppropriationSet) Then
                With CType(inflationSet, AppropriationSet)
                    mIsSystem = .IsSystem
                    mDescription = .Description
                    mTable = .Table
                    mIsFiscal = .IsFiscal
                    mStartMonth = .StartMonth
                    mRevision = .Revision
                End With
            End If

        End Sub


        Public Overrides Sub Commit() Implements IAppropriationSet.Commit

            MyBase.Commit()

        End Sub

#End Region


#Region "Protected Methods"

        ''' <summary>
        ''' Adds this set's fields to the base attributes. description, table and revision are
        ''' always set. is-fiscal and start-month are set only for a fiscal set, so a non-fiscal set
        ''' writes neither and reads back as not fiscal.
        ''' </summary>
        Protected Overrides Function GetAttributes() As Util.Xml.AttributesCollection

            Dim attributes As Util.Xml.AttributesCollection = MyBase.GetAttributes()

            attributes.Set("description", mDescription, True)
            attributes.Set("table", mTable, True)

            If (mIsFiscal) Then
                attributes.Set("is-fiscal", mIsFiscal, True, False)
                attributes.Set("start-month", mStartMonth, False, 1S, 12S)
            End If

            attributes.Set("revision", mRevision, True)

            Return attributes

        End Function


        ''' <summary>
        ''' A missing revision becomes Date.MinValue and a missing is-fiscal becomes False.
        ''' start-month is read only when fiscal; otherwise the Clear that runs before this during
        ''' loading leaves it at 0.
        ''' </summary>
        Protected Overrides Sub SetAttributes(ByVal attributes As Util.Xml.AttributesCollection)

            MyBase.SetAttributes(attributes)

            mDescription = attributes("description")
            mTable = attributes("table")
            mRevision = attributes("revision", Date.MinValue)
            mIsFiscal = attributes("is-fiscal", False)

            If (mIsFiscal) Then
                mStartMonth = attributes("start-month", 1S, 1S, 12S)
            End If

        End Sub


        ''' <summary>
        ''' Runs before new attributes are applied, so no value from an earlier load survives when
        ''' the new XML omits it.
        ''' </summary>
        Protected Overrides Sub Clear()

            MyBase.Clear()

            mDescription = Nothing
            mTable = Nothing
            mIsFiscal = False
            mStartMonth = Nothing
            mRevision = Date.MinValue

        End Sub


        ''' <summary>
        ''' Only the reference to the library is dropped; the set is not removed from that library's
        ''' InflationSets.
        ''' </summary>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)

            If (disposing) Then
                mLibrary = Nothing
            End If

            MyBase.Dispose(disposing)

        End Sub

#End Region

    End Class

End Namespace
