' A tree view is paired with a ListView that only shows column headers, so each tree node can show
' several column values. Column 0 is the node's own Text, and higher column indexes live in a
' dictionary keyed by node; the default NodeValue property reads and writes both. On Load,
' InitControl, UpdateStyle and Redraw run in that order. Afterwards, header resizes, expand,
' collapse, select and control resize all call Redraw, which invalidates the tree and re-runs
' UpdateLayout. With ExtraColumnsOnRight set, the tree fills the area and owner-draws every column
' inside each row. Otherwise the tree is shifted right and a separate panel beside it paints
' column 1 values, repainted on scroll and wheel.
Imports System.Runtime.InteropServices
Namespace Forms

Partial Public Class TreeListControl
    Inherits System.Windows.Forms.UserControl


    ''' <summary>
    ''' Tree subclass that double buffers its painting and raises scroll messages as events; the
    ''' outer control listens to its VerticalScroll to keep the left column panel in step.
    ''' </summary>
    Private Class BufferedTree
        Inherits System.Windows.Forms.TreeView

        ''' <summary>
        ''' Raised after each click and key press, once the base handling has run.
        ''' </summary>
        Public Event SelectionInvalidated()
        Public Event HorizontalScroll(ByVal sender As System.Windows.Forms.TreeView)
        Public Event VerticalScroll(ByVal sender As System.Windows.Forms.TreeView)

#Region " Constants "

        ''' <summary>
        ''' Tree-view message base; the two messages below are offsets from it, sent with
        ''' SendMessage in OnHandleCreated and UpdateExtendedStyles.
        ''' </summary>
        Private ReadOnly TV_FIRST As Integer = &H1100
        Private ReadOnly TVM_SETBKCOLOR As Integer = TV_FIRST + 29
        Private ReadOnly TVM_SETEXTENDEDSTYLE As Integer = TV_FIRST + 44
        ''' <summary>
        ''' Passed both as the mask and as the value of TVM_SETEXTENDEDSTYLE, so only this one
        ''' extended style bit is changed.
        ''' </summary>
        Private ReadOnly TVS_EX_DOUBLEBUFFER As Integer = &H4

        ''' <summary>
        ''' Sent to the default window procedure in OnPaint so the native control renders its client
        ''' area into a supplied device context.
        ''' </summary>
        Private ReadOnly WM_PRINTCLIENT As Integer = &H318
        Private ReadOnly PRF_CLIENT As Integer = &H4

        Private Const WM_VSCROLL As Integer = &H115
        Private Const WM_HSCROLL As Integer = &H114

#End Region

        ''' <summary>
        ''' Double buffering is always requested. Before major version 6, UserPaint is also turned
        ''' on, which routes painting through OnPaint, where the native drawing is pulled into the
        ''' buffer with WM_PRINTCLIENT.
        ''' </summary>
        Public Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer, True)
            If Not IsWinVista Then
                SetStyle(ControlStyles.UserPaint, True)
            End If
        End Sub

#Region " Properties "

        Private ReadOnly Property IsWinXP() As Boolean
            Get
                Dim version As OperatingSystem = System.Environment.OSVersion
                ' True for NT 5.1 or any major version above 5; 5.0 and 5.2 give False, and only
                ' then does OnHandleCreated push the background colour to the native control.
                Return version.Platform = PlatformID.Win32NT AndAlso (version.Version.Major > 5 OrElse (version.Version.Major = 5 AndAlso version.Version.Minor = 1))
            End Get
        End Property

        Private ReadOnly Property IsWinVista() As Boolean
            Get
                Dim version As OperatingSystem = System.Environment.OSVersion
                Return version.Platform = PlatformID.Win32NT AndAlso version.Version.Major >= 6
            End Get
        End Property

#End Region

#Region " Methods "

        <DllImport("user32.dll", EntryPoint:="SendMessage")> _
        Private Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
        End Function

#End Region

#Region " Overrides -- Callbacks "

        ''' <summary>
        ''' The base procedure runs first, so the scroll position has already changed when listeners
        ''' react. Wheel scrolling is handled by the separate MouseWheel handler in the outer
        ''' control.
        ''' </summary>
        Protected Overrides Sub WndProc(ByRef m As Message)
            MyBase.WndProc(m)
            Select Case m.Msg
                Case WM_HSCROLL
                    RaiseEvent HorizontalScroll(Me)
                Case WM_VSCROLL
                    RaiseEvent VerticalScroll(Me)
            End Select
        End Sub

        Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
            MyBase.OnClick(e)
            RaiseEvent SelectionInvalidated()
        End Sub

        Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
            MyBase.OnKeyPress(e)
            RaiseEvent SelectionInvalidated()
        End Sub

        ''' <summary>
        ''' Only when UserPaint is on, which happens below major version 6, does this ask the native
        ''' control to draw itself into the device context of e.Graphics. The HDC must be released
        ''' before the base painting uses the Graphics again.
        ''' </summary>
        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
            If GetStyle(ControlStyles.UserPaint) Then
                Dim printMessage As Message = New Message()
                printMessage.HWnd = Handle
                printMessage.Msg = WM_PRINTCLIENT
                printMessage.WParam = e.Graphics.GetHdc()
                printMessage.LParam = CType(PRF_CLIENT, IntPtr)
                DefWndProc(printMessage)
                e.Graphics.ReleaseHdc(printMessage.WParam)
            End If
            MyBase.OnPaint(e)
        End Sub

        ''' <summary>
        ''' Messages need an existing handle, so styles are applied here rather than in the
        ''' constructor. Example: on NT 5.0 the BackColor is converted to a Win32 colour value and
        ''' sent as lParam.
        ''' </summary>
        Protected Overrides Sub OnHandleCreated(ByVal e As System.EventArgs)
            MyBase.OnHandleCreated(e)
            UpdateExtendedStyles()
            If Not IsWinXP() Then
                SendMessage(Handle, TVM_SETBKCOLOR, IntPtr.Zero, CType(ColorTranslator.ToWin32(BackColor), IntPtr))
            End If
        End Sub

#End Region

#Region " Methods "

        ''' <summary>
        ''' DoubleBuffered reflects the OptimizedDoubleBuffer style set in the constructor, so the
        ''' extended style is normally sent; with it off, exstyle stays 0 and no message goes out.
        ''' </summary>
        Private Sub UpdateExtendedStyles()
            Dim exstyle As Integer = 0
            If DoubleBuffered Then exstyle = exstyle Or TVS_EX_DOUBLEBUFFER

            If exstyle <> 0 Then
                SendMessage(Handle, TVM_SETEXTENDEDSTYLE, CType(TVS_EX_DOUBLEBUFFER, IntPtr), CType(exstyle, IntPtr))
            End If
        End Sub

#End Region

    End Class

#Region " Constructors "

    Public Sub New()
        InitializeComponent()

    End Sub

#End Region

#Region " Properties "

    ''' <summary>
    ''' Default property, so callers can write control(node, i). An index of 0 or below maps to
    ''' node.Text, and higher indexes live in mNodeValues. Reading a missing index creates an empty
    ''' entry for it, so the getter also grows the dictionary. A Nothing node reads as an empty
    ''' string, and writes to it are ignored.
    ''' </summary>
    Default Public Property NodeValue(ByVal node As TreeNode, ByVal index As Integer) As String
        Get
            If node IsNot Nothing Then
                If index <= 0 Then
                    Return node.Text
                Else
                    If Not mNodeValues.ContainsKey(node) Then
                        mNodeValues.Add(node, New Dictionary(Of Integer, String))
                    End If
                    If Not mNodeValues(node).ContainsKey(index) Then
                        mNodeValues(node).Add(index, String.Empty)
                    End If
                    Return mNodeValues(node)(index)
                End If
            Else
                Return String.Empty
            End If
        End Get
        Set(ByVal value As String)
            If node IsNot Nothing Then
                If index <= 0 Then
                    node.Text = value
                    Return
                End If
                If Not mNodeValues.ContainsKey(node) Then
                    mNodeValues.Add(node, New Dictionary(Of Integer, String))
                End If
                If Not mNodeValues(node).ContainsKey(index) Then
                    mNodeValues(node).Add(index, String.Empty)
                End If
                mNodeValues(node)(index) = value
            End If
        End Set
    End Property

    Public ReadOnly Property Columns() As System.Windows.Forms.ListView.ColumnHeaderCollection
        Get
            Return Headers.Columns
        End Get
    End Property

    Public ReadOnly Property Tree() As System.Windows.Forms.TreeView
        Get
            Return TreeView
        End Get
    End Property

    ''' <summary>
    ''' Every node whose ancestors are all expanded, in display order, found by following
    ''' NextVisibleNode from the first root. It includes rows scrolled off screen and is empty for
    ''' an empty tree.
    ''' </summary>
    Private ReadOnly Property VisibleTreeNodes() As System.Collections.Generic.List(Of System.Windows.Forms.TreeNode)
        Get
            Dim visibleNodes As New List(Of System.Windows.Forms.TreeNode)
            If TreeView.Nodes.Count > 0 Then
                Dim node As System.Windows.Forms.TreeNode = TreeView.Nodes(0)
                Do
                    visibleNodes.Add(node)
                    node = node.NextVisibleNode
                Loop While node IsNot Nothing
            End If
            Return visibleNodes
        End Get
    End Property

#End Region

#Region " Interface "

    ''' <summary>
    ''' Depth-first pre-order over the whole tree. Example: root A with children B (which has child
    ''' C) and D yields A, B, C, D.
    ''' </summary>
    Public Function GetAllNodes() As List(Of TreeNode)
        Dim nodes As New List(Of TreeNode)
        For Each node As TreeNode In Tree.Nodes
            nodes.Add(node)
            nodes.AddRange(GetAllNodes(node))
        Next
        Return nodes
    End Function
    ''' <summary>
    ''' Same walk beneath parent; parent itself is not included.
    ''' </summary>
    Public Function GetAllNodes(parent As TreeNode) As List(Of TreeNode)
        Dim nodes As New List(Of TreeNode)
        For Each node As TreeNode In parent.Nodes
            nodes.Add(node)
            nodes.AddRange(GetAllNodes(node))
        Next
        Return nodes
    End Function

#End Region

#Region " Interface Events "

    ''' <summary>
    ''' Order matters: InitControl sizes the header row and configures the tree, UpdateStyle copies
    ''' colours and font onto the children, and Redraw then lays them out with those settings.
    ''' </summary>
    Private Sub OnControlLoad(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        InitControl()
        UpdateStyle()
        Redraw()
    End Sub

    ''' <summary>
    ''' Keeps the sum of header widths within the control width by taking the excess out of the
    ''' column just changed. Example: control width 400 and widths 200, 150 and 100 after the second
    ''' column changed give a total of 450, so that column becomes 100.
    ''' </summary>
    Private Sub OnColumnWidthChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnWidthChangedEventArgs) Handles Headers.ColumnWidthChanged
        If GetColumnHeadersWidth() > Width Then
            Columns(e.ColumnIndex).Width = Math.Max(0, Columns(e.ColumnIndex).Width - (GetColumnHeadersWidth() - Width))
        End If
        UpdateLayout()
        Refresh()
    End Sub

    ''' <summary>
    ''' Clamps the width while dragging by predicting the total with the proposed width. Example:
    ''' width 400, columns 200 and 150, dragging the second to 250 gives 450, so NewWidth becomes
    ''' 200; it never goes below 0.
    ''' </summary>
    Private Sub OnColumnWidthChanging(ByVal sender As Object, ByVal e As ColumnWidthChangingEventArgs) Handles Headers.ColumnWidthChanging
        Dim newTotalWidth As Integer = GetColumnHeadersWidth()
        newTotalWidth -= Columns(e.ColumnIndex).Width
        newTotalWidth += e.NewWidth
        If newTotalWidth > Me.Width Then
            e.NewWidth = Math.Max(0, e.NewWidth - (newTotalWidth - Me.Width))
        End If
        Redraw()
    End Sub

    Private Sub OnControlResize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Redraw()
    End Sub
    Private Sub OnAfterTreeCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView.AfterCollapse
        Redraw()
    End Sub

    Private Sub OnAfterTreeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView.AfterExpand
        Redraw()
    End Sub

    Private Sub TreeView_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView.AfterSelect
        Redraw()
    End Sub

    ''' <summary>
    ''' The tree draws lines and glyphs itself (OwnerDrawText); this paints the row text. Selected
    ''' rows use highlight colours when the tree has focus and control colours otherwise. In
    ''' right-hand mode every column is painted. Otherwise the loop runs once, for the last column,
    ''' showing node.Text. With no columns nothing is painted.
    ''' </summary>
    Private Sub OnTreeViewDrawNode(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawTreeNodeEventArgs) Handles TreeView.DrawNode
        Dim nodeBounds As New Rectangle(e.Bounds.X, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height)
        With e.Graphics
            ' Row area running from the node's indented left edge to the tree's right edge.
            Dim area As New Rectangle(nodeBounds.Left, nodeBounds.Top, TreeView.Width - nodeBounds.Left, nodeBounds.Height)
            Dim foreBrush As Brush = New SolidBrush(Me.ForeColor)
            Dim backBrush As Brush = New SolidBrush(Me.BackColor)
            If e.Node.IsSelected Then
                foreBrush.Dispose()
                backBrush.Dispose()
                If TreeView.Focused Then
                    foreBrush = New SolidBrush(Color.FromKnownColor(KnownColor.HighlightText))
                    backBrush = New SolidBrush(Color.FromKnownColor(KnownColor.Highlight))
                Else
                    foreBrush = New SolidBrush(Color.FromKnownColor(KnownColor.ControlText))
                    backBrush = New SolidBrush(Color.FromKnownColor(KnownColor.Control))
                End If
            End If
            Dim cellLeft As Integer = area.X
            For columnIndex As Integer = CInt(IIf(mExtraColumnsOnRight, 0, Math.Max(0, Columns.Count - 1))) To Columns.Count - 1
                Dim cellValue As String = Me.NodeValue(e.Node, CInt(IIf(mExtraColumnsOnRight, columnIndex, 0)))
                ' Each fill runs to the tree's right edge, so a later column's fill covers any
                ' text from earlier columns that overflows its width.
                .FillRectangle(backBrush, cellLeft, area.Y, TreeView.Width - cellLeft, area.Height)
                .DrawString(cellValue, Me.Font, foreBrush, cellLeft, area.Y)
                ' Column 0 starts at the node's indent, but column 1 starts at the absolute header
                ' width of column 0, so later columns line up with the headers at any depth.
                ' Example: indent 40 and widths 150 and 80 put cells at x 40, 150 and 230.
                If columnIndex = 0 Then
                    cellLeft = Columns(columnIndex).Width
                Else
                    cellLeft += Columns(columnIndex).Width
                End If
            Next
            foreBrush.Dispose()
            backBrush.Dispose()
        End With
    End Sub

#End Region

#Region " Methods"

    ''' <summary>
    ''' The placeholder column exists only while the header control's window rectangle is read. Its
    ''' height becomes the absolute height of the first layout row, and the column is removed before
    ''' the real columns are used. If no header handle comes back, that row keeps its existing
    ''' height.
    ''' </summary>
    Private Sub InitControl()

        Headers.BorderStyle = Windows.Forms.BorderStyle.None

        Headers.View = View.Details
        Headers.TabStop = False
        Headers.Visible = True
        Headers.Scrollable = False
        ScrollingHeaderPanel.Height = 100
        Headers.Columns.Insert(0, "Temp")
        Headers.Dock = DockStyle.None

        TableLayoutPanel.RowStyles(0).SizeType = SizeType.Absolute
        Dim HWND As IntPtr = SendMessage(Headers.Handle, LVM_GETHEADER, IntPtr.Zero, IntPtr.Zero)
        Dim r As RECT
        If HWND <> IntPtr.Zero Then
            ' GetWindowRect gives screen coordinates, but only the height difference is used, so
            ' the origin does not matter.
            GetWindowRect(New HandleRef(New Object(), HWND), r)
            TableLayoutPanel.RowStyles(0).Height = r.Bottom - r.Top
        End If
        TableLayoutPanel.RowStyles(1).SizeType = SizeType.AutoSize
        TableLayoutPanel.RowStyles(1).Height = 100

        Headers.Columns.RemoveAt(0)
        Headers.Dock = DockStyle.Fill
        ListPanel.Dock = DockStyle.Fill
        ScrollingHeaderPanel.Dock = DockStyle.Fill

        TreeView.BorderStyle = BorderStyle.None
        TreeView.Visible = True
        TreeView.SendToBack()
        TreeView.FullRowSelect = True
        TreeView.Visible = True
        TreeView.HideSelection = False
        TreeView.TabStop = True
        TreeView.Scrollable = True
        ' Only the text part is owner drawn, through OnTreeViewDrawNode.
        TreeView.DrawMode = TreeViewDrawMode.OwnerDrawText
    End Sub

    ''' <summary>
    ''' Copies the control's colours and font onto the children; called at load.
    ''' </summary>
    Private Sub UpdateStyle()
        ListPanel.ForeColor = Me.ForeColor
        TreeView.ForeColor = Me.ForeColor
        Headers.ForeColor = Me.ForeColor
        ListPanel.BackColor = Me.BackColor
        TreeView.BackColor = Me.BackColor
        Headers.BackColor = Me.BackColor
        Headers.Font = Me.Font
        ListPanel.Font = Me.Font
        TreeView.Font = Me.Font
    End Sub

    Private Function GetColumnHeadersWidth() As Integer
        Dim totalWidth As Integer = 0
        For Each columnHeader As ColumnHeader In Columns
            totalWidth += columnHeader.Width
        Next
        Return totalWidth
    End Function

    ''' <summary>
    ''' Invalidates the full tree area and re-runs the layout; the tree's Invalidated handler also
    ''' calls UpdateLayout.
    ''' </summary>
    Private Sub Redraw()
        TreeView.Invalidate(New Rectangle(0, 0, TreeView.Width, TreeView.Height))
        UpdateLayout()
    End Sub

    ''' <summary>
    ''' Any invalidation of the tree re-runs the layout, which in left-column mode also invalidates
    ''' the left panel, so both repaint together.
    ''' </summary>
    Private Sub OnTreeViewInvalidated(ByVal sender As Object, ByVal e As System.Windows.Forms.InvalidateEventArgs) Handles TreeView.Invalidated
        UpdateLayout()
    End Sub

    ''' <summary>
    ''' In right-hand mode the tree simply fills its parent. Otherwise, with two or more columns,
    ''' every column but the last goes to the left panel and the tree takes the rest. Example:
    ''' widths 120, 90 and 200 give a panel 210 wide at x 0 and a tree starting at x 210. With fewer
    ''' than two columns, nothing changes.
    ''' </summary>
    Private Sub UpdateLayout()
        If mExtraColumnsOnRight Then
            If TreeView.Dock <> DockStyle.Fill Then
                TreeView.Dock = DockStyle.Fill
            End If
        Else
            If Me.Columns.Count > 1 Then
                Dim adjustedTreeViewWidth As Integer = GetColumnHeadersWidth() - Me.Columns(Me.Columns.Count - 1).Width
                If TreeView.Dock <> DockStyle.None Then
                    TreeView.Dock = DockStyle.None
                    TreeView.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Right
                End If
                TreeView.Location = New Point(adjustedTreeViewWidth, 0)
                TreeView.Height = TreeView.Parent.Height
                TreeView.Width = TreeView.Parent.Width - adjustedTreeViewWidth
                LeftColumnPanel.Location = New Point(0, 0)
                LeftColumnPanel.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Top
                LeftColumnPanel.Height = LeftColumnPanel.Parent.Height
                LeftColumnPanel.Width = adjustedTreeViewWidth
                LeftColumnPanel.BackColor = TreeView.BackColor
                LeftColumnPanel.Invalidate()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Paints into an off-screen bitmap, then copies it in one draw. Rows start at the tree's top
    ''' node (GetNodeAt(0,0)) and advance by ItemHeight, matching the tree's rows since both start
    ''' at y 0. Only value index 1 is drawn. Example: height 200 and ItemHeight 18 allow 11 more
    ''' rows after the first, capped at the last visible node.
    ''' </summary>
    Private Sub OnLeftColumnPanelPaint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles LeftColumnPanel.Paint
        Using b As New Bitmap(LeftColumnPanel.Width, LeftColumnPanel.Height)
            Using g As Graphics = Graphics.FromImage(b)
                g.Clear(LeftColumnPanel.BackColor)
                If TreeView.Nodes.Count > 0 Then
                    Dim firstVisibleNode As TreeNode = TreeView.GetNodeAt(0, 0)
                    Dim visibleNodes As List(Of TreeNode) = Me.VisibleTreeNodes
                    Dim firstVisibleNodeIndex As Integer = Me.VisibleTreeNodes.IndexOf(firstVisibleNode)
                    Dim lastVisibleNodeIndex As Integer = firstVisibleNodeIndex + TreeView.Height \ TreeView.ItemHeight
                    Dim currentOffset As Integer = 0
                    For visibleNodeIndex As Integer = firstVisibleNodeIndex To Math.Min(lastVisibleNodeIndex, visibleNodes.Count - 1)
                        Using foreBrush As New SolidBrush(TreeView.ForeColor)
                            g.DrawString(Me.NodeValue(visibleNodes(visibleNodeIndex), 1), TreeView.Font, foreBrush, 0, currentOffset)
                        End Using
                        currentOffset += TreeView.ItemHeight
                    Next
                End If
            End Using
            e.Graphics.DrawImage(b, 0, 0)
        End Using
    End Sub

    ''' <summary>
    ''' Repaints the left column when the tree scrolls by wheel or scrollbar, since the tree's own
    ''' scrolling does not repaint the panel.
    ''' </summary>
    Private Sub TreeView_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeView.MouseWheel
        LeftColumnPanel.Invalidate()
    End Sub

    Private Sub TreeView_VerticalScroll(ByVal sender As System.Windows.Forms.TreeView) Handles TreeView.VerticalScroll
        LeftColumnPanel.Invalidate()
    End Sub

#End Region

#Region "User32.ddl - Scrollbarfunctions"

    ''' <summary>
    ''' Sequential layout with Left, Top, Right and Bottom in that order matches the Win32 RECT that
    ''' GetWindowRect fills.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Private Structure RECT
#Region " Constructors "

        Public Sub New(ByVal Rectangle As Rectangle)
            Me.New(Rectangle.Left, Rectangle.Top, Rectangle.Right, Rectangle.Bottom)
        End Sub

        Public Sub New(ByVal Left As Integer, ByVal Top As Integer, ByVal Right As Integer, ByVal Bottom As Integer)
            _Left = Left
            _Top = Top
            _Right = Right
            _Bottom = Bottom
        End Sub

#End Region

        Private _Left As Integer
        Private _Top As Integer
        Private _Right As Integer
        Private _Bottom As Integer

#Region " Properties "

        Public Property X() As Integer
            Get
                Return _Left
            End Get
            Set(ByVal Value As Integer)
                _Left = Value
            End Set
        End Property
        Public Property Y() As Integer
            Get
                Return _Top
            End Get
            Set(ByVal Value As Integer)
                _Top = Value
            End Set
        End Property
        Public Property Left() As Integer
            Get
                Return _Left
            End Get
            Set(ByVal Value As Integer)
                _Left = Value
            End Set
        End Property
        Public Property Top() As Integer
            Get
                Return _Top
            End Get
            Set(ByVal Value As Integer)
                _Top = Value
            End Set
        End Property
        Public Property Right() As Integer
            Get
                Return _Right
            End Get
            Set(ByVal Value As Integer)
                _Right = Value
            End Set
        End Property
        Public Property Bottom() As Integer
            Get
                Return _Bottom
            End Get
            Set(ByVal Value As Integer)
                _Bottom = Value
            End Set
        End Property

        ''' <summary>
        ''' Width and Height are derived; their setters move Right or Bottom and keep Left and Top.
        ''' Setting Location moves only Left and Top, so the size changes: RECT(10, 20, 110, 70) is
        ''' 100 by 50, and after Location (30, 30) it is 80 by 40.
        ''' </summary>
        Public Property Height() As Integer
            Get
                Return _Bottom - _Top
            End Get
            Set(ByVal Value As Integer)
                _Bottom = Value + _Top
            End Set
        End Property
        Public Property Width() As Integer
            Get
                Return _Right - _Left
            End Get
            Set(ByVal Value As Integer)
                _Right = Value + _Left
            End Set
        End Property


        Public Property Location() As Point
            Get
                Return New Point(Left, Top)
            End Get
            Set(ByVal Value As Point)
                _Left = Value.X
                _Top = Value.Y
            End Set
        End Property

        Public Property Size() As Size
            Get
                Return New Size(Width, Height)
            End Get
            Set(ByVal Value As Size)
                _Right = Value.Width + _Left
                _Bottom = Value.Height + _Top
            End Set
        End Property

#End Region

#Region " Operators "

        ''' <summary>
        ''' Converts using width and height; the reverse conversion uses Right and Bottom, so a
        ''' round trip keeps the same edges.
        ''' </summary>
        Public Shared Widening Operator CType(ByVal Rectangle As RECT) As Rectangle
            Return New Rectangle(Rectangle.Left, Rectangle.Top, Rectangle.Width, Rectangle.Height)
        End Operator

        Public Shared Widening Operator CType(ByVal Rectangle As Rectangle) As RECT
            Return New RECT(Rectangle.Left, Rectangle.Top, Rectangle.Right, Rectangle.Bottom)
        End Operator

        Public Shared Operator =(ByVal Rectangle1 As RECT, ByVal Rectangle2 As RECT) As Boolean
            Return Rectangle1.Equals(Rectangle2)
        End Operator

        Public Shared Operator <>(ByVal Rectangle1 As RECT, ByVal Rectangle2 As RECT) As Boolean
            Return Not Rectangle1.Equals(Rectangle2)
        End Operator

#End Region

        Public Overrides Function ToString() As String
            Return "{Left: " & _Left & "; " & "Top: " & _Top & "; Right: " & _Right & "; Bottom: " & _Bottom & "}"
        End Function

        Public Overloads Function Equals(ByVal Rectangle As RECT) As Boolean
            Return Rectangle.Left = _Left AndAlso Rectangle.Top = _Top AndAlso Rectangle.Right = _Right AndAlso Rectangle.Bottom = _Bottom
        End Function

        ''' <summary>
        ''' A Rectangle compares equal when its edges match; any other type gives False.
        ''' </summary>
        Public Overloads Overrides Function Equals(ByVal [Object] As Object) As Boolean
            If TypeOf [Object] Is RECT Then
                Return Equals(DirectCast([Object], RECT))
            ElseIf TypeOf [Object] Is Rectangle Then
                Return Equals(New RECT(DirectCast([Object], Rectangle)))
            End If
            Return False
        End Function

    End Structure

    ''' <summary>
    ''' This outer overload takes the message as UInt32 and is used for LVM_GETHEADER; the nested
    ''' tree class has its own Integer version.
    ''' </summary>
    <DllImport("user32.dll", SetLastError:=True, CharSet:=CharSet.Auto)> _
    Private Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal Msg As UInt32, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
    End Function

    <DllImport("user32.dll")> _
    Private Shared Function GetWindowRect(ByVal hWnd As HandleRef, ByRef lpRect As RECT) As Boolean
    End Function

    Private ReadOnly LVM_FIRST As UInt32 = &H1000
    ''' <summary>
    ''' Asks a ListView for the handle of its header control.
    ''' </summary>
    Private ReadOnly LVM_GETHEADER As UInt32 = LVM_FIRST + 31

#End Region

#Region "Properties"
    Private mColumnLeft As Integer = 0
    ''' <summary>
    ''' True by default, meaning extra columns are drawn inside the tree rows.
    ''' </summary>
    Private mExtraColumnsOnRight As Boolean = True
    Public Property ExtraColumnsOnRight() As Boolean
        Get
            Return mExtraColumnsOnRight
        End Get
        Set(ByVal Value As Boolean)
            ' Hides the left panel in right-hand mode and re-lays out, so the tree docks or shifts
            ' to match.
            mExtraColumnsOnRight = Value
            LeftColumnPanel.Visible = Not Value
            Redraw()
        End Set
    End Property


    ''' <summary>
    ''' Per-node values for column indexes 1 and up, filled through NodeValue.
    ''' </summary>
    Private mNodeValues As New Dictionary(Of TreeNode, Dictionary(Of Integer, String))
#End Region

End Class

End Namespace
