' Lays out a tree of View objects as nested WinForms containers inside a control that implements
' IViewContainer. ViewCollection.Add builds a container control for each view, stacks it below
' what the owner already holds, and sizes it from the view's minimum and requested sizes. It then
' grows every enclosing container to fit, lets the view render into the new container and recurses
' into the view's child views. ViewContainerGroup and ViewContainerPage are container controls;
' each owns a ViewCollection bound to itself and reports a working area offset from its client
' rectangle. ViewGroup only holds a name, a priority and a list of views.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

Namespace Forms.Views
    Public Class ViewCollection
        Implements ICollection

        ''' <summary>
        ''' Moves and resizes the container control by the difference between the proposed working
        ''' area and its current one, so the working area ends up where it was proposed. canGrow and
        ''' canShrink decide whether positive and negative deltas are allowed through LimitRange.
        ''' Containers that are not controls are left untouched.
        ''' </summary>
        Private Shared Sub SetWorkingArea(ByVal container As IViewContainer, _
            ByVal proposedArea As Rectangle, ByVal canGrow As Boolean, ByVal canShrink As Boolean)
            If (TypeOf container Is Control) Then
                ' With canGrow False the upper bound is 0, and with canShrink False the lower
                ' bound is 0. For example, growing only with a proposed height of 150 against a
                ' current 200 gives delta -50, bounded to 0, so the height is kept.
                Dim maxDelta As Integer = Math.IIf(canGrow, Integer.MaxValue, 0)
                Dim minDelta As Integer = Math.IIf(canShrink, Integer.MinValue, 0)
                Dim area As Rectangle = container.GetWorkingArea

                With DirectCast(container, Control)
                    ' Suspending layout lets the four bound changes produce one layout pass
                    ' instead of one per property.
                    .SuspendLayout()
                    .Top += Math.LimitRange(proposedArea.Top - area.Top, minDelta, maxDelta)
                    .Left += Math.LimitRange(proposedArea.Left - area.Left, minDelta, maxDelta)
                    .Width += Math.LimitRange(proposedArea.Width - area.Width, minDelta, maxDelta)
                    .Height += Math.LimitRange(proposedArea.Height - area.Height, minDelta, maxDelta)
                    .ResumeLayout()
                End With
            End If
        End Sub


        ''' <summary>
        ''' Snapshots the Anchor of each direct child of a control container. Returns Nothing when
        ''' the container is not a control.
        ''' </summary>
        Private Shared Function GetAnchors(ByVal container As Object) As Dictionary(Of Control, AnchorStyles)
            If (TypeOf container Is Control) Then
                Dim control As Control = DirectCast(container, Control)
                Dim map As New Dictionary(Of Control, AnchorStyles)

                For Each c As Control In control.Controls
                    map(c) = c.Anchor
                Next

                Return map
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Restores anchors only for children found in the map, so children added after the
        ''' snapshot keep their current anchors.
        ''' </summary>
        Private Shared Sub SetAnchors(ByVal container As Object, ByVal anchors As Dictionary(Of Control, AnchorStyles))
            If (TypeOf container Is Control) Then
                Dim control As Control = DirectCast(container, Control)

                For Each c As Control In control.Controls
                    If (anchors.ContainsKey(c)) Then
                        c.Anchor = anchors(c)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Gives every direct child the same anchor, replacing whatever each had.
        ''' </summary>
        Private Shared Sub SetAnchors(ByVal container As Object, ByVal anchor As System.Windows.Forms.AnchorStyles)
            If (TypeOf container Is Control) Then
                Dim control As Control = DirectCast(container, Control)

                For Each c As Control In control.Controls
                    c.Anchor = anchor
                Next
            End If
        End Sub

        ''' <summary>
        ''' Returns the box that starts at the working area's top-left and reaches the furthest
        ''' right and bottom edge of any child. Children lying above or left of that corner never
        ''' move its origin. With no children the size stays 0 by 0. Example: working area at (8,24)
        ''' with child bottoms 60 and 130 gives height 130 - 24 = 106.
        ''' </summary>
        Private Shared Function GetUsedArea(ByVal container As IViewContainer) As Rectangle
            Dim result As Rectangle
            Dim area As Rectangle = container.GetWorkingArea

            result = New Rectangle(area.Location, New Size(0, 0))
            For Each c As Control In container.Controls
                result.Height = (System.Math.Max(result.Bottom, c.Bottom) - result.Top)
                result.Width = (System.Math.Max(result.Right, c.Right) - result.Left)
            Next

            Return result
        End Function

        ''' <summary>
        ''' mOwner is the control the top-level views are laid into. mInnerList records only those
        ''' top-level views; nested views are placed into their parent containers but not listed
        ''' here.
        ''' </summary>
        Private mOwner As IViewContainer
        Private mInnerList As New ArrayList

        Public Sub New(ByVal container As IViewContainer)
            MyBase.New()
            If (container Is Nothing) Then
                Throw New ArgumentNullException("container")
            ElseIf (Not TypeOf container Is Control) Then
                ' The owner must be a control because the layout helpers only move, size and
                ' anchor Control instances.
                Throw New ArgumentException("container must be a control")
            Else
                mOwner = container
            End If
        End Sub

        Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
            Get
                Return mInnerList.Count
            End Get
        End Property

        ''' <summary>
        ''' The ArrayList returns Object, so the element is converted to View on return.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal index As Integer) As View
            Get
                Return mInnerList(index)
            End Get
        End Property

        Private ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
            Get
                Return mInnerList.IsSynchronized
            End Get
        End Property

        Private ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
            Get
                Return mInnerList.SyncRoot
            End Get
        End Property

        Public Sub Add(ByVal view As View)
            Me.Add(view, Nothing, 0)
        End Sub

        Public Sub AddRange(ByVal ParamArray views As View())
            Me.AddRange(views, Nothing, 0)
        End Sub

        Public Sub AddRange(ByVal views As ICollection)
            Me.AddRange(views, Nothing, 0)
        End Sub

        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return mInnerList.GetEnumerator
        End Function

        ''' <summary>
        ''' Lays out one view and then its children. With owner Nothing, the view is top level: it
        ''' is recorded in mInnerList and wrapped in a ViewContainerGroup. Nested views get a
        ''' ViewContainerLabeledPanel when they have a caption, or otherwise a ViewContainerPanel
        ''' shifted right by indent. A Nothing view is ignored.
        ''' </summary>
        Private Sub Add(ByVal view As View, ByVal owner As IViewContainer, ByVal indent As Integer)
            If (view IsNot Nothing) Then
                Dim newParent As Control
                Dim newContainer As IViewContainer
                Dim oldAnchor As AnchorStyles
                Dim oldArea As Rectangle
                Dim newArea As Rectangle
                Dim newLeft As Integer
                Dim proposedArea As Rectangle
                Dim minimumSize As Size
                Dim requestedSize As Size

                If (owner Is Nothing) Then
                    owner = mOwner
                End If

                If (owner Is mOwner) Then
                    mInnerList.Add(view)
                End If

                ' oldArea is the owner's full working area and newArea is the part already taken
                ' by earlier children, so the new container goes below them.
                oldArea = owner.GetWorkingArea
                newArea = GetUsedArea(owner)
                newLeft = oldArea.Left
                If (owner Is mOwner) Then
                    newParent = New ViewContainerGroup(owner)
                ElseIf (view.Caption IsNot Nothing) Then
                    newParent = New ViewContainerLabeledPanel(owner, indent)
                Else
                    newParent = New ViewContainerPanel(owner)
                    newLeft += indent
                End If
                ' Leaves an 8 pixel gap only when something is already there. Example: owner
                ' working area (8,8,400,300) holding children down to y=108 gives a top of 116
                ' and, from the next statement, a height of 308 - 116 = 192, reaching the bottom
                ' of the working area.
                newParent.Location = New Point(newLeft, _
                    newArea.Bottom + Math.IIf((newArea.Height > 0), 8, 0))
                ' Width is reduced by any indent so the right edge stays aligned with the owner's
                ' working area.
                newParent.Size = New Size(oldArea.Width - (newLeft - oldArea.Left), _
                    oldArea.Bottom - newParent.Top)
                newContainer = DirectCast(newParent, IViewContainer)
                proposedArea = newContainer.GetWorkingArea
                minimumSize = view.GetMinimumSize()
                ' First raises the container's working area to the view's minimum size. A
                ' requested size is then used whenever it is not below the minimum, even if it is
                ' smaller than the space available. Example: minimum 50, requested 80 and
                ' available 192 gives 80; requested 40 keeps 192.
                If (proposedArea.Height < minimumSize.Height) Then
                    proposedArea.Height = minimumSize.Height
                End If
                If (proposedArea.Width < minimumSize.Width) Then
                    proposedArea.Width = minimumSize.Width
                End If
                requestedSize = view.GetRequestedSize()
                If (minimumSize.Height <= requestedSize.Height) Then
                    proposedArea.Height = requestedSize.Height
                End If
                If (minimumSize.Width <= requestedSize.Width) Then
                    proposedArea.Width = requestedSize.Width
                End If
                ' Both growing and shrinking are allowed here, so the new container takes exactly
                ' the chosen size.
                SetWorkingArea(newContainer, proposedArea, True, True)
                ' An invisible view still gets a container and is rendered, but that container is
                ' never added to the owner. It then takes no room in GetUsedArea.
                If (view.Visible) Then owner.Controls.Add(newParent)
                ' The owner may only grow to cover its children, never shrink, so space it already
                ' had is kept.
                SetWorkingArea(owner, GetUsedArea(owner), True, False)
                If (owner IsNot mOwner) Then
                    ' Pin each inner owner to top-left while its outer container grows, so its own
                    ' anchors do not stretch or shift it; its previous anchor is restored right
                    ' after. Every level up to the top container is grown in turn.
                    Dim inner As IViewContainer = owner
                    Do While (inner IsNot mOwner) AndAlso (inner.Owner IsNot Nothing)
                        oldAnchor = inner.Anchor
                        inner.Anchor = (AnchorStyles.Top Or AnchorStyles.Left)
                        SetWorkingArea(inner.Owner, GetUsedArea(inner.Owner), True, False)
                        inner.Anchor = oldAnchor
                        inner = inner.Owner
                    Loop
                End If
                ' Anchors are set only after the owner has been grown. While the owner grew, the
                ' new container kept the default top-left anchor and so was not stretched. From
                ' now on it follows the owner's width, and also its height when AnchorBottom is
                ' set.
                newParent.Anchor = (AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right)
                If (view.AnchorBottom) Then
                    newParent.Anchor = (newParent.Anchor Or AnchorStyles.Bottom)
                End If
                ' Rendering happens before the child views are added, so GetUsedArea sees the
                ' rendered controls and places the children below them.
                Call view.Render(newContainer)
                Call Me.AddRange(view.Views, newContainer)
            End If
        End Sub

        ''' <summary>
        ''' Chooses the indent of each nested child view. Top-level views always get 0.
        ''' Column-aligned views share the widest caption width among their siblings, Label-aligned
        ''' views use their own caption width, and any other positive LeftAlign value is taken as a
        ''' pixel indent.
        ''' </summary>
        Private Sub AddRange(ByVal views As ICollection, ByVal owner As IViewContainer)
            If (owner Is Nothing) OrElse (owner Is mOwner) Then
                Me.AddRange(views, owner, 0)
            Else
                Dim longestCaption As Integer = 0

                If (views IsNot Nothing) AndAlso (views.Count > 0) Then
                    For Each v As View In views
                        ' Example: Column captions measuring 60 and 90 give every Column view an
                        ' indent of 90, so their contents line up.
                        If (v IsNot Nothing) AndAlso (v.LeftAlign = View.AlignEnum.Column) Then
                            longestCaption = System.Math.Max(longestCaption, View.GetTextWidth(owner, v.Caption, 4))
                        End If
                    Next
                    For Each v As View In views
                        If (v IsNot Nothing) Then
                            If (v.LeftAlign = View.AlignEnum.Column) Then
                                Me.Add(v, owner, longestCaption)
                            ElseIf (v.LeftAlign = View.AlignEnum.Label) Then
                                Me.Add(v, owner, View.GetTextWidth(owner, v.Caption, 4))
                            ElseIf (CInt(v.LeftAlign) > 0) Then
                                Me.Add(v, owner, CInt(v.LeftAlign))
                            Else
                                Me.Add(v, owner, 0)
                            End If
                        End If
                    Next
                End If
            End If
        End Sub

        ''' <summary>
        ''' Adds each non-Nothing view with the same label width. A Nothing or empty collection adds
        ''' nothing.
        ''' </summary>
        Private Sub AddRange(ByVal views As ICollection, ByVal owner As IViewContainer, ByVal labelWidth As Integer)
            If (views IsNot Nothing) AndAlso (views.Count > 0) Then
                For Each v As View In views
                    If (v IsNot Nothing) Then
                        Me.Add(v, owner, labelWidth)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Copies only the top-level views recorded by Add.
        ''' </summary>
        Private Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
            mInnerList.CopyTo(array, index)
        End Sub
    End Class

    ''' <summary>
    ''' A GroupBox that can host views. Its own ViewCollection lays views out inside it, and
    ''' interface members are forwarded to the matching Control members.
    ''' </summary>
    Public Class ViewContainerGroup
        Inherits GroupBox
        Implements IViewContainer

        Private mOwner As IViewContainer
        ''' <summary>
        ''' Me can be passed in a field initializer because the collection only checks that it is a
        ''' Control and keeps the reference.
        ''' </summary>
        Private mViews As New ViewCollection(Me)
        Private mToolTipProvider As ToolTip

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal text As String)
            Me.New(Nothing, text)
        End Sub

        Public Sub New(ByVal owner As IViewContainer)
            Me.New(owner, Nothing)
        End Sub

        ''' <summary>
        ''' A group created for an owner shares the owner's tooltip provider, so tooltips of nested
        ''' views go through one ToolTip instance.
        ''' </summary>
        Public Sub New(ByVal owner As IViewContainer, ByVal text As String)
            MyBase.New()
            If (owner IsNot Nothing) Then
                Me.Owner = owner
                Me.ToolTipProvider = owner.ToolTipProvider
            End If
            If (text IsNot Nothing) Then
                Me.Text = text
            End If
        End Sub

        Public Property Owner() As IViewContainer Implements IViewContainer.Owner
            Get
                Return mOwner
            End Get
            Set(ByVal value As IViewContainer)
                mOwner = value
            End Set
        End Property

        Public ReadOnly Property Views() As ViewCollection Implements IViewContainer.Views
            Get
                Return mViews
            End Get
        End Property

        Public Property ToolTipProvider() As ToolTip Implements IViewContainer.ToolTipProvider
            Get
                Return mToolTipProvider
            End Get
            Set(ByVal value As ToolTip)
                mToolTipProvider = value
            End Set
        End Property
        Private ReadOnly Property IViewContainer_Controls() As ControlCollection Implements IViewContainer.Controls
            Get
                Return MyBase.Controls
            End Get
        End Property

        Private Property IViewContainer_Anchor() As System.Windows.Forms.AnchorStyles Implements IViewContainer.Anchor
            Get
                Return Me.Anchor
            End Get
            Set(ByVal value As System.Windows.Forms.AnchorStyles)
                Me.Anchor = value
            End Set
        End Property

        Private Property IViewContainer_Text() As String Implements IViewContainer.Text
            Get
                Return Text
            End Get
            Set(ByVal value As String)
                Text = value
            End Set
        End Property

        Private Property IViewContainer_Enabled() As Boolean Implements IViewContainer.Enabled
            Get
                Return Me.Enabled
            End Get
            Set(ByVal value As Boolean)
                Me.Enabled = value
            End Set
        End Property

        Private Property IViewContainer_Visible() As Boolean Implements IViewContainer.Visible
            Get
                Return Me.Visible
            End Get
            Set(ByVal value As Boolean)
                Me.Visible = value
            End Set
        End Property

        Public Function GetWorkingArea() As System.Drawing.Rectangle Implements IViewContainer.GetWorkingArea
            ' ViewCollection places and sizes child containers against this area rather than the
            ' raw client rectangle.
            Return WeldeMex.Aceit.Util.Drawing.Rectangle.GetRelativeArea(Me.ClientRectangle, 8, 24, -16, -32)
        End Function

        Public Function Activate() As Boolean Implements IViewContainer.Activate
            ' Activation is passed up the owner chain. A group without an owner reports False.
            Return If((mOwner IsNot Nothing), mOwner.Activate, False)
        End Function
    End Class

    ''' <summary>
    ''' A TabPage that can host views. Unlike a group, it takes no owner through its constructors
    ''' and activates by selecting itself.
    ''' </summary>
    Public Class ViewContainerPage
        Inherits TabPage
        Implements IViewContainer

        Private mOwner As IViewContainer
        Private mViews As New ViewCollection(Me)
        Private mToolTipProvider As ToolTip

        Public Sub New()
            MyBase.New()
            ' Only the parameterless constructor sets a transparent back color; both constructors
            ' use the visual style back color.
            Me.BackColor = Color.Transparent
            Me.UseVisualStyleBackColor = True
        End Sub

        Public Sub New(ByVal text As String)
            MyBase.New(text)
            Me.UseVisualStyleBackColor = True
        End Sub

        Public Property Owner() As IViewContainer Implements IViewContainer.Owner
            Get
                Return mOwner
            End Get
            Set(ByVal value As IViewContainer)
                mOwner = value
            End Set
        End Property

        Public ReadOnly Property Views() As ViewCollection Implements IViewContainer.Views
            Get
                Return mViews
            End Get
        End Property

        Public Property ToolTipProvider() As ToolTip Implements IViewContainer.ToolTipProvider
            Get
                Return mToolTipProvider
            End Get
            Set(ByVal value As ToolTip)
                mToolTipProvider = value
            End Set
        End Property
        Private ReadOnly Property IViewContainer_Controls() As ControlCollection Implements IViewContainer.Controls
            Get
                Return MyBase.Controls
            End Get
        End Property

        Private Property IViewContainer_Anchor() As System.Windows.Forms.AnchorStyles Implements IViewContainer.Anchor
            Get
                Return Anchor
            End Get
            Set(ByVal value As System.Windows.Forms.AnchorStyles)
                Anchor = value
            End Set
        End Property

        Private Property IViewContainer_Text() As String Implements IViewContainer.Text
            Get
                Return Text
            End Get
            Set(ByVal value As String)
                Text = value
            End Set
        End Property

        Private Property IViewContainer_Enabled() As Boolean Implements IViewContainer.Enabled
            Get
                Return Enabled
            End Get
            Set(ByVal value As Boolean)
                Enabled = value
            End Set
        End Property

        Private Property IViewContainer_Visible() As Boolean Implements IViewContainer.Visible
            Get
                Return Visible
            End Get
            Set(ByVal value As Boolean)
                Visible = value
            End Set
        End Property

        Public Function GetWorkingArea() As System.Drawing.Rectangle Implements IViewContainer.GetWorkingArea
            ' The offsets differ from ViewContainerGroup's, so laying out the same views produces
            ' a different working area on a page.
            Return WeldeMex.Aceit.Util.Drawing.Rectangle.GetRelativeArea(Me.ClientRectangle, 8, 8, -16, -16)
        End Function

        Public Function Activate() As Boolean Implements IViewContainer.Activate
            ' Selects this page when it sits in a TabControl. It returns False in every case,
            ' including when the page was selected.
            If TypeOf Parent Is TabControl Then
                CType(Parent, TabControl).SelectedTab = Me
            End If
            Return False
        End Function
    End Class

    ''' <summary>
    ''' Groups views under a name and a priority. Nothing in this class orders groups by priority.
    ''' </summary>
    Public Class ViewGroup
        Private mName As String
        Private mPriority As Decimal
        Private mViews As New ArrayList

        Public Sub New(ByVal name As String, ByVal priority As Decimal, ByVal views As ICollection)
            MyBase.New()
            mName = name
            mPriority = priority
            ' The views are copied into this group's own ArrayList, so later changes to the passed
            ' collection do not affect it. A Nothing collection makes ArrayList.AddRange throw.
            mViews.AddRange(views)
        End Sub

        Public Sub New(ByVal name As String, ByVal priority As Decimal, ByVal ParamArray views As View())
            Me.New(name, priority, CType(views, ICollection))
        End Sub

        Public ReadOnly Property Priority() As Decimal
            Get
                Return mPriority
            End Get
        End Property

        Public ReadOnly Property Name() As String
            Get
                Return mName
            End Get
        End Property

        ''' <summary>
        ''' Returns the live list, so callers can add or remove views in place.
        ''' </summary>
        Public ReadOnly Property Views() As ArrayList
            Get
                Return mViews
            End Get
        End Property
    End Class
End Namespace
