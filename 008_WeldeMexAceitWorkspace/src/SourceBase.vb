Imports WeldeMex.Aceit.Util.Broadcasting
Imports System.Runtime.InteropServices
Imports System.Text

<Guid("E3BCF777-EE80-499D-9A7C-A087D3E919E7")>
<ComVisible(True)>
Public MustInherit Class SourceBase
    Inherits BroadcasterBase
    Implements ISourceBase, IDisposable


    Public MustOverride ReadOnly Property Type As SourceTypeEnum Implements ISourceBase.Type
    Public MustOverride ReadOnly Property Name As String Implements ISourceBase.Name
    Public MustOverride Property IsModified As Boolean Implements ISourceBase.IsModified

    'Common Methods
    Public MustOverride Function GetBytes() As Byte() Implements ISourceBase.GetBytes
    Public MustOverride Sub SetBytes(ByVal data As Byte()) Implements ISourceBase.SetBytes
    Public MustOverride Function GetText(encoding As TextEncodingEnum) As String Implements ISourceBase.GetText
    Public MustOverride Sub SetText(data As String, encoding As TextEncodingEnum) Implements ISourceBase.SetText
    ''' <summary>
    ''' The public Commit overloads forward here with Me as caller, and Commit() uses force = False.
    ''' </summary>
    Protected Friend MustOverride Overloads Sub Commit(ByVal force As Boolean, caller As SourceBase)
    Public MustOverride Sub Revert() Implements ISourceBase.Revert
    ''' <summary>
    ''' Copy calls this with Nothing for both parent and name.
    ''' </summary>
    Protected Friend MustOverride Overloads Function CopyTo(parent As SourceBase, name As String) As SourceBase

    'Internal State
    Private mParent As SourceBase, mChildren As New SourceCollection, mTimestamp As Date = Date.MinValue, mOwner As Integer = -1

    ''' <summary>
    ''' The parent is stored as given. mTimestamp stays Date.MinValue and mOwner stays -1, because
    ''' nothing in this class assigns them.
    ''' </summary>
    Protected Sub New(parent As SourceBase)
        MyBase.New()
        mParent = parent
    End Sub
    Protected Sub New()
        MyBase.New()
    End Sub

    Public Overridable ReadOnly Property FullName As String
        Get
            Return Name
        End Get
    End Property

    Public Overridable ReadOnly Property Children As SourceCollection Implements ISourceBase.Children
        Get
            Return mChildren
        End Get
    End Property

    Public ReadOnly Property Parent As SourceBase Implements ISourceBase.Parent
        Get
            Return mParent
        End Get
    End Property

    Public ReadOnly Property Timestamp As Date Implements ISourceBase.Timestamp
        Get
            Return mTimestamp
        End Get
    End Property

    Public ReadOnly Property Owner As Integer Implements ISourceBase.Owner
        Get
            Return mOwner
        End Get
    End Property

    ''' <summary>
    ''' With a type named SomeSource and Name "a", this returns SomeSource("a"). When Name is
    ''' Nothing or empty, the getter returns Nothing.
    ''' </summary>
    Protected Overrides ReadOnly Property InstanceName As String
        Get
            Dim strTypeName As String = TypeName(Me)
            Dim strName As String = Me.Name
            If strName IsNot Nothing AndAlso strName.Length > 0 Then
                Return String.Format("{0}(""{1}"")", strTypeName, Me.Name)
            End If
        End Get
    End Property

    ''' <summary>
    ''' GetBytes is called twice, once for the Nothing check and once to decode. If it returns
    ''' Nothing, the result is Nothing. A Nothing encoding throws ArgumentException.
    ''' </summary>
    Public Function GetData(encoding As Encoding) As String
        If encoding IsNot Nothing Then
            If GetBytes() IsNot Nothing Then
                Return encoding.GetString(GetBytes())
            End If
        Else
            Throw New ArgumentException("invalid encoding")
        End If
    End Function

    ''' <summary>
    ''' Both Nothing and "" are stored as an empty byte array, so this path never passes Nothing to
    ''' SetBytes.
    ''' </summary>
    Public Sub SetData(data As String, encoding As Encoding)
        If encoding IsNot Nothing Then
            If data IsNot Nothing AndAlso data.Length > 0 Then
                SetBytes(encoding.GetBytes(data))
            Else
                SetBytes(New Byte() {})
            End If
        Else
            Throw New ArgumentException("invalid encoding")
        End If
    End Sub

    Public Overloads Sub Commit()
        Commit(False, Me)
    End Sub

    Public Overridable Overloads Sub Commit(force As Boolean) Implements ISourceBase.Commit
        Commit(force, Me)
    End Sub

    Public Overridable Function Copy() As SourceBase Implements ISourceBase.Copy
        Return CopyTo(Nothing, Nothing)
    End Function
    ''' <summary>
    ''' This holds the id of the first group added with exactly BroadcastTypeFlags.Modify. A value
    ''' of -1 makes BroadcastModification do nothing.
    ''' </summary>
    Private mModificationBroadcastGroupId As Integer = -1
    ''' <summary>
    ''' A negative result from AddBroadcastGroup is bitwise-complemented, so -3 becomes 2. Only a
    ''' type equal to Modify, not one combined with other flags, sets mModificationBroadcastGroupId.
    ''' The listener is checked for Nothing before any group is added.
    ''' </summary>
    Public Overridable Overloads Function AddListener(listener As IBroadcastListener, type As BroadcastTypeFlags) As Integer Implements ISourceBase.AddListener
        If listener Is Nothing Then
            Throw New ArgumentNullException("listener")
        End If
        Dim groupId As Integer = MyBase.AddBroadcastGroup(type)
        If groupId < 0 Then
            groupId = Not groupId
        End If
        MyBase.AddListener(listener, groupId)
        If mModificationBroadcastGroupId < 0 AndAlso type = BroadcastTypeFlags.Modify Then
            mModificationBroadcastGroupId = groupId
        End If
        Return groupId
    End Function

    ''' <summary>
    ''' A Nothing listener is silently ignored. A type with no group throws
    ''' InvalidOperationException. A listener that is not in the group throws ArgumentException.
    ''' </summary>
    Public Overridable Overloads Sub RemoveListener(listener As IBroadcastListener, type As BroadcastTypeFlags) Implements ISourceBase.RemoveListener
        If listener IsNot Nothing Then
            Dim groupId As Integer = MyBase.GetBroadcastGroupId(type)
            If groupId >= 0 Then
                If MyBase.HasListener(listener, groupId) Then
                    MyBase.RemoveListener(listener, groupId)
                Else
                    Throw New ArgumentException("listener not registered in the specified group")
                End If
            Else
                Throw New InvalidOperationException("group does not exist")
            End If
        End If
    End Sub

    Public Overridable Sub Dispose() Implements IDisposable.Dispose, ISourceBase.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Listeners added under any other type never receive this broadcast.
    ''' </summary>
    Protected Sub BroadcastModification()
        If mModificationBroadcastGroupId >= 0 Then
            MyBase.BeginBroadcast(Me, New BroadcastArgs(BroadcastTypeFlags.Modify), mModificationBroadcastGroupId)
        End If
    End Sub

    ''' <summary>
    ''' An enum value not listed here falls out of the Select, and the function returns Nothing.
    ''' </summary>
    Protected Function GetEncoding(encoding As TextEncodingEnum) As Encoding
        Select Case encoding
            Case TextEncodingEnum.ASCII
                Return System.Text.Encoding.ASCII
            Case TextEncodingEnum.BigEndianUnicode
                Return System.Text.Encoding.BigEndianUnicode
            Case TextEncodingEnum.Default
                Return System.Text.Encoding.Default
            Case TextEncodingEnum.Unicode
                Return System.Text.Encoding.Unicode
            Case TextEncodingEnum.UTF7
                Return System.Text.Encoding.UTF7
            Case TextEncodingEnum.UTF8
                Return System.Text.Encoding.UTF8
        End Select
    End Function

    ''' <summary>
    ''' Each child is disposed and its exceptions are swallowed, so one failing child does not stop
    ''' the rest. Setting mChildren to Nothing makes a repeat Dispose skip the loop, and Children
    ''' then returns Nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If disposing AndAlso mChildren IsNot Nothing Then
            'notify children
            For Each child As SourceBase In mChildren
                Try
                    child.Dispose()
                Catch ex As Exception
                End Try
            Next
            mChildren = Nothing
        End If
    End Sub

End Class
