' Common base for every options group: subclasses name a category and a group, and the key built
' from them indexes the instance in OptionsCollection. The static FindOptions helpers return the
' first list entry of the requested type, optionally also matching category and group.
Option Compare Text

Imports WeldeMex.Aceit.Util.Collections
Imports WeldeMex.Aceit.Util.Xml

Namespace Settings

    Public MustInherit Class OptionsBase
        Inherits IndexedObjectBase
        Implements IDbNode

        ''' <summary>
        ''' Joins the two with a dot, e.g. Forms and Main gives Forms.Main. FormOptions.Bind uses
        ''' this to look up an entry without an instance.
        ''' </summary>
        Public Shared Function CreateKey(ByVal category As String, ByVal group As String) As String
            Return String.Format("{0}.{1}", category, group)
        End Function

        Public Shared Function FindOptions(Of T As OptionsBase)(ByVal list As IEnumerable(Of OptionsBase)) As T
            For Each options As OptionsBase In list
                If TypeOf options Is T Then
                    Return DirectCast(options, T)
                End If
            Next
            Return Nothing
        End Function

        Public Shared Function FindOptions(Of T As OptionsBase)(ByVal list As IEnumerable(Of OptionsBase), ByVal categoryName As String, ByVal groupName As String) As T
            For Each options As OptionsBase In list
                ' Names are compared case-insensitively under Option Compare Text, and Nothing is
                ' returned when no entry matches.
                If TypeOf options Is T AndAlso options.Category = categoryName AndAlso options.Group = groupName Then
                    Return DirectCast(options, T)
                End If
            Next
            Return Nothing
        End Function

        Protected Sub New()
        End Sub

        Public MustOverride ReadOnly Property Category As String
        Public MustOverride ReadOnly Property Group As String

        ''' <summary>
        ''' Cannot be overridden, so the index key always agrees with CreateKey(Category, Group).
        ''' </summary>
        Public NotOverridable Overrides ReadOnly Property Key As String
            Get
                Return CreateKey(Category, Group)
            End Get
        End Property

        ''' <summary>
        ''' Does nothing here; the overrides call it first and then read their own attributes.
        ''' </summary>
        Public Overridable Sub LoadData(ByVal source As Xml.XmlDatabaseElement) Implements IDbNode.LoadData

        End Sub

        Public Overridable Sub SaveData(ByVal destination As Xml.XmlDatabaseElement, ByVal o As Object) Implements IDbNode.SaveData

        End Sub

    End Class

End Namespace
