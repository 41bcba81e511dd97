' Holds an options element whose category the application has no class for, so that it can be
' written back as it was read. LoadData copies every attribute into a name/value collection and
' turns each child element into a nested DummyOptions, recursing through the whole tree. SaveData
' writes the attributes first and then the nested instances in list order. Loading again into the
' same instance reuses nested entries by name instead of duplicating them.
Option Compare Text

Imports WeldeMex.Aceit.Util.Xml

Namespace Settings

    Friend Class DummyOptions
        Inherits OptionsBase

        ''' <summary>
        ''' Category and group are fixed at construction, and OptionsBase combines them into Key.
        ''' </summary>
        Private mCategory As String
        Private mGroup As String
        Private mOptionValues As System.Collections.Specialized.NameValueCollection = New System.Collections.Specialized.NameValueCollection
        ''' <summary>
        ''' Nested instances, one per child element seen; they outlive a single load and are saved
        ''' after the attributes.
        ''' </summary>
        Private mSubgroupList As ArrayList = New ArrayList

        Friend Sub New(ByVal category As String, ByVal group As String)
            mCategory = category
            mGroup = group
        End Sub

        Public Overrides ReadOnly Property Category() As String
            Get
                Return mCategory
            End Get
        End Property

        Public Overrides ReadOnly Property Group() As String
            Get
                Return mGroup
            End Get
        End Property

        Public ReadOnly Property Subgroups() As ArrayList
            Get
                Return mSubgroupList
            End Get
        End Property

        Public Overrides Sub LoadData(ByVal source As Xml.XmlDatabaseElement)

            If source Is Nothing Then
                Throw New ArgumentNullException("source")
            End If

            source.IsBuffered = True

            MyBase.LoadData(source)

            Try
                For Each attr As String In source.Attributes
                    ' NameValueCollection.Set replaces any existing value, so loading twice into
                    ' one instance keeps a single value per name.
                    mOptionValues.Set(attr, source.GetAttribute(attr))
                Next

                ' Work copy from which each existing subgroup is removed once matched, so two
                ' children with the same name map to one reused subgroup and one new one rather
                ' than both to the same object.
                Dim subList As ArrayList = New ArrayList(mSubgroupList)

                For Each child As Xml.XmlDatabaseElement In source
                    Dim option1 As DummyOptions = FindSubgroup(subList, child.Name)

                    If option1 IsNot Nothing Then
                        subList.Remove(option1)
                    Else
                        ' A new subgroup takes this instance's Key as its category; e.g. key
                        ' Grid.Main plus child Columns gives key Grid.Main.Columns.
                        option1 = New DummyOptions(Key, child.Name)
                        mSubgroupList.Add(option1)
                    End If

                    option1.LoadData(child)
                Next

            Catch ex As System.Xml.XmlException
                Throw New RethrownException(ex)
            Catch ex As Exception
                ' do not expose other exceptions (or are there any...)
            End Try

        End Sub

        Public Overrides Sub SaveData(ByVal destination As Xml.XmlDatabaseElement, ByVal o As Object)

            If destination Is Nothing Then
                Throw New ArgumentNullException("destination")
            End If

            destination.IsBuffered = True

            MyBase.SaveData(destination, o)

            For i As Integer = 0 To mOptionValues.Count - 1
                destination.WriteAttribute(mOptionValues.Keys(i), mOptionValues.Item(i))
            Next

            For Each opt As DummyOptions In mSubgroupList
                destination.WriteChild(opt.Group, opt, o)
            Next

        End Sub

        Private Function FindSubgroup(ByVal subgroupList As ArrayList, ByVal groupName As String) As DummyOptions

            For Each temp As DummyOptions In subgroupList
                ' Compared case-insensitively under Option Compare Text; the first match wins, and
                ' Nothing means no match.
                If temp.Group = groupName Then
                    Return temp
                End If
            Next

            Return Nothing

        End Function

    End Class

End Namespace
