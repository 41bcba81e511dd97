' Stand-in for the ADODB interop assembly (Microsoft ActiveX Data Objects), which no registry serves.
' Only the members 014's DatabaseConverter calls: a connection and a client-side, read-only recordset.
' The work is handed on to System.Data.Odbc; rows are held in a DataTable.
Imports System.Data.Odbc

Namespace ADODB

    Public Enum CursorLocationEnum
        adUseServer = 2
        adUseClient = 3
    End Enum

    Public Enum CursorTypeEnum
        adOpenStatic = 3
    End Enum

    Public Enum LockTypeEnum
        adLockReadOnly = 1
    End Enum

    Public Enum CommandTypeEnum
        adCmdText = 1
    End Enum

    Public Enum ObjectStateEnum
        adStateClosed = 0
        adStateOpen = 1
    End Enum

    ''' <summary>A connection to an ODBC data source.</summary>
    Public Class Connection

        Friend mConnection As OdbcConnection

        Public Sub Open(ByVal connectionString As String)
            mConnection = New OdbcConnection(connectionString)
            mConnection.Open()
        End Sub

        Public ReadOnly Property State() As ObjectStateEnum
            Get
                If mConnection IsNot Nothing AndAlso mConnection.State = ConnectionState.Open Then Return ObjectStateEnum.adStateOpen
                Return ObjectStateEnum.adStateClosed
            End Get
        End Property

        Public Sub Close()
            If mConnection IsNot Nothing Then mConnection.Close()
            mConnection = Nothing
        End Sub

    End Class

    ''' <summary>One column of the current row.</summary>
    Public Class Field

        Private ReadOnly mOwner As Recordset
        Private ReadOnly mColumn As DataColumn

        Friend Sub New(ByVal owner As Recordset, ByVal column As DataColumn)
            mOwner = owner
            mColumn = column
        End Sub

        Public ReadOnly Property Name() As String
            Get
                Return mColumn.ColumnName
            End Get
        End Property

        Public ReadOnly Property Value() As Object
            Get
                Return mOwner.CurrentRow.Row(mColumn)
            End Get
        End Property

    End Class

    ''' <summary>The columns of a recordset, by ordinal or name.</summary>
    Public Class Fields

        Private ReadOnly mOwner As Recordset

        Friend Sub New(ByVal owner As Recordset)
            mOwner = owner
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return mOwner.Table.Columns.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Object) As Field
            Get
                If TypeOf index Is String Then Return New Field(mOwner, mOwner.Table.Columns(CStr(index)))
                Return New Field(mOwner, mOwner.Table.Columns(Convert.ToInt32(index)))
            End Get
        End Property

    End Class

    ''' <summary>A client-side set of rows, read from a query.</summary>
    Public Class Recordset

        Friend Table As New DataTable()
        Private mView As DataView
        Private mPosition As Integer

        Public Property CursorLocation() As CursorLocationEnum = CursorLocationEnum.adUseServer

        Public ReadOnly Property Fields() As Fields
            Get
                Return New Fields(Me)
            End Get
        End Property

        ''' <summary>Opens a view over the rows held.</summary>
        Public Sub Open()
            mView = New DataView(Table)
            mPosition = 0
        End Sub

        ''' <summary>Runs a query on the connection and holds its rows.</summary>
        Public Sub Open(ByVal source As Object, ByVal activeConnection As Object, ByVal cursorType As CursorTypeEnum, ByVal lockType As LockTypeEnum, ByVal options As CommandTypeEnum)
            Using adapter As New OdbcDataAdapter(CStr(source), DirectCast(activeConnection, Connection).mConnection)
                adapter.Fill(Table)
            End Using
            Open()
        End Sub

        Public Sub MoveFirst()
            mPosition = 0
        End Sub

        Public Sub MoveNext()
            mPosition += 1
        End Sub

        Public ReadOnly Property EOF() As Boolean
            Get
                Return mPosition >= mView.Count
            End Get
        End Property

        Public ReadOnly Property RecordCount() As Integer
            Get
                Return mView.Count
            End Get
        End Property

        ''' <summary>The 1-based position of the current row.</summary>
        Public ReadOnly Property AbsolutePosition() As Integer
            Get
                Return mPosition + 1
            End Get
        End Property

        Public Property Sort() As String
            Get
                Return mView.Sort
            End Get
            Set(ByVal value As String)
                mView.Sort = value
                mPosition = 0
            End Set
        End Property

        Friend ReadOnly Property CurrentRow() As DataRowView
            Get
                Return mView(mPosition)
            End Get
        End Property

        Public Sub Close()
            mView = Nothing
            Table.Clear()
        End Sub

    End Class

End Namespace
