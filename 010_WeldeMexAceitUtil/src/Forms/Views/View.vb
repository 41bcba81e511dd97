Option Compare Text

Namespace Forms.Views

    ''' <summary>
    ''' View
    ''' </summary>
    Public Class View

#Region "Properties/Datatypes/ReadOnly"
        '***************************************************************************************************
        '    Read Only Variables
        '***************************************************************************************************

        Protected Const GENERIC_HEIGHT As Integer = 24
        Protected Const CHECKBOX_HEIGHT As Integer = GENERIC_HEIGHT
        Protected Const RADIOBUTTON_HEIGHT = GENERIC_HEIGHT
        Protected Const LABEL_HEIGHT = GENERIC_HEIGHT

        ''' <summary>
        ''' These heights come from a fresh default instance of each control, so they follow the
        ''' default font rather than a fixed number.
        ''' </summary>
        Protected Shared ReadOnly COMBOBOX_HEIGHT As Integer = View.GetControlDefaultHeight(GetType(ComboBox))
        Protected Shared ReadOnly UPDOWN_HEIGHT As Integer = View.GetControlDefaultHeight(GetType(NumericUpDown))
        Protected Shared ReadOnly TEXTBOX_HEIGHT As Integer = View.GetControlDefaultHeight(GetType(TextBox))
        Protected Shared ReadOnly BUTTON_HEIGHT As Integer = View.GetControlDefaultHeight(GetType(Button))

        Protected Const ICONBUTTON_HEIGHT As Integer = GENERIC_HEIGHT
        Protected Const ICONBUTTON_WIDTH As Integer = GENERIC_HEIGHT

        '' Padding constants
        Protected Const STANDARD_PADDING As Integer = 16
        ''' <summary>
        ''' With STANDARD_PADDING at 16, this is 8, QUARTER_PADDING is 4 and OPTIONTEXT_PADDING is
        ''' 20.
        ''' </summary>
        Protected Const HALF_PADDING As Integer = STANDARD_PADDING \ 2
        Protected Const QUARTER_PADDING As Integer = HALF_PADDING \ 2
        Protected Const INDENT_PADDING As Integer = STANDARD_PADDING
        Protected Const OPTIONTEXT_PADDING As Integer = STANDARD_PADDING + 4

        ' DataGridView control constants
        Protected Const DATAGRID_ROWHEIGHT = 15


        Public Shared Property DefaultWidth As Integer
            Get
                ' GetCurrentMethod returns the accessor that is running, so the stored value is
                ' keyed by this getter or setter. Moving the call into a helper method would
                ' change the key.
                Return Environment.Application.GetProperty(Of Integer)(Reflection.MethodBase.GetCurrentMethod, 256, Nothing)
            End Get
            Set(ByVal value As Integer)
                Environment.Application.SetProperty(Of Integer)(Reflection.MethodBase.GetCurrentMethod, value, Nothing)
            End Set
        End Property

        Public Shared Property DefaultBottomPadding As Integer
            Get
                Return Environment.Application.GetProperty(Of Integer)(Reflection.MethodBase.GetCurrentMethod, HALF_PADDING, Nothing)
            End Get
            Set(ByVal value As Integer)
                Environment.Application.SetProperty(Of Integer)(Reflection.MethodBase.GetCurrentMethod, value, Nothing)
            End Set
        End Property

        Public Shared Property DefaultLeftAlign As AlignEnum
            Get
                Return Environment.Application.GetProperty(Of AlignEnum)(Reflection.MethodBase.GetCurrentMethod, AlignEnum.Column, Nothing)
            End Get
            Set(ByVal value As AlignEnum)
                Environment.Application.SetProperty(Of AlignEnum)(Reflection.MethodBase.GetCurrentMethod, value, Nothing)
            End Set
        End Property

        Public Shared Property DefaultRightAnchor As Boolean
            Get
                Return Environment.Application.GetProperty(Of Boolean)(Reflection.MethodBase.GetCurrentMethod, True, Nothing)
            End Get
            Set(value As Boolean)
                Environment.Application.SetProperty(Of Boolean)(Reflection.MethodBase.GetCurrentMethod, value, Nothing)
            End Set
        End Property

        Public Enum AlignEnum
            ''' <summary>
            ''' The negative values cannot collide with the pixel indents 0, 16, 32 and 48.
            ''' </summary>
            Label = -2
            Column = -1
            None = 0
            ''' <summary>
            ''' Indent values follow INDENT_PADDING, so changing that constant moves these values
            ''' too.
            ''' </summary>
            Indent = INDENT_PADDING
            Indent2 = INDENT_PADDING * 2
            Indent3 = INDENT_PADDING * 3
        End Enum

        ''' <summary>
        ''' A common mode that the view is set to in order to determine if and how it should
        ''' be displayed.
        ''' </summary>
        Public Enum ModeEnum
            [Container]
            [Composite]
        End Enum

#End Region 'Properties/#Region "Datatypes/ReadOnly

#Region "Static Housekeeping Methods"
        ''' <summary>
        ''' Static function to return the height of a Windows Control
        ''' class for a defined Windows Control type.
        ''' </summary>
        ''' <param name="controlType">Type object of the System.Windows.Forms.Control</param>
        ''' <returns>Integer value of the Controls Height</returns>
        Private Shared Function GetControlDefaultHeight(ByVal controlType As Type) As Integer
            Dim result As Integer

            ' Each type is created once, when the class is first used, and its default Height is
            ' read. A type that is not a Control gives 0.
            Dim tmp As Object = Activator.CreateInstance(controlType)
            If TypeOf tmp Is Control Then
                result = CType(tmp, Control).Height
            End If

            Return result

        End Function
        ''' <summary>
        ''' Convenience function to crosslink a view to more than one other view.  If crosslinking
        ''' is impossible, the operation will simply be ignored.
        ''' </summary>
        ''' <param name="views">Array of views to crosslink</param>
        Public Shared Sub CrosslinkViews(ByVal ParamArray views() As View)
            For Each currentView As View In views
                ' Each view receives the whole array, itself included. Link skips itself, so every
                ' view ends up linked to every other view.
                currentView.Link(views)
            Next
        End Sub
        ''' <summary>
        ''' Convenence function to crosslink views to a group of common views excluding specific views
        ''' </summary>
        Public Shared Sub CrosslinkViews(ByVal excluded() As View, ByVal ParamArray common() As View)
            Dim all = Array.Combine(Of View)(common, excluded)
            For Each v As View In all
                ' System.Array is spelled out because the bare name Array here binds to the type
                ' that provides Combine.
                If excluded IsNot Nothing AndAlso System.Array.IndexOf(excluded, v) >= 0 Then
                    ' This is excluded from updates -- it is only linked to the "common" views
                    v.Link(common)
                Else
                    ' crosslink to everything
                    v.Link(all)
                End If
            Next
        End Sub

        Public Shared Function GetTextPadding(ByVal container As Object, ByVal width As Integer) As String
            Dim result As String

            ' need a control to measure text with
            Dim control As Control = TryCast(container, Control)
            If control Is Nothing Then
                ' if none is specified use a completely cosmetic Panel
                control = New Panel
            End If

            Dim scaling As Double
            Dim pad As String
            Using g As Graphics = control.CreateGraphics()
                ' this multiplication accounts for the displaysettings of the screens
                scaling = Runtime.GetScreenScalingFactor(g)
                ' MeasureString skips trailing spaces by default, so a dot is measured after the
                ' spaces to make each added space count. Spaces are added one at a time until the
                ' scaled width of spaces plus dot reaches the target. If the dot alone already
                ' reaches it, no space is added and the result is Nothing, not an empty string.
                Do While CInt(g.MeasureString(pad & ".", control.Font).Width * scaling) < width
                    pad &= " "
                Loop
                result = pad
            End Using

            Return result

        End Function

        ''' <summary>
        ''' For a component that calls Me.Container.SetToolTip(Me.CaptionLabel, Me.STRING_TOOLTIP_CONTEXTUAL), padding should be set to 29 pixels.
        ''' </summary>
        Public Shared Function GetTextHeight(ByVal container As Object, ByVal text As String, ByVal width As Integer, ByVal padding As Integer) As Integer
            Dim result As Integer

            Dim height As Integer = View.GetTextHeight(container, text, width)

            ' Padding is added only to non-empty text, so an empty caption still yields 0. Height
            ' 15 with padding 29 gives 44.
            If height > 0 Then
                result = height + padding
            End If

            Return result

        End Function

        ''' <summary>
        ''' Compute how many vertical pixels are required to hold the provided string within the given width
        ''' </summary>
        ''' <param name="container">Control within which the text will be displayed</param>
        ''' <param name="text">String to measure</param>
        ''' <param name="width">Width of available present</param>
        ''' <returns>0 if the string is empty.  Else, the height of the control necessary to hold the string within the given width.</returns>
        Public Shared Function GetTextHeight(ByVal container As Object, ByVal text As String, ByVal width As Integer) As Integer
            Dim result As Integer
            Dim control As Control

            ' If no text exists, there is no height
            If text <> String.Empty Then

                control = TryCast(container, Control)
                If control Is Nothing Then
                    control = New Panel
                End If

                ' We need a graphics object for the container, so create one and then immediately dispose of it when finished.
                Using g As Graphics = control.CreateGraphics
                    ' MeasureString wraps at the given width, so the height grows with the number
                    ' of lines. Assigning the Double to Integer rounds to nearest with ties to
                    ' even: 14.5 gives 14 and 15.5 gives 16.
                    result = g.MeasureString(text, control.Font, width).Height * Runtime.GetScreenScalingFactor(g)
                End Using
            End If

            Return result

        End Function

        Public Shared Function GetTextWidth(ByVal container As Object, ByVal text As String, ByVal padding As Integer) As Integer
            Return View.GetTextWidth(container, text, padding, 0)
        End Function

        ''' <summary>
        ''' Compute the width of the text and apply padding but do not exceed the given maximum.
        ''' </summary>
        Public Shared Function GetTextWidth(ByVal container As Object, ByVal text As String, ByVal padding As Integer, ByVal maximum As Integer) As Integer
            Dim result As Integer

            Dim width As Integer = View.GetTextWidth(container, text)

            ' A maximum of 0 means no cap. For text width 50 and padding 20: maximum 60 gives 60,
            ' maximum 0 gives 70. Empty text returns the maximum itself, so a control with no text
            ' gets the whole allowed width.
            If width > 0 AndAlso maximum > 0 Then
                result = Math.Min(width + padding, maximum)
            ElseIf width > 0 Then
                result = width + padding
            Else
                result = maximum
            End If

            Return result
        End Function

        Public Shared Function GetTextWidth(ByVal container As Object, ByVal padding As Integer, ByVal ParamArray texts() As String) As Integer
            Dim result As Integer

            Dim width As Integer = 0
            For Each text As String In texts
                width = Math.Max(width, View.GetTextWidth(container, text))
            Next
            ' The widest text decides. If every text is empty the result is 0, with no padding
            ' added.
            If width > 0 Then
                result = width + padding
            End If

            Return result
        End Function

        ''' <summary>
        ''' Compute how many horizontal pixels are required to hold the provided string.
        ''' </summary>
        ''' <param name="container">Control within which the text will be displayed</param>
        ''' <param name="text">String to measure</param>
        ''' <returns>0 if the string is empty</returns>
        Public Shared Function GetTextWidth(ByVal container As Object, ByVal text As String) As Integer
            Dim result As Integer
            Dim control As Control

            ' If no text exists, there is no width
            If text <> String.Empty Then

                control = TryCast(container, Control)
                If control Is Nothing Then
                    control = New Panel
                End If

                ' We need a graphics object for the container, so create one and then immediately dispose of it when finished.
                Using g As Graphics = control.CreateGraphics
                    ' The implicit conversion to Integer rounds rather than truncates: a scaled
                    ' width of 40.6 gives 41.
                    result = g.MeasureString(text, control.Font).Width * Runtime.GetScreenScalingFactor(g)
                End Using
                If control IsNot container Then control.Dispose()
            End If

            Return result

        End Function


#End Region 'Static Housekeeping Methods

#Region "Members"
        '' Linked properties
        Public Event ViewChanged(ByVal sender As Object, ByVal e As EventArgs)
        Private mContainer As IViewContainer
        Private mWorkingArea As System.Drawing.Rectangle
        Private mCaption As String
        ''' <summary>
        ''' Events are enabled from construction, so ViewChange raises at once until DisableEvents
        ''' is called.
        ''' </summary>
        Private mAreEventsEnabled As Boolean = True
        Private mHasViewChanged As Boolean = False
        Private mIsActive As Boolean = False
        Private mVisible As Boolean = True
        Private mEnabled As Boolean = True
        ''' <summary>
        ''' Children are owned by this view, and each one has this view as its parent. Linked views
        ''' below are peers with no parent relation.
        ''' </summary>
        Private mViews As New List(Of View)
        Private mLinkedViews As New List(Of View)
        Private mParent As View
        ''' <summary>
        ''' The default is read when each view is constructed. Changing DefaultLeftAlign later does
        ''' not affect views that already exist.
        ''' </summary>
        Private mLeftAlign As AlignEnum = DefaultLeftAlign

#End Region 'Members

#Region "Constructors/Destructor"
        Protected Sub New()
            MyBase.New()
        End Sub
        Public Sub New(ByVal caption As String)
            mCaption = caption
        End Sub

        Public Sub New(ByVal caption As String, ByVal ParamArray views() As View)
            Me.New(caption)
            AddViews(views)
        End Sub

#End Region 'Constructors/Destructor

#Region "Properties/Overridables"
        Public ReadOnly Property Container As IViewContainer
            Get
                Return mContainer
            End Get
        End Property

        Public Property Caption As String
            Get
                ' If there is no container or a container with no caption, then ask the view for its caption.
                ' Otherwise the container should always know the captions.
                If mContainer IsNot Nothing Then
                    ' Once rendered, the container holds the caption, and mCaption has been
                    ' cleared by Render.
                    Return mContainer.Text
                Else
                    Return mCaption
                End If
            End Get
            Set(ByVal value As String)
                If mContainer IsNot Nothing Then
                    mContainer.Text = value
                Else
                    mCaption = value
                End If
            End Set
        End Property

        Public Overridable Property IsActive As Boolean
            Get
                Return mIsActive
            End Get
            Set(ByVal value As Boolean)
                mIsActive = value
            End Set
        End Property

        Public Overridable Property Visible As Boolean
            Get
                Return mVisible
            End Get
            Set(ByVal value As Boolean)
                mVisible = value

                ' If the container is a Form or a Control (something that could be
                ' a content page), then detach and reattach it from its parents
                ' collection in order to properly initialize it.
                If TypeOf (Container) Is Control AndAlso Parent IsNot Nothing Then
                    Dim c As Control = CType(Container, Control)
                    ' The container is added to the parent's controls only when it is not there
                    ' yet, so repeated Visible changes do not add it twice.
                    If Not Parent.Container.Controls.Contains(c) Then
                        Parent.Container.Controls.Add(c)
                    End If
                End If

                If Container IsNot Nothing Then
                    Container.Visible = value
                End If
            End Set
        End Property

        Public Overridable Property Enabled As Boolean
            Get
                Return mEnabled
            End Get
            Set(ByVal value As Boolean)
                mEnabled = value
                ' Children are updated recursively. In this class, controls only copy Enabled when
                ' they are created, so controls that already exist keep their old state.
                For Each v As View In Views
                    v.Enabled = value
                Next
            End Set
        End Property

        Public Overridable ReadOnly Property WorkingArea As System.Drawing.Rectangle
            Get
                Return mWorkingArea
            End Get
        End Property

        Public Property LeftAlign As AlignEnum
            Get
                Return mLeftAlign
            End Get
            Set(ByVal value As AlignEnum)
                mLeftAlign = value
            End Set
        End Property

        Public Overridable ReadOnly Property AnchorBottom() As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overridable ReadOnly Property AnchorRight() As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overridable ReadOnly Property CanFocus() As Boolean
            Get
                ' A view without children can never take focus unless an override says otherwise.
                For Each Child As View In mViews
                    If Child.CanFocus Then
                        Return True
                    End If
                Next
                Return False
            End Get
        End Property


        Public ReadOnly Property Views As View()
            Get
                ' A copy is returned, so callers cannot change the child list through it.
                Return mViews.ToArray
            End Get
        End Property

        Public ReadOnly Property Parent As View
            Get
                Return mParent
            End Get
        End Property

        Public ReadOnly Property AreEventsEnabled As Boolean
            Get
                Return mAreEventsEnabled
            End Get
        End Property

        Public ReadOnly Property HasViewChanged As Boolean
            Get
                Return mHasViewChanged
            End Get
        End Property

        Protected Overridable ReadOnly Property StandardWidth() As Integer
            Get
                Return DefaultWidth
            End Get
        End Property

        Protected Overridable ReadOnly Property StandardHeight() As Integer
            Get
                ' This is 24 plus 8, which is 32, while DefaultBottomPadding is unchanged.
                Return GENERIC_HEIGHT + DefaultBottomPadding
            End Get
        End Property

        Public ReadOnly Property LinkedViews As View()
            Get
                ' A copy is returned, so adding links goes only through Link.
                Return mLinkedViews.ToArray
            End Get
        End Property

#End Region 'Properties/Overridables

#Region "Methods"
        ''' <summary>
        ''' Compute the minimum size of the view given its contents.  This method is intended
        ''' to facilitate setting a form's MinimumSize property to ensure that a form will
        ''' be sized properly to render fully the contents of its views at launch.  Thus
        ''' implementers should not consider for this case MinimumSize causing a recursive effect.
        ''' The computed width and height are not inclusive of padding around the edges of the
        ''' view nor are they inclusive of the padding that several views (such as Numeric.vb)
        ''' automatically add at the child-view level.  Thus implementers of this method should
        ''' attempt to anticipate the padding which surrounds the view and its children.
        ''' By default this method returns a size such that only the bottom and right sides
        ''' are not anchored.</summary>
        ''' <returns>Minimum size of the view given its contents.</returns>
        Public Overridable Function GetMinimumSize() As Size
            Dim result As Size

            If Views.Length = 0 Then
                ' A view with no children uses DefaultWidth and 24 plus DefaultBottomPadding,
                ' which is 256 by 32 when nothing is stored.
                result = New Size(StandardWidth, StandardHeight)
            Else
                ' By default this treats the item as a column view even if it is actually
                ' a row view.  Implementers may override to provide sophisticated handling
                ' for row vs column views.
                result = New Size(0, 0)
                For Each view In Views
                    Dim size = view.GetMinimumSize
                    ' Children are treated as stacked vertically: widest width and summed heights.
                    ' Children of 100 by 32 and 200 by 40 give 200 by 72.
                    result = New Size(Math.Max(result.Width, size.Width), result.Height + size.Height)
                Next
            End If

            Return result

        End Function

        ''' <summary>
        ''' GetRequestedSize returns the Minimum Size of the contents of the View 
        ''' If the parent and child are both Anchored Right or Bottom, The Width (if Right is True)
        ''' or Height (if Bottom is True) is reported as zero.
        ''' </summary>
        Public Overridable Function GetRequestedSize() As Size
            ' Size is a structure, so zeroing fields of this local copy does not change what
            ' GetMinimumSize returns.
            Dim result = GetMinimumSize()

            If AnchorBottom Then
                result.Height = 0
            End If
            If AnchorRight Then
                ' AnchorRight is True in the base class, so a plain view reports width 0 and takes
                ' its width from the anchor.
                result.Width = 0
            End If

            Return result

        End Function

        ''' <summary>
        ''' Populate the container with this view.
        ''' 
        ''' This method must be overridden by all sub-classes and both
        ''' initialize their controls in a manner consistent with these
        ''' settings and re-size the working area to fit the controls.
        ''' 
        ''' It is the fiduciary of this function to create the UI elements
        ''' onto the parent control.  This function might be called more than
        ''' once by the parent.
        ''' 
        ''' Overrides of this function should always be sure to call the base class
        ''' function FIRST.  The base class operates on the working area but does
        ''' not advance or reset its position.
        ''' </summary>
        ''' <param name="container">Container onto which the view will be rendered</param>
        Public Overridable Sub Render(ByVal container As IViewContainer)

            If container IsNot Nothing Then
                ' A view binds to one container only. A second Render with a non-null container
                ' throws. A Nothing container is ignored and leaves the view unbound.
                If mContainer Is Nothing Then
                    mContainer = container
                    ' The working area is copied once here. Later changes to the container's
                    ' working area are not seen by the Create methods.
                    mWorkingArea = mContainer.GetWorkingArea
                    ' After this the caption lives only in the container, and the Caption property
                    ' reads and writes it there.
                    If mCaption IsNot Nothing Then
                        mContainer.Text = mCaption
                        mCaption = Nothing
                    End If
                Else
                    Throw New InvalidOperationException("The view is already rendered")
                End If
            End If

        End Sub

        ''' <summary>
        ''' Validate the content of the view's inputs.  Each overridden method
        ''' should consider its own inputs and set itself valid/invalid appropriately.
        ''' The function should also call each child to be sure that each
        ''' child is evaluated.
        ''' </summary>
        Public Overridable Sub Validate()
            '' Do nothing in the base class.
            '' This method is here it overridden in sub-classes.

        End Sub

        ''' <summary>
        ''' Refresh the contents of the view.  Each overridden method
        ''' should update its own UI elements and call each child to be
        ''' sure that each child is refreshed.
        ''' </summary>
        Public Overridable Sub Refresh()
            '' Do nothing in the base class.
            '' This method is here it overridden in sub-classes.
        End Sub


        ''' <summary>
        ''' Link the current view to the views provided.  All views
        ''' linked in this manner should raise the changed event in
        ''' the current view.
        ''' 
        ''' Implementers should call this function on all linked views
        ''' immediately.
        ''' 
        ''' If the view is already linked to one of the views provided
        ''' there is no ill-effect.  Only unique views will be added
        ''' to the linked views.
        ''' </summary>
        ''' <param name="views">Views to link to the current view</param>
        Public Overridable Function Link(ByVal ParamArray views() As View) As Boolean
            Dim result As Boolean

            If views Is Nothing OrElse views.Length = 0 Then
                result = False
            Else

                ' change the result to true if any of the views link
                result = False

                ' Link to all child objects, not just the ones specified
                ' This call can fail if the view is this view, or a linked
                ' view.  Its not smooth, but we don't need to fail the
                ' entire link sequence when this happens.
                If mViews.Count > 0 Then
                    ' Every child receives the same array, including any entry that is the child
                    ' itself or its parent. Each child drops itself through the check below, and
                    ' failures in a child do not stop the rest.
                    For Each v As View In mViews
                        Try
                            If v.Link(views) Then
                                result = True
                            End If
                        Catch nse As NotSupportedException
                        Catch ioe As InvalidOperationException
                        End Try
                    Next
                End If

                ' Add the child views to the linked views and publish them as
                ' linked to the parent.  If we encounter a failure along the
                ' way, just ignore the view and keep merrily adding views
                For Each v As View In views
                    Try
                        ' Exclude null, duplicate, and ourself
                        If v IsNot Me AndAlso v IsNot Nothing AndAlso Not mLinkedViews.Contains(v) Then

                            ' Add this to our list of Views
                            mLinkedViews.Add(v)

                            ' This is a new link, do derived actions
                            ' This can fail too -- just quietly ignore those failures
                            If OnViewLinking(v) Then
                                result = True
                            End If

                        End If

                    Catch nse As NotSupportedException
                    Catch ioe As InvalidOperationException
                    End Try
                Next
            End If

            ' True only when a child or OnViewLinking reported True. In the base class
            ' OnViewLinking returns False, so a plain view returns False even when it added new
            ' links.
            Return result
        End Function


        ''' <summary>
        ''' Return an object of a specific type, already linked to the current view.
        ''' Use shallow checking by default (top level linked views only).
        ''' </summary>
        ''' <typeparam name="T">View type to find</typeparam>
        ''' <returns>Linked view of the specified type, or null if not found.</returns>
        Public Function GetLinkedView(Of T As View)() As T
            Return GetLinkedView(Of T)(Nothing, False)
        End Function

        ''' <summary>
        ''' Return an object of a specific type, already linked to the current view.
        ''' Use shallow checking by default (top level linked views only).
        ''' </summary>
        ''' <typeparam name="T">View type to find</typeparam>
        ''' <param name="caption">caption of the view -- use the first linked view which starts with the string</param>
        ''' <returns>Linked view of the specified type, or null if not found.</returns>
        Public Function GetLinkedView(Of T As View)(ByVal caption As String) As T
            Return GetLinkedView(Of T)(caption, False)
        End Function

        ''' <summary>
        ''' Return an object of a specific type, already linked to the current view.
        ''' Use shallow checking by default (top level linked views only).
        ''' </summary>
        ''' <typeparam name="T">View type to find</typeparam>
        ''' <param name="captions">captions of the views -- use the first caption in the array
        ''' for which a linked view of the type is found.</param>
        ''' <returns>Linked view of the specified type, or null if not found.</returns>
        Public Function GetLinkedView(Of T As View)(ByVal ParamArray captions() As String) As T
            Dim result As T
            For Each caption As String In captions
                ' Each caption is tried as a prefix only (exactMatch False), in array order. An
                ' empty array returns Nothing.
                result = Me.GetLinkedView(Of T)(caption, False)
                If result IsNot Nothing Then
                    Exit For
                End If
            Next

            Return result
        End Function

        ''' <summary>
        ''' Return an object of a specific type, already linked to the current view.
        ''' Use shallow checking by default (top level linked views only).
        ''' </summary>
        ''' <typeparam name="T">View type to find</typeparam>
        ''' <param name="exactMatch">If true, a linked view whose caption exactly matches the input caption is accepted as well.</param>
        ''' <param name="caption">caption of the view -- use the first linked view whose caption starts with the input caption</param>
        ''' <returns>Linked view of the specified type, or null if not found.</returns>
        Public Function GetLinkedView(Of T As View)(ByVal caption As String, ByVal exactMatch As Boolean) As T
            Dim result As T

            For Each v As View In mLinkedViews

                If TypeOf v Is T Then
                    ' With Option Compare Text, = compares case-insensitively, so exactMatch
                    ' accepts "width" for "Width". StartsWith below ignores Option Compare and
                    ' stays case-sensitive and culture-aware.
                    If exactMatch AndAlso v.Caption = caption Then
                        result = v
                        Exit For
                    End If
                    ' Under VB string comparison, Nothing equals String.Empty. A Nothing caption
                    ' therefore also returns the first linked view of type T, which is what the
                    ' parameterless overload relies on.
                    If caption = String.Empty Then
                        'Return first type match
                        result = v
                        Exit For
                    End If
                    If v.Caption IsNot Nothing AndAlso v.Caption.StartsWith(caption) Then
                        result = v
                        Exit For
                    End If
                End If
            Next

            ' If we match none of the candidates by caption, we'll return null
            Return result

        End Function

        ''' <summary>
        ''' Set focus to the view, if possible
        ''' </summary>
        Public Overridable Sub SetFocus()
            ' Focus goes to the first child in add order that can take it, descending depth-first
            ' through that child.
            For Each c As View In mViews
                If c.CanFocus Then
                    c.SetFocus()
                    Return
                End If
            Next
        End Sub

        ''' <summary>
        ''' Called when a view was successfully caught up to the current view.
        ''' </summary>
        ''' <param name="view">View that was caught up with the current view.</param>
        ''' <returns>True if the call was handled (and anything needs to update as a result). False otherwise.</returns>
        ''' <remarks>Implementers will have to re-wire their event code when this function is invoked.</remarks>
        Protected Overridable Function OnViewLinking(ByVal view As View) As Boolean
            Return False
        End Function


        ''' <summary>
        ''' Add a view to the current view so that the child view's refresh
        ''' and validate code will be called when the parent view's code is
        ''' invoked.
        ''' </summary>
        ''' <param name="view">View to be added.  If the view is Nothing, no operation is
        ''' performed.  Duplicate and self-references are a no-operation.</param>
        Protected Function AddView(ByVal view As View) As View
            Dim result As View

            ' A view that already has a parent is refused and Nothing is returned. This makes a
            ' repeated add a no-op and stops a view from being moved under a second parent.
            If view IsNot Nothing AndAlso view.mParent Is Nothing Then
                mViews.Add(view)
                view.mParent = Me
                result = view
            End If

            Return result

        End Function

        ''' <summary>
        ''' Add a collection of views to the current view so that each
        ''' child view will be called when the parent view is activated
        ''' </summary>
        ''' <param name="views">Views to be added.  If the view is Nothing, no operation is
        ''' performed.  Duplicate and self-references are a no-operation.</param>
        Protected Function AddViews(ByVal ParamArray views() As View) As View
            Dim last As View
            If views IsNot Nothing Then
                For Each view In views
                    last = AddView(view)
                Next
            End If
            Return last
        End Function

        Protected Sub SetToolTip(ByVal control As Control, ByVal caption As String)
            If mContainer IsNot Nothing AndAlso mContainer.ToolTipProvider IsNot Nothing Then
                ' This does nothing before Render or when the container has no tooltip provider.
                mContainer.ToolTipProvider.SetToolTip(control, caption)
            End If
        End Sub

        Protected Function CreateRadioButton(ByVal text As String) As RadioButton
            Return Me.CreateRadioButton(text, mWorkingArea.Top, mWorkingArea.Left)
        End Function

        Protected Function CreateRadioButton(ByVal text As String, ByVal top As Integer) As RadioButton
            Return Me.CreateRadioButton(text, top, mWorkingArea.Left)
        End Function

        Protected Function CreateRadioButton(ByVal text As String, ByVal top As Integer, ByVal left As Integer) As RadioButton
            ' Width is text width plus 20, capped at the space right of left. For an area with
            ' Left 10 and Width 300 and left 50, the cap is 260. Empty text takes the full 260.
            Return Me.CreateRadioButton(text, top, left, Me.GetTextWidth(Me.Container, text, OPTIONTEXT_PADDING, mWorkingArea.Width - (left - mWorkingArea.Left)))
        End Function

        Protected Function CreateRadioButton(ByVal text As String, ByVal top As Integer, ByVal left As Integer, ByVal width As Integer) As RadioButton
            Dim radioButton As New RadioButton()
            radioButton.Enabled = Me.Enabled
            ' Passing TriState.False, not Default, keeps option buttons from anchoring right even
            ' when DefaultRightAnchor is True.
            radioButton.Anchor = Me.GetAnchor(TriState.False, TriState.False)
            radioButton.Size = New Size(width, RADIOBUTTON_HEIGHT)
            radioButton.Location = New Point(left, top)
            radioButton.Text = text
            ' This needs Render to have run first, since mContainer is dereferenced here.
            mContainer.Controls.Add(radioButton)
            Return radioButton
        End Function

        Protected Function CreateCheckBox(ByVal text As String) As CheckBox
            Return Me.CreateCheckBox(text, mWorkingArea.Top, mWorkingArea.Left)
        End Function

        Protected Function CreateCheckBox(ByVal text As String, ByVal top As Integer) As CheckBox
            Return Me.CreateCheckBox(text, top, mWorkingArea.Left)
        End Function

        Protected Function CreateCheckBox(ByVal text As String, ByVal top As Integer, ByVal left As Integer) As CheckBox
            ' Unlike the option button, empty text measures 0 here, so the width is Min(20,
            ' remaining) rather than the full remaining width.
            Return Me.CreateCheckBox(text, top, left, Math.Min(Me.GetTextWidth(Me.Container, text) + OPTIONTEXT_PADDING, mWorkingArea.Width - (left - mWorkingArea.Left)))
        End Function

        Protected Function CreateCheckBox(ByVal text As String, ByVal top As Integer, ByVal left As Integer, ByVal width As Integer) As CheckBox
            Dim checkBox As New CheckBox()
            checkBox.Enabled = Me.Enabled
            checkBox.Anchor = Me.GetAnchor(TriState.False, TriState.False)
            checkBox.Size = New Size(width, CHECKBOX_HEIGHT)
            checkBox.Location = New Point(left, top)
            checkBox.Text = text
            mContainer.Controls.Add(checkBox)
            Return checkBox
        End Function

        Protected Function CreateTextBox() As TextBox
            Return Me.CreateTextBox(String.Empty, mWorkingArea.Top, mWorkingArea.Left, mWorkingArea.Width)
        End Function

        Protected Function CreateTextBox(ByVal text As String) As TextBox
            Return Me.CreateTextBox(text, mWorkingArea.Top, mWorkingArea.Left)
        End Function

        Protected Function CreateTextBox(ByVal text As String, ByVal top As Integer) As TextBox
            Return Me.CreateTextBox(text, top, mWorkingArea.Left)
        End Function

        Protected Function CreateTextBox(ByVal text As String, ByVal top As Integer, ByVal left As Integer) As TextBox
            ' Padding is 0, so the box fits the initial text exactly. Empty text makes it span the
            ' rest of the working area.
            Return Me.CreateTextBox(mContainer.Controls, text, top, left, Me.GetTextWidth(Me.Container, text, 0, mWorkingArea.Width - (left - mWorkingArea.Left)))
        End Function

        Protected Function CreateTextBox(ByVal text As String, ByVal top As Integer, ByVal left As Integer, ByVal width As Integer) As TextBox
            Return Me.CreateTextBox(mContainer.Controls, text, top, left, width)
        End Function

        Protected Function CreateTextBox(ByVal text As String, ByVal top As Integer, ByVal left As Integer, ByVal width As Integer, ByVal height As Integer) As TextBox
            Return Me.CreateTextBox(mContainer.Controls, text, top, left, width, height)
        End Function

        Protected Function CreateTextBox(ByVal controls As Control.ControlCollection, ByVal text As String, ByVal top As Integer, ByVal left As Integer, ByVal width As Integer) As TextBox
            Return Me.CreateTextBox(controls, text, top, left, width, TEXTBOX_HEIGHT)
        End Function

        Protected Function CreateTextBox(ByVal controls As Control.ControlCollection, ByVal text As String, ByVal top As Integer, ByVal left As Integer, ByVal width As Integer, ByVal height As Integer) As TextBox
            Dim textBox As New TextBox()
            textBox.Enabled = Me.Enabled
            ' Any height above the default single-line height switches the box to multiline, since
            ' a single-line TextBox keeps its own height.
            textBox.Multiline = (height > TEXTBOX_HEIGHT)
            textBox.Anchor = Me.GetAnchor(TriState.False, TriState.Default)
            textBox.Size = New Size(width, height)
            textBox.Location = New Point(left, top)
            textBox.Text = text
            controls.Add(textBox)
            Return textBox
        End Function

        Protected Function CreateComboBox() As AssociativeComboBox
            Return Me.CreateComboBox(mContainer.Controls, Nothing, mWorkingArea.Top, mWorkingArea.Left, mWorkingArea.Width)
        End Function

        Protected Function CreateComboBox(ByVal textDelegate As Strings.StringConversionDelegate) As AssociativeComboBox
            Return Me.CreateComboBox(Me.Container.Controls, textDelegate, mWorkingArea.Top, mWorkingArea.Left, mWorkingArea.Width)
        End Function

        Protected Function CreateComboBox(ByVal textDelegate As Strings.StringConversionDelegate, ByVal top As Integer) As AssociativeComboBox
            Return Me.CreateComboBox(Me.Container.Controls, textDelegate, top, mWorkingArea.Left, mWorkingArea.Width)
        End Function

        Protected Function CreateComboBox(ByVal textDelegate As Strings.StringConversionDelegate, ByVal top As Integer, ByVal left As Integer) As AssociativeComboBox
            Return Me.CreateComboBox(Me.Container.Controls, textDelegate, top, left, mWorkingArea.Width - (left - mWorkingArea.Left))
        End Function

        Protected Function CreateComboBox(ByVal textDelegate As Strings.StringConversionDelegate, ByVal top As Integer, ByVal left As Integer, ByVal width As Integer) As AssociativeComboBox
            Return Me.CreateComboBox(Me.Container.Controls, textDelegate, top, left, width)
        End Function

        Protected Function CreateComboBox(ByVal controls As Control.ControlCollection, ByVal textDelegate As Strings.StringConversionDelegate, ByVal top As Integer, ByVal left As Integer, ByVal width As Integer) As AssociativeComboBox
            Dim comboBox As New AssociativeComboBox(textDelegate)
            comboBox.Enabled = Me.Enabled
            comboBox.Anchor = Me.GetAnchor(TriState.False, TriState.Default)
            comboBox.Size = New Size(width, COMBOBOX_HEIGHT)
            comboBox.Location = New Point(left, top)
            ' DropDownList lets the user only pick listed items and not type free text.
            comboBox.DropDownStyle = ComboBoxStyle.DropDownList
            comboBox.ItemHeight = 13
            controls.Add(comboBox)
            Return comboBox
        End Function

        Protected Function CreateNumericUpDown() As NumericUpDownEx
            Return CreateNumericUpDown(mWorkingArea.Top, mWorkingArea.Left, mWorkingArea.Width)
        End Function
        Protected Function CreateNumericUpDown(ByVal limits As MinMax) As NumericUpDownEx
            Return CreateNumericUpDown(limits, mWorkingArea.Top, mWorkingArea.Left, mWorkingArea.Width)
        End Function

        ''' <summary>
        ''' Must specify a top value since default returns the container working area which is linked to display the current view
        ''' </summary>
        Protected Function CreateNumericUpDown(ByVal top As Integer) As NumericUpDownEx
            Return CreateNumericUpDown(top, mWorkingArea.Left, mWorkingArea.Width)
        End Function

        Protected Function CreateNumericUpDown(ByVal limits As MinMax, ByVal top As Integer) As NumericUpDownEx
            Return CreateNumericUpDown(limits, top, mWorkingArea.Left, mWorkingArea.Width)
        End Function

        ''' <summary>
        ''' Must specify a top and left value since default returns the container working area which is linked to display the current view
        ''' </summary>
        Protected Function CreateNumericUpDown(ByVal top As Integer, ByVal left As Integer) As NumericUpDownEx
            ' The width runs from left to the right edge of the working area, the same as Width
            ' minus (left minus Left).
            Return CreateNumericUpDown(top, left, mWorkingArea.Right - left)
        End Function

        Protected Function CreateNumericUpDown(ByVal limits As MinMax, ByVal top As Integer, ByVal left As Integer) As NumericUpDownEx
            Return CreateNumericUpDown(limits, top, left, mWorkingArea.Right - left)
        End Function

        Protected Function CreateNumericUpDown(ByVal top As Integer, ByVal left As Integer, ByVal width As Integer) As NumericUpDownEx
            ' With no limits, the range is 0 to 100 with step 1 and no decimals.
            Return CreateNumericUpDown(New MinMax(0D, 100D), top, left, width)
        End Function

        Protected Function CreateNumericUpDown(ByVal limits As MinMax, ByVal top As Integer, ByVal left As Integer, ByVal width As Integer) As NumericUpDownEx
            Dim numericUpDown As New NumericUpDownEx()
            numericUpDown.Enabled = Me.Enabled
            numericUpDown.Anchor = Me.GetAnchor(TriState.False, TriState.Default)
            numericUpDown.Size = New Size(width, UPDOWN_HEIGHT)
            numericUpDown.Location = New Point(left, top)
            ' Only Min and Max of limits are applied here. Increment and Decimals are not copied
            ' to the control.
            numericUpDown.Minimum = limits.Min
            numericUpDown.Maximum = limits.Max
            numericUpDown.ResetText()
            mContainer.Controls.Add(numericUpDown)
            Return numericUpDown
        End Function

        Protected Function CreateLabel(ByVal text As String) As Label
            Return Me.CreateLabel(mContainer.Controls, text, mWorkingArea.Top, mWorkingArea.Left)
        End Function

        Protected Function CreateLabel(ByVal text As String, ByVal top As Integer) As Label
            Return Me.CreateLabel(mContainer.Controls, text, top, mWorkingArea.Left)
        End Function
        Protected Function CreateLabel(ByVal text As String, ByVal top As Integer, ByVal left As Integer) As Label
            Return Me.CreateLabel(mContainer.Controls, text, top, left)
        End Function

        Protected Function CreateLabel(ByVal controls As Control.ControlCollection, ByVal text As String, ByVal top As Integer, ByVal left As Integer) As Label
            ' 4 pixels of padding keep the measured text from touching the label edge. The width
            ' is capped at the space right of left.
            Return Me.CreateLabel(controls, text, top, left, Me.GetTextWidth(Me.Container, text, 4, mWorkingArea.Width - (left - mWorkingArea.Left)))
        End Function

        Protected Function CreateLabel(ByVal text As String, ByVal top As Integer, ByVal left As Integer, ByVal width As Integer) As Label
            Return Me.CreateLabel(mContainer.Controls, text, top, left, width)
        End Function

        Protected Function CreateLabel(ByVal controls As Control.ControlCollection, ByVal text As String, ByVal top As Integer, ByVal left As Integer, ByVal width As Integer) As Label
            Dim textLabel As New Label()
            textLabel.Enabled = Me.Enabled
            textLabel.Anchor = Me.GetAnchor(TriState.False, TriState.False)
            ' The label is at least 24 high and grows to the wrapped text height at this width. A
            ' one-line height of 15 gives 24, and three lines measuring 45 give 45.
            textLabel.Size = New Size(width, Math.Max(Me.GetTextHeight(Me.Container, text, width), LABEL_HEIGHT))
            textLabel.Location = New Point(left, top)
            textLabel.Text = text
            textLabel.TextAlign = ContentAlignment.MiddleLeft
            controls.Add(textLabel)
            Return textLabel
        End Function

        Protected Function CreateIconButton(ByVal image As Image, ByVal anchor As AnchorStyles) As Button
            Return Me.CreateIconButton(image, anchor, mWorkingArea.Top, mWorkingArea.Left)
        End Function

        Protected Function CreateIconButton(ByVal image As Image, ByVal anchor As AnchorStyles, ByVal top As Integer) As Button
            Return Me.CreateIconButton(image, anchor, top, mWorkingArea.Left)
        End Function

        Protected Function CreateIconButton(ByVal image As Image, ByVal anchor As AnchorStyles, ByVal top As Integer, ByVal left As Integer) As Button
            Dim iconButton As New Button()
            iconButton.Enabled = Me.Enabled
            ' The anchor is used as given rather than going through GetAnchor, so
            ' DefaultRightAnchor has no effect on icon buttons.
            iconButton.Anchor = anchor
            iconButton.Size = New Size(ICONBUTTON_WIDTH, ICONBUTTON_HEIGHT)
            iconButton.Location = New Point(left, top)
            iconButton.Image = image
            ' This overrides the Enabled value set above, so an icon button always starts disabled
            ' whatever the view's state.
            iconButton.Enabled = False
            mContainer.Controls.Add(iconButton)
            Return iconButton
        End Function
        Protected Function CreateEnumeratedComboBox(Of E)(ByVal allowEmptySelection As Boolean, ByVal textDelegate As Strings.StringConversionDelegate) As EnumeratedComboBox(Of E)
            Return Me.CreateEnumeratedComboBox(Of E)(Me.Container.Controls, allowEmptySelection, textDelegate, Me.WorkingArea.Top, Me.WorkingArea.Left, Me.WorkingArea.Width)
        End Function
        Protected Function CreateEnumeratedComboBox(Of E)(ByVal allowEmptySelection As Boolean, ByVal textDelegate As Strings.StringConversionDelegate, ByVal top As Integer) As EnumeratedComboBox(Of E)
            Return Me.CreateEnumeratedComboBox(Of E)(Me.Container.Controls, allowEmptySelection, textDelegate, top, Me.WorkingArea.Left, Me.WorkingArea.Width)
        End Function
        Protected Function CreateEnumeratedComboBox(Of E)(ByVal allowEmptySelection As Boolean, ByVal textDelegate As Strings.StringConversionDelegate, ByVal top As Integer, ByVal left As Integer) As EnumeratedComboBox(Of E)
            Return Me.CreateEnumeratedComboBox(Of E)(Me.Container.Controls, allowEmptySelection, textDelegate, top, left, Me.WorkingArea.Right - left)
        End Function
        Protected Function CreateEnumeratedComboBox(Of E)(ByVal allowEmptySelection As Boolean, ByVal textDelegate As Strings.StringConversionDelegate, ByVal top As Integer, ByVal left As Integer, ByVal width As Integer) As EnumeratedComboBox(Of E)
            Return Me.CreateEnumeratedComboBox(Of E)(Me.Container.Controls, allowEmptySelection, textDelegate, top, left, width)
        End Function
        Protected Function CreateEnumeratedComboBox(Of E)(ByVal controls As Control.ControlCollection, ByVal allowEmptySelection As Boolean, ByVal textDelegate As Strings.StringConversionDelegate, ByVal top As Integer, ByVal left As Integer, ByVal width As Integer) As EnumeratedComboBox(Of E)
            Dim enumeratedComboBox As New EnumeratedComboBox(Of E)(allowEmptySelection, textDelegate)
            enumeratedComboBox.Enabled = Me.Enabled
            enumeratedComboBox.Anchor = Me.GetAnchor(TriState.False, TriState.Default)
            enumeratedComboBox.Size = New Size(width, COMBOBOX_HEIGHT)
            enumeratedComboBox.Location = New Point(left, top)
            controls.Add(enumeratedComboBox)
            Return enumeratedComboBox
        End Function

        Protected Function CreateStandardPanel(ByVal controls As Control.ControlCollection, ByVal top As Integer) As Panel
            ' The height is what remains of the working area below top. For Top 10, Height 200 and
            ' top 50, it is 160.
            Return Me.CreateStandardPanel(controls, top, WorkingArea.Left, WorkingArea.Width, WorkingArea.Height - (top - WorkingArea.Top))
        End Function

        Protected Function CreateStandardPanel(ByVal controls As Control.ControlCollection, ByVal top As Integer, ByVal left As Integer, ByVal width As Integer) As Panel
            Return Me.CreateStandardPanel(controls, top, left, width, WorkingArea.Height - (top - WorkingArea.Top))
        End Function

        Protected Function CreateStandardPanel(ByVal controls As Control.ControlCollection, ByVal top As Integer, ByVal left As Integer, ByVal width As Integer, ByVal height As Integer) As Panel
            Dim standardPanel As New Panel()
            standardPanel.Location = New Point(left, top)
            standardPanel.Size = New Size(width, height)
            ' Anchored on all four sides, so the panel stretches with the container in both
            ' directions.
            standardPanel.Anchor = Me.GetAnchor(TriState.True, TriState.True)
            controls.Add(standardPanel)
            Return standardPanel
        End Function

        Protected Function CreateViewPanels(ByVal container As IViewContainer, ByVal ParamArray views() As View) As ViewContainerPanel()
            Dim results As New List(Of ViewContainerPanel)
            If views IsNot Nothing Then
                Dim top As Integer = container.GetWorkingArea.Top
                For Each view As View In views
                    ' Panels are stacked with no gap; each starts at the bottom of the previous
                    ' one.
                    Dim panel As ViewContainerPanel = CreateViewPanel(container, view, top)
                    results.Add(panel)
                    top = panel.Bottom
                Next
            End If
            Return results.ToArray
        End Function

        Protected Function CreateViewPanel(ByVal container As IViewContainer, ByVal view As View, ByVal top As Integer) As ViewContainerPanel
            Dim area = container.GetWorkingArea
            Dim size = view.GetRequestedSize()
            Dim panel As New ViewContainerPanel(container)
            panel.Location = New Point(area.Left, top)
            ' The panel takes the full working width and the view's requested height. A view with
            ' AnchorBottom requests 0, so its panel starts with no height.
            panel.Size = New Size(area.Width, size.Height)
            panel.Anchor = GetAnchor(Convert.ToTriState(view.AnchorBottom), Convert.ToTriState(view.AnchorRight))
            ' The view is rendered into the panel before the panel is added to the container.
            view.Render(panel)
            container.Controls.Add(panel)
            Return panel
        End Function
        Protected Function CreateNumericTextBox() As NumericTextBox
            Return Me.CreateNumericTextBox(New MinMax(0D, 100D), Me.WorkingArea.Top, Me.WorkingArea.Left, Me.WorkingArea.Width)
        End Function

        Protected Function CreateNumericTextBox(ByVal limits As MinMax) As NumericTextBox
            Return Me.CreateNumericTextBox(limits, Me.WorkingArea.Top, Me.WorkingArea.Left)
        End Function
        Protected Function CreateNumericTextBox(ByVal limits As MinMax, ByVal top As Integer) As NumericTextBox
            Return Me.CreateNumericTextBox(limits, top, Me.WorkingArea.Left)
        End Function
        Protected Function CreateNumericTextBox(ByVal limits As MinMax, ByVal top As Integer, ByVal left As Integer) As NumericTextBox
            Return Me.CreateNumericTextBox(Me.Container.Controls, limits, top, left, Me.WorkingArea.Right - left)
        End Function
        Protected Function CreateNumericTextBox(ByVal limits As MinMax, ByVal top As Integer, ByVal left As Integer, ByVal width As Integer) As NumericTextBox
            Return Me.CreateNumericTextBox(Me.Container.Controls, limits, top, left, width)
        End Function
        Protected Function CreateNumericTextBox(ByVal limits As MinMax, ByVal top As Integer, ByVal left As Integer, ByVal width As Integer, ByVal height As Integer) As NumericTextBox
            Return Me.CreateNumericTextBox(Me.Container.Controls, limits, top, left, width, height)
        End Function
        Protected Function CreateNumericTextBox(ByVal controls As Control.ControlCollection, ByVal limits As MinMax, ByVal top As Integer, ByVal left As Integer, ByVal width As Integer) As NumericTextBox
            Return Me.CreateNumericTextBox(controls, limits, top, left, width, TEXTBOX_HEIGHT)
        End Function

        Protected Function CreateNumericTextBox(ByVal controls As Control.ControlCollection, ByVal limits As MinMax, ByVal top As Integer, ByVal left As Integer, ByVal width As Integer, ByVal height As Integer) As NumericTextBox
            Dim numericTextBox As New NumericTextBox()
            numericTextBox.Enabled = Me.Enabled
            ' This follows the same multiline rule as CreateTextBox.
            numericTextBox.Multiline = (height > TEXTBOX_HEIGHT)
            numericTextBox.Anchor = Me.GetAnchor(TriState.False, TriState.Default)
            numericTextBox.Size = New Size(width, height)
            numericTextBox.Location = New Point(left, top)
            numericTextBox.Minimum = limits.Min
            numericTextBox.Maximum = limits.Max
            controls.Add(numericTextBox)
            Return numericTextBox
        End Function
        Protected Function CreateDataGridView() As DataGridView
            Return Me.CreateDataGridView(Container.Controls, WorkingArea.Top, WorkingArea.Left, WorkingArea.Width, WorkingArea.Height)
        End Function

        Protected Function CreateDataGridView(ByVal controls As Control.ControlCollection, ByVal top As Integer, ByVal left As Integer, ByVal width As Integer, ByVal height As Integer) As DataGridView
            Dim dataGridView As New DataGridView()
            dataGridView.Enabled = Me.Enabled
            ' The grid is anchored at the bottom, so it grows with the container height. Rows
            ' start 15 pixels high.
            dataGridView.Anchor = Me.GetAnchor(TriState.True, TriState.Default)
            dataGridView.Size = New Size(width, height)
            dataGridView.Location = New Point(left, top)
            With dataGridView
                .RowTemplate.Height = DATAGRID_ROWHEIGHT
                .GridColor = Color.LightGray
            End With

            controls.Add(dataGridView)

            Return dataGridView
        End Function

        ''' <summary>
        ''' A direct raise also clears any pending flag, so the next EnableEvents will not send it
        ''' again.
        ''' </summary>
        Protected Sub ViewChange()
            If mAreEventsEnabled Then
                RaiseEvent ViewChanged(Me, New EventArgs())
                mHasViewChanged = False
            Else
                ' Only a flag is kept, so any number of changes while disabled still produce one
                ' event when EnableEvents runs.
                mHasViewChanged = True
            End If
        End Sub

        ''' <summary>
        ''' Stop the flow of events outbound from the view.  This is normally done
        ''' when refreshing.  The most recently intended view operation is discontinued
        ''' if any and AreEventsEnabled will be false until events are unblocked.
        ''' </summary>
        ''' <returns>True if events were disabled by this call.  False otherwise (events were
        ''' already disabled)</returns>
        Protected Function DisableEvents() As Boolean
            Dim result As Boolean

            ' Only the call that actually switches events off gets True. EnableEvents does not
            ' count nesting, so a caller that got False should not call EnableEvents, or events
            ' come back on while the outer caller still expects them off.
            If mAreEventsEnabled Then
                mAreEventsEnabled = False
                result = True
            End If

            Return result

        End Function

        Protected Sub EnableEvents()
            ' The flag is set before raising, so handlers see AreEventsEnabled as True and any
            ' change they cause is raised at once rather than queued.
            mAreEventsEnabled = True

            ' Changes made while events were off are merged into a single event here. Three
            ' ViewChange calls during a refresh give one ViewChanged after it.
            If mHasViewChanged Then
                RaiseEvent ViewChanged(Me, New EventArgs())
                mHasViewChanged = False
            End If

        End Sub

        ''' <summary>
        ''' Generate the anchor based on the provided arguments.
        ''' </summary>
        Private Function GetAnchor(Optional ByVal bottom As TriState = TriState.Default,
                                   Optional ByVal right As TriState = TriState.Default) As AnchorStyles
            Dim result As AnchorStyles = AnchorStyles.Top Or AnchorStyles.Left

            If bottom = TriState.True Then
                result = result Or AnchorStyles.Bottom
            End If

            ' Right is anchored on True, or on Default when DefaultRightAnchor is set. Bottom is
            ' anchored only on an explicit True, so Default never adds it. Top and Left are always
            ' set.
            If right = TriState.True OrElse (right = TriState.Default AndAlso View.DefaultRightAnchor) Then
                result = result Or AnchorStyles.Right
            End If

            Return result
        End Function

        ''' <summary>
        ''' Represents a minimum value, a maximum value, an increment between the min and max values, and number of decimal places
        ''' </summary>
        Public Structure MinMax
            Dim Min As Decimal
            Dim Max As Decimal
            Dim Increment As Decimal
            Dim Decimals As Integer

            ''' <summary>
            ''' Used in case where decimals and increment variables are assumed to be 0 and 1, respectively
            ''' </summary>
            Public Sub New(ByVal min As Decimal, ByVal max As Decimal)
                Me.Min = min
                ' Min and Max are not checked against each other. A default MinMax has all fields
                ' at 0, including Increment.
                Me.Max = max
                Me.Increment = 1
                Me.Decimals = 0
            End Sub

            Public Sub New(ByVal min As Decimal, ByVal max As Decimal, ByVal increment As Decimal,
                           ByVal decimals As Integer)
                Me.Min = min
                Me.Max = max
                Me.Increment = increment
                Me.Decimals = decimals
            End Sub
        End Structure

#End Region 'Methods
    End Class 'View

End Namespace 'WeldeMex.Aceit.Util.Forms.Views
