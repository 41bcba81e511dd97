' Remembers a window's position, size and state between runs and applies them to a Windows Forms
' form. Bind finds or creates the instance registered under the Forms category for a form id, and
' Attach then pushes the stored values onto the form. Attach also fills any missing value from the
' form and subscribes to its move, resize and close events, so the stored values keep tracking the
' form. LoadData and SaveData convert these values to and from element attributes, and any other
' attributes are kept in Data. Location, Size and WindowState each have a set flag, and each
' getter throws while its flag is clear.
Option Compare Text

Imports WeldeMex.Aceit.Util.Collections
Imports WeldeMex.Aceit.Util.Xml

Namespace Settings

    Public Class FormOptions
        Inherits OptionsBase

        Public Shared CategoryName As String = "Forms"

        Private mFormId As String
        Private mLocation As System.Drawing.Point
        Private mSize As System.Drawing.Size
        Private mWindowState As Windows.Forms.FormWindowState
        Private mData As NameValueCollection = New NameValueCollection
        Private mHasLocation As Boolean
        Private mHasSize As Boolean
        Private mCanResize As Boolean
        Private mHasWindowState As Boolean
        ''' <summary>
        ''' Builds a FormOptions from a group element name; OptionsCollection's constructor
        ''' registers it under CategoryName.
        ''' </summary>
        Private Shared _FormOptionsFactory As OptionsCollection.OptionsFactory = Function(groupName As String) New FormOptions(groupName)

        Public Shared ReadOnly Property FormOptionsFactory As OptionsCollection.OptionsFactory
            Get
                Return _FormOptionsFactory
            End Get
        End Property

        ''' <summary>
        ''' Returns Nothing and leaves the form untouched when the application has no options
        ''' collection. Otherwise an existing FormOptions under the same key is reused, so later
        ''' binds with the same id share one stored geometry.
        ''' </summary>
        Public Shared Function Bind(form As Windows.Forms.Form, formId As String) As FormOptions

            If form Is Nothing Then
                Throw New ArgumentNullException("form")
            End If

            Dim boundOptions As FormOptions = Nothing

            If Environment.Application.Options IsNot Nothing Then
                ' Spaces are stripped so the key matches the Group of an instance built by the
                ' constructor, which strips the same way; e.g. id "Main Window" gives key
                ' Forms.MainWindow.
                Dim strippedFormId = Strings.Strip(formId, " "c)
                Dim key As String = OptionsBase.CreateKey(CategoryName, strippedFormId)
                Dim existing As OptionsBase = Environment.Application.Options.Item(key)
                Dim current As FormOptions = Nothing

                ' An entry under this key that is not a FormOptions is treated as absent.
                If TypeOf existing Is FormOptions Then
                    current = DirectCast(existing, FormOptions)
                End If

                If current Is Nothing Then
                    current = New FormOptions(formId)
                    Environment.Application.Options.Add(current)
                End If

                current.Attach(form)
                boundOptions = current
            End If

            Return boundOptions

        End Function

        Public Sub New(ByVal formId As String)
            MyBase.New()
            mFormId = Strings.Strip(formId, " "c)
        End Sub

        Public Overrides ReadOnly Property Category() As String
            Get
                Return CategoryName
            End Get
        End Property

        Public Overrides ReadOnly Property Group() As String
            Get
                Return mFormId
            End Get
        End Property

        ''' <summary>
        ''' These values are set by their setters, by LoadData, by Attach or by the form events. The
        ''' has-flags record which values exist and also decide what SaveData writes.
        ''' </summary>
        Public Property Location() As System.Drawing.Point
            Get
                If mHasLocation Then
                    Return mLocation
                Else
                    Throw New InvalidOperationException("Location is not set.")
                End If
            End Get
            Set(ByVal Value As System.Drawing.Point)
                mLocation = Value
                mHasLocation = True
            End Set
        End Property

        Public Property Size() As System.Drawing.Size
            Get
                ' mCanResize is set only by Attach, so reading or writing Size before the form is
                ' attached throws, even when a size was loaded from file.
                If Not mCanResize Then
                    Throw New InvalidOperationException("Form is not resizable.")
                End If

                If Not mHasSize Then
                    Throw New InvalidOperationException("Size is not set.")
                End If

                Return mSize
            End Get
            Set(ByVal Value As System.Drawing.Size)
                If Not mCanResize Then
                    Throw New InvalidOperationException("Form is not resizable.")
                End If
                mSize = Value
                mHasSize = True
            End Set
        End Property

        Public Property WindowState() As Windows.Forms.FormWindowState
            Get
                If mHasWindowState Then
                    Return mWindowState
                Else
                    Throw New InvalidOperationException("WindowState is not set")
                End If
            End Get
            Set(ByVal Value As Windows.Forms.FormWindowState)
                mWindowState = Value
                mHasWindowState = True
            End Set
        End Property

        ''' <summary>
        ''' Holds attributes that are not geometry. SaveData writes each entry back as an attribute
        ''' and skips the collection when it is Nothing or empty.
        ''' </summary>
        Public Property Data() As NameValueCollection
            Get
                Return mData
            End Get
            Set(ByVal Value As NameValueCollection)
                mData = Value
            End Set
        End Property

        ''' <summary>
        ''' Stored values are applied before any handler is added, so the Location, Size and
        ''' WindowState changes made here do not feed back into this instance.
        ''' </summary>
        Public Sub Attach(ByVal form As Windows.Forms.Form)

            If mHasLocation Then
                ' A stored point is used only if it lies inside the working area of the screen
                ' nearest to it; a point off every current working area, e.g. on a detached
                ' monitor, falls back to the form's current location.
                If Windows.Forms.Screen.FromPoint(mLocation).WorkingArea.Contains(mLocation) Then
                    form.Location = mLocation
                Else
                    mLocation = form.Location
                    mHasLocation = True
                End If
            Else
                mLocation = form.Location
                mHasLocation = True
            End If

            ' Only Sizable and SizableToolWindow borders count as resizable. For any other border
            ' the stored size is cleared, so it is neither applied nor saved.
            If form.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable OrElse _
            form.FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow Then
                mCanResize = True
                If mHasSize Then
                    form.Size = mSize
                Else
                    mSize = form.Size
                    mHasSize = True
                End If
            Else
                mCanResize = False
                mHasSize = False
                mSize = New System.Drawing.Size
            End If

            If mHasWindowState Then
                form.WindowState = mWindowState
            Else
                mWindowState = form.WindowState
                mHasWindowState = True
            End If

            ' SizeChanged is watched only for resizable forms, which matches the rule in the Size
            ' setter.
            If mCanResize Then
                AddHandler form.SizeChanged, AddressOf OnFormSizeChanged
            End If
            AddHandler form.LocationChanged, AddressOf OnFormLocationChanged

            ' OnFormClosed removes all three handlers, so a closed form no longer writes into this
            ' instance.
            AddHandler form.Closed, AddressOf OnFormClosed

        End Sub

        Public Overrides Sub LoadData(ByVal source As Xml.XmlDatabaseElement)

            If source Is Nothing Then
                Throw New ArgumentNullException("source")
            End If

            source.IsBuffered = True

            MyBase.LoadData(source)

            Try
                For Each attr As String In source.Attributes
                    ' Attribute names match case-insensitively under Option Compare Text.
                    Select Case attr
                        Case "WindowState"
                            Try
                                ' Parsed through the element with Normal as the default. If
                                ' parsing fails, the state stays unset and Attach takes the form's
                                ' own state instead.
                                mWindowState = CType(source.GetAttribute(attr, Windows.Forms.FormWindowState.Normal, GetType(Windows.Forms.FormWindowState)), Windows.Forms.FormWindowState)
                                mHasWindowState = True
                            Catch ex As Exception
                            End Try
                        Case "Location", "Size"
                            Try
                                Dim t As String = source.GetAttribute(attr)

                                If t IsNot Nothing Then
                                    ' Both values are stored as two comma-separated integers,
                                    ' Location as X,Y and Size as Height,Width, the order SaveData
                                    ' writes them; e.g. Size "300,400" gives Height 300 and Width
                                    ' 400. Any other number of parts is ignored, and a non-numeric
                                    ' part leaves the flag clear.
                                    Dim st() As String = t.Split(","c)
                                    If st.Length = 2 AndAlso attr = "Location" Then
                                        mLocation.X = Integer.Parse(st(0))
                                        mLocation.Y = Integer.Parse(st(1))
                                        mHasLocation = True
                                    ElseIf st.Length = 2 AndAlso attr = "Size" Then
                                        mSize.Height = Integer.Parse(st(0))
                                        mSize.Width = Integer.Parse(st(1))
                                        mHasSize = True
                                    End If
                                End If
                            Catch ex As Exception
                            End Try
                        Case Else
                            Try
                                ' Any other attribute is kept in Data so that it round-trips
                                ' through SaveData.
                                mData(attr) = source.GetAttribute(attr)
                            Catch ex As Exception
                            End Try
                    End Select
                Next

                source.ReadToEnd()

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

            If mHasWindowState Then
                destination.WriteAttribute("WindowState", mWindowState.ToString())
            End If

            If mHasLocation Then
                ' Written in the X,Y form that LoadData splits on the comma.
                destination.WriteAttribute("Location", mLocation.X.ToString() + "," + mLocation.Y.ToString())
            End If

            ' A size loaded from file is written back unless a fixed-border form has been
            ' attached in this run.
            If mHasSize Then
                destination.WriteAttribute("Size", mSize.Height.ToString() + "," + mSize.Width.ToString())
            End If

            If mData IsNot Nothing AndAlso mData.Count > 0 Then
                For Each key As String In mData.Keys
                    destination.WriteAttribute(key, mData.Item(key))
                Next
            End If

        End Sub

        ''' <summary>
        ''' The window state is recorded on every move, but the location only while the state is
        ''' Normal, so a maximized or minimized position never replaces the restore position.
        ''' </summary>
        Private Sub OnFormLocationChanged(ByVal sender As Object, ByVal e As EventArgs)
            If TypeOf sender Is Windows.Forms.Form Then
                Dim form As Windows.Forms.Form = DirectCast(sender, Windows.Forms.Form)
                mWindowState = form.WindowState
                mHasWindowState = True
                If mWindowState = Windows.Forms.FormWindowState.Normal Then
                    mLocation = form.Location
                    mHasLocation = True
                End If
            End If
        End Sub

        ''' <summary>
        ''' As with location, only a size taken in the Normal state is kept.
        ''' </summary>
        Private Sub OnFormSizeChanged(ByVal sender As Object, ByVal e As EventArgs)
            If TypeOf sender Is Windows.Forms.Form Then
                Dim form As Windows.Forms.Form = DirectCast(sender, Windows.Forms.Form)
                mWindowState = form.WindowState
                mHasWindowState = True

                If mWindowState = Windows.Forms.FormWindowState.Normal Then
                    mSize = form.Size
                    mHasSize = True
                End If
            End If
        End Sub

        ''' <summary>
        ''' Unsubscribes through the sender, so this works for each form that the instance was
        ''' attached to.
        ''' </summary>
        Private Sub OnFormClosed(ByVal sender As Object, ByVal e As EventArgs)
            If TypeOf sender Is Windows.Forms.Form Then
                Dim form As Windows.Forms.Form = DirectCast(sender, Windows.Forms.Form)
                RemoveHandler form.LocationChanged, AddressOf OnFormLocationChanged
                RemoveHandler form.SizeChanged, AddressOf OnFormSizeChanged
                RemoveHandler form.Closed, AddressOf OnFormClosed
            End If
        End Sub

    End Class

End Namespace
