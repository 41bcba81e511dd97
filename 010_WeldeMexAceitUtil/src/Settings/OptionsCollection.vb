' Holds all options objects of the application and persists them to one XML file. Load opens the
' file, checks for the Options root, records its Version and hands the first child named
' ElementName to LoadData. LoadData matches each category/group element to an existing instance,
' to one built by a factory registered for that category, or to a DummyOptions kept only to
' preserve the entry. Save rebuilds the file from scratch, and SaveData writes one element per
' category holding one child per group, dummies included. The constructor registers the
' FormOptions factory, so Forms entries load as FormOptions.
Option Compare Text

Imports System.IO
Imports System.Xml
Imports WeldeMex.Aceit.Util.Collections
Imports WeldeMex.Aceit.Util.Xml

Namespace Settings

    Public Class OptionsCollection
        Inherits IndexedCollection(Of OptionsBase)
        Implements IDbNode

        Public Delegate Function OptionsFactory(ByVal groupName As String) As OptionsBase

        Private Const VERSION_ATTRIBUTE As String = "Version"
        Private Const ROOT_TAG As String = "Options"

        Private mFileVersion As String
        ''' <summary>
        ''' Instances for entries that no factory handles; they are kept across loads and saved with
        ''' the real options, so unknown data is written back.
        ''' </summary>
        Private mDummyList As New List(Of OptionsBase)

        Public Sub New()
            Me.New(CStr(Nothing))
        End Sub

        Public Sub New(ByVal filePath As String)
            MyBase.New()
            Me.FilePath = filePath
            Me.OptionsFactories.Add(FormOptions.CategoryName, FormOptions.FormOptionsFactory)
        End Sub

        Public Property CurrentVersion As String = Nothing

        Public ReadOnly Property FileVersion As String
            Get
                ' An unset or empty file version falls back to CurrentVersion, which is the value
                ' Save then writes.
                If mFileVersion <> String.Empty Then
                    Return mFileVersion
                Else
                    Return Me.CurrentVersion
                End If
            End Get
        End Property

        Public Property ElementName As String = Nothing

        Public Property FileName As String = "user.xml"

        Public Property FilePath As String = Nothing

        ''' <summary>
        ''' Maps a category name, case-insensitively, to the function that builds an instance for
        ''' one group element of that category. Categories missing here load as DummyOptions.
        ''' </summary>
        Public ReadOnly Property OptionsFactories As New Dictionary(Of String, OptionsFactory)(StringComparer.OrdinalIgnoreCase)

        Public Overrides Function Add(ByVal options As OptionsBase) As Integer
            Environment.Application.Log.Append("Add options '{0}'", options.Key)
            Return MyBase.Add(options)
        End Function

        Public Sub Load()

            Dim s As Stream = Nothing

            Try
                Dim path As String = Strings.AutoSelect(Me.FilePath, Environment.Application.SettingsPath)
                Dim filespec As String = Files.JoinNameAndPath(path, Me.FileName)

                Environment.Application.Log.Append("Load options file '{0}'", filespec)
                Environment.Application.Log.Indent()

                Dim file As FileInfo = New FileInfo(filespec)
                ' A missing file throws here and the general catch swallows it, leaving the
                ' collection as it was; only XML errors are shown to the user.
                s = file.Open(FileMode.Open, FileAccess.Read)
                Dim db As XmlDatabase = New XmlDatabase(s, XmlDatabase.ModeEnum.Read, False)

                If db.RootElement.Name = ROOT_TAG Then
                    mFileVersion = db.RootElement.GetAttribute(VERSION_ATTRIBUTE)

                    Dim optionsFound As Boolean

                    For Each el As XmlDatabaseElement In db.RootElement
                        ' Only the first matching element is loaded, and the name comparison
                        ' ignores case under Option Compare Text.
                        If Not optionsFound AndAlso el.Name = Me.ElementName Then
                            optionsFound = True
                            Me.LoadData(el)
                        End If
                    Next
                End If

            Catch ex As XmlException
                Exceptions.Exception.Display(ex)
            Catch ex As Exception
            Finally
                Environment.Application.Log.Unindent()
                Environment.Application.Log.Append("End options file")
                If s IsNot Nothing Then
                    s.Close()
                End If
            End Try

        End Sub

        Public Sub Save()

            Dim path As String = Strings.AutoSelect(Me.FilePath, Environment.Application.SettingsPath)
            ' The directory is created before the file is opened, so saving into a settings folder
            ' that does not yet exist works.
            Directory.CreateDirectory(path)

            Dim s As Stream = Nothing

            Try
                Dim filespec As String = Files.JoinNameAndPath(path, Me.FileName)
                Environment.Application.Log.Append("Save options file '{0}'", filespec)
                Environment.Application.Log.Indent()
                ' FileMode.Create truncates any existing file, so the whole content comes from
                ' this collection.
                s = New FileStream(filespec, FileMode.Create)
                Dim db As XmlDatabase = New XmlDatabase(s, XmlDatabase.ModeEnum.Write, False)

                Try
                    db.RootElement.Open(ROOT_TAG)
                    db.RootElement.WriteAttribute(VERSION_ATTRIBUTE, Me.FileVersion)
                    ' The collection itself is passed as the node to write, under ElementName,
                    ' inside the Options root that carries the Version.
                    db.RootElement.WriteChild(Me.ElementName, Me, Me)
                Catch ex As XmlException
                    Exceptions.Exception.Display(ex)
                Finally
                    If db IsNot Nothing Then
                        db.Close()
                    End If
                End Try

            Finally
                Environment.Application.Log.Unindent()
                Environment.Application.Log.Append("End options file")
                If s IsNot Nothing Then
                    s.Close()
                End If
            End Try

        End Sub

        Friend Sub LoadData(ByVal source As XmlDatabaseElement) Implements IDbNode.LoadData

            If source Is Nothing Then
                Throw New ArgumentNullException("source")
            End If

            source.IsBuffered = True
            source.ReadToEnd()

            ' Work copies from which each existing object or dummy is removed once matched, so a
            ' repeated group element yields a second instance rather than reloading the first.
            Dim optionsList As New List(Of OptionsBase)(Me)
            Dim dummyList As New List(Of OptionsBase)(mDummyList)

            Try
                For Each group As XmlDatabaseElement In source
                    For Each instance As XmlDatabaseElement In group
                        ' Top-level elements are categories and their children are groups; e.g. a
                        ' child Main under an element Forms looks up category Forms, group Main.
                        Dim options As OptionsBase = OptionsBase.FindOptions(Of OptionsBase)(optionsList, group.Name, instance.Name)
                        If options IsNot Nothing Then
                            optionsList.Remove(options)
                            Environment.Application.Log.Append("Read options '{0}'", options.Key)
                        ElseIf OptionsFactories.ContainsKey(group.Name) Then
                            ' A factory that returns Nothing sends the entry to the dummy path
                            ' below.
                            options = OptionsFactories(group.Name).Invoke(instance.Name)
                            If options IsNot Nothing Then
                                Add(options)
                            End If
                        End If

                        If options Is Nothing Then
                            ' Look at dummy options. These represent
                            ' entries in the DB that are not understood
                            ' (by an older or newer version of the app). 
                            ' We need to keep them in the DB unmodified;
                            ' otherwise users may lose data if they
                            ' use a version older than one that remembers
                            ' options it doesn't understand.

                            options = OptionsBase.FindOptions(Of OptionsBase)(dummyList, group.Name, instance.Name)
                            If options IsNot Nothing Then
                                dummyList.Remove(options)
                            Else
                                options = New DummyOptions(group.Name, instance.Name)
                                mDummyList.Add(options)
                                Environment.Application.Log.Append("Dummy options '{0}'", options.Key)
                            End If
                        End If

                        ' Every element reaches a loaded object here, so its data is either
                        ' understood or kept for saving.
                        options.LoadData(instance)
                    Next
                Next

            Catch ex As XmlException
                Throw New RethrownException(ex)
            Catch ex As Exception
                ' do not expose other exceptions (or are there any...)
            End Try

        End Sub

        Friend Sub SaveData(ByVal destination As XmlDatabaseElement, ByVal o As Object) Implements IDbNode.SaveData

            If destination Is Nothing Then
                Throw New ArgumentNullException("destination")
            End If

            ' Real options come first and dummies after, so within a category the known groups are
            ' written before the dummies.
            Dim optionsList As New List(Of OptionsBase)(Me)
            optionsList.AddRange(mDummyList)

            ' Each pass takes the category of the first remaining entry, collects every remaining
            ' entry with that category and writes them as one element. E.g. categories Forms,
            ' Grid, Forms produce a Forms element with two children and then a Grid element.
            While optionsList.Count > 0
                Dim groupList As New ArrayList
                Dim categoryName As String = Nothing

                For Each options As OptionsBase In optionsList
                    Dim groupName As String = options.Category
                    ' A missing or empty category is written under General.
                    If groupName Is Nothing OrElse groupName.Length = 0 Then
                        groupName = "General"
                    End If
                    If groupList.Count = 0 OrElse categoryName = groupName Then
                        categoryName = groupName
                        groupList.Add(options)
                    End If
                Next

                For Each options As OptionsBase In groupList
                    optionsList.Remove(options)
                Next

                Dim element As XmlDatabaseElement = destination.AddChild()
                element.Open(categoryName)

                For Each options As OptionsBase In groupList
                    ' A failure while writing one group is swallowed, so the remaining groups are
                    ' still written and the element is still closed.
                    Try
                        Environment.Application.Log.Append("Write options '{0}'", options.Key)
                        element.WriteChild(options.Group, options, o)
                    Catch ex As Exception
                    End Try
                Next

                element.Close()
            End While

        End Sub

    End Class

End Namespace
