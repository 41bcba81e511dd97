' Turns a Windows Forms panel into a view container that can be nested under another container.
' The constructor copies the owner's tooltip provider once, so later changes on either side are
' not shared. Activate passes the request up the owner chain. Each interface member maps onto the
' panel's own properties, and the view collection is created with the panel as its host.
Imports System.Drawing
Imports System.ComponentModel
Imports System.Windows.Forms

Namespace Forms.Views

    Public Class ViewContainerPanel : Inherits Panel : Implements IViewContainer

        ' --- FIELDS ---

        Private mOwner As IViewContainer
        ''' <summary>
        ''' Initialized with Me before the constructor body assigns any owner.
        ''' </summary>
        Private mViews As New ViewCollection(Me)
        Private mToolTipProvider As ToolTip

        ' --- CONSTRUCTOR ---

        Public Sub New()
            Me.New(Nothing)
        End Sub

        Public Sub New(ByVal owner As IViewContainer)
            MyBase.New()
            ' A Nothing owner leaves both the owner and the tooltip provider unset, as the
            ' parameterless constructor does.
            If owner IsNot Nothing Then
                Me.Owner = owner
                Me.ToolTipProvider = owner.ToolTipProvider
            End If
        End Sub

        ' --- PROPERTIES ---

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

        Private ReadOnly Property IViewContainer_Controls() As Control.ControlCollection Implements IViewContainer.Controls
            Get
                Return Me.Controls
            End Get
        End Property

        Private Property IViewContainer_Anchor() As AnchorStyles Implements IViewContainer.Anchor
            Get
                Return Me.Anchor
            End Get
            Set(ByVal value As AnchorStyles)
                Me.Anchor = value
            End Set
        End Property

        ''' <summary>
        ''' Overridable, so a subclass can change the text reported through the interface, while the
        ''' default reads the panel's own Text.
        ''' </summary>
        Protected Overridable Property _Text() As String Implements IViewContainer.Text
            Get
                Return MyBase.Text
            End Get
            Set(ByVal value As String)
                MyBase.Text = value
            End Set
        End Property

        Protected Overridable Property _Enabled() As Boolean Implements IViewContainer.Enabled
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

        ' --- METHODS ---

        Public Overridable Function GetWorkingArea() As Rectangle Implements IViewContainer.GetWorkingArea
            ' Returns the whole client area by default; subclasses can override it to reserve
            ' space.
            Return Me.ClientRectangle
        End Function

        Public Function Activate() As Boolean Implements IViewContainer.Activate
            If mOwner IsNot Nothing Then
                ' With no owner the function reaches its end without a Return, so it yields False.
                Return mOwner.Activate
            End If
        End Function

    End Class

End Namespace
