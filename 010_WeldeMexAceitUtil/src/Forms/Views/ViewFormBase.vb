' Base dialog form that hosts registered view containers and drives their views through a fixed
' lifecycle. On load it sets the current size as the minimum, centers the form, binds stored
' options under the id, and activates every registered view; on close it deactivates them. OK
' validates each view, then the form's own Validate, then Commit, and only then sets DialogResult
' OK. Containers must be registered before Load for their views to be activated. A client
' container, set once, enlarges the form when it grows.
Imports WeldeMex.Aceit.Util.Drawing
Imports WeldeMex.Aceit.Util.Settings


Namespace Forms.Views

    Partial Public Class ViewFormBase

        Public Sub New()
            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()

        End Sub


        Private mId As String
        Private mHelpProvider As HelpProvider
        Private mViewContainers As ArrayList = New ArrayList
        Private mClientContainer As Control
        Private mClientAreaGap As Size  'width and height of the form absent the client area


        ''' <summary>
        ''' The id is later passed to FormOptions.Bind on load; a Nothing or empty helpKeyword
        ''' leaves the help provider uncreated.
        ''' </summary>
        Public Sub New(ByVal id As String, ByVal helpKeyword As String)
            Me.New()
            mId = id
            If (Not helpKeyword Is Nothing) AndAlso (helpKeyword.Length > 0) Then
                Me.HelpKeyword = helpKeyword
            End If
        End Sub


        Public Sub New(ByVal caption As String, ByVal id As String, ByVal helpKeyword As String, ByVal smallIcon As Icon)
            Me.New(id, helpKeyword)
            MyBase.Text = caption
            ' Without a supplied icon, the small document icon is loaded instead.
            If Not smallIcon Is Nothing Then Me.Icon = smallIcon _
            Else Me.Icon = Icons.LoadIcon(Icons.SizeEnum.Small, IconEnum.Document)
        End Sub


        Public Property HelpKeyword() As String
            Get
                If mHelpProvider Is Nothing Then
                    Return Nothing
                Else
                    Return mHelpProvider.GetHelpKeyword(Me)
                End If
            End Get
            Set(ByVal Value As String)
                ' The first assignment creates the provider and later ones only change its
                ' keyword. The help button is enabled only if a provider exists afterwards.
                If mHelpProvider Is Nothing Then mHelpProvider = Help.GetHelpProvider(Me, Value) _
                Else mHelpProvider.SetHelpKeyword(Me, Value)
                ShowHelpButton.Enabled = (Not mHelpProvider Is Nothing)
            End Set
        End Property


        ''' <summary>
        ''' Defaults to True, so Cancel still commits unless a subclass turns this off.
        ''' </summary>
        Private mCommitOnCancel As Boolean = True

        Public Property CommitOnCancel() As Boolean
            Get
                Return mCommitOnCancel
            End Get
            Set(ByVal Value As Boolean)
                mCommitOnCancel = Value
            End Set
        End Property


        Protected Property ClientContainer() As Control
            Get
                Return mClientContainer
            End Get
            Set(ByVal Value As Control)
                ' Only the first non-null assignment takes effect. The gap is measured from the
                ' sizes at that moment, e.g. form 400x300 with container 380x240 gives a gap of
                ' 20x60.
                If (Not (Value Is Nothing)) AndAlso (mClientContainer Is Nothing) Then
                    mClientContainer = Value
                    mClientAreaGap = New Size(Width - ClientContainer.Width, Height - ClientContainer.Height)
                    AddHandler ClientContainer.Resize, AddressOf OnClientContainerResize
                End If
            End Set
        End Property


        Protected Overridable Sub OnFormLoad(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
            Try
                ' The size at load becomes the floor, so the user cannot shrink the form below its
                ' designed layout.
                MinimumSize = Me.Size
                CenterToScreen()
                If Not mId Is Nothing AndAlso mId.Length > 0 Then
                    FormOptions.Bind(Me, mId)
                End If
                For Each container As IViewContainer In mViewContainers
                    For Each view As View In container.Views
                        view.IsActive = True
                    Next
                Next
            Catch x As System.Exception
                Exceptions.Exception.Display(x)
            End Try
        End Sub


        Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
            Try
                For Each container As IViewContainer In mViewContainers
                    For Each view As View In container.Views
                        view.IsActive = False
                    Next
                Next
                MyBase.OnFormClosed(e)
            Catch x As System.Exception
                Exceptions.Exception.Display(x)
            End Try
        End Sub


        Private Sub OnClientContainerResize(ByVal sender As Object, ByVal e As EventArgs)
            If sender Is ClientContainer Then
                ' The form only grows, never shrinks: with a gap height of 60, a container resized
                ' to 500 high forces the form to at least 560.
                If Height < (ClientContainer.Height + mClientAreaGap.Height) Then Height = (ClientContainer.Height + mClientAreaGap.Height)
                If Width < (ClientContainer.Width + mClientAreaGap.Width) Then Width = (ClientContainer.Width + mClientAreaGap.Width)
            End If
        End Sub


        Private Sub OnOkay(ByVal sender As Object, ByVal e As EventArgs) Handles OkayButton.Click
            Try
                For Each container As IViewContainer In mViewContainers
                    For Each view As View In container.Views
                        ' When a view fails, its container is activated so the user sees the
                        ' offending view, and the rethrow ends both loops before Commit runs.
                        Try
                            view.Validate()
                        Catch x As System.Exception
                            container.Activate()
                            Throw x
                        End Try
                    Next
                Next
                ' Form-level checks run only after every view has passed; subclasses override this
                ' and Commit.
                Validate()
                Commit()
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Catch x As System.Exception
                WeldeMex.Aceit.Util.Exceptions.Exception.Display(x)
            End Try
        End Sub


        Private Sub OnCancel(ByVal sender As Object, ByVal e As EventArgs) Handles CloseButton.Click
            Try
                ' Any exception from Commit is discarded here, and the Finally still sets
                ' DialogResult Cancel.
                If CommitOnCancel Then Commit()
            Catch x As System.Exception
            Finally
                Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            End Try
        End Sub


        Private Sub OnShowHelp(ByVal sender As Object, ByVal e As EventArgs) Handles ShowHelpButton.Click
            Try
                If Not mHelpProvider Is Nothing Then
                    Help.ShowHelp(Me, mHelpProvider)
                End If
            Catch x As System.Exception
                Exceptions.Exception.Display(x)
            End Try
        End Sub


        Protected Sub RegisterContainer(ByVal container As IViewContainer)
            If container Is Nothing Then Throw New ArgumentNullException("container")
            mViewContainers.Add(container)
            ' Each registered container shares the form's ToolTip component.
            container.ToolTipProvider = ToolTip
        End Sub


        ''' <summary>
        ''' Empty hook that subclasses override to save their data; it is called by OK and, when
        ''' CommitOnCancel is set, by Cancel.
        ''' </summary>
        Protected Overridable Sub Commit()
        End Sub


        ''' <summary>
        ''' Empty hook that subclasses override to reject the OK; an exception thrown here stops
        ''' Commit and is displayed.
        ''' </summary>
        Protected Overridable Sub Validate()
        End Sub

    End Class

End Namespace
