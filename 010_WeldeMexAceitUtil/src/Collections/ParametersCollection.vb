Imports System.Collections.ObjectModel

Namespace Collections
''' <summary>
''' Represents a collection of strings whose values represent the parameters of a function
''' </summary>
''' <remarks>Paramters are in parsed form suitable for compilation into an expression.
''' The original formatting of the parameters is not retained.</remarks>
Public Class ParametersCollection
    Inherits GenericCollection(Of String)

    Private mFunctionName As String
    Private mHasFunctionAssignment As Boolean
    Private mFunctionAssignment As String

    ''' <summary>
    ''' Create an instance of this collection by parsing a function
    ''' </summary>
    ''' <param name="function">The function to parse</param>
    Public Sub New(ByVal [function] As String)
        MyBase.New()

        ' Only the first '=' before the first '(' counts. Everything before it becomes the
        ' assignment, so "x=SUM(a,b)" gives FunctionAssignment "x". With no such '=', index stays
        ' -1 and parsing starts at position 0.
        Dim index As Integer = [function].IndexOf("="c)
        Dim firstParen As Integer = [function].IndexOf("("c)
        If firstParen >= 0 AndAlso index > firstParen Then index = -1
        If index >= 0 Then
            mHasFunctionAssignment = True
            mFunctionAssignment = [function].Substring(0, index)
        End If

        ' nextChar points just past the first '(' after the assignment. The name length takes in
        ' that parenthesis, so "x=SUM(a,b)" gives FunctionName "SUM(".
        Dim nextChar As Integer = [function].IndexOf("("c, index + 1) + 1
        Me.mFunctionName = [function].Substring(index + 1, nextChar - index - 1)
        Dim length As Integer
        Dim depth As Integer
        Dim literal As Boolean
        Dim quoted As Boolean
        With [function]
            ' final is the last character, taken to be the closing ')'; it is never copied into a
            ' parameter.
            Dim final As Integer = .Length - 1
            Do While nextChar < final
                length = 0
                depth = 0
                literal = False
                quoted = False
                index = nextChar
                ' Scans up to the first top-level comma. Text in single or double quotes is
                ' skipped, and depth counts the nested parentheses.
                Do While index < final AndAlso length = 0
                    Dim c As Char = .Chars(index)
                    If quoted Then
                        If c = "'"c Then quoted = False
                    ElseIf literal Then
                        If c = """"c Then literal = False
                    ElseIf c = "'"c Then
                        quoted = True
                    ElseIf c = """"c Then
                        literal = True
                    ElseIf c = "("c Then
                        depth += 1
                    ElseIf c = ")"c Then
                        depth -= 1
                    ElseIf c = ","c AndAlso depth = 0 Then
                        length = index - nextChar
                    End If
                    index += 1
                Loop
                If length > 0 Then
                    MyBase.Add(.Substring(nextChar, length))
                Else
                    ' The last parameter runs to just before final.
                    MyBase.Add(.Substring(nextChar, final - nextChar))
                End If
                ' index is one past the comma, so the next parameter starts after it. Spaces are
                ' kept, so "f(a, b)" yields "a" and " b".
                nextChar = index
            Loop
        End With

    End Sub

    Public Property FunctionName() As String
        Get
            Return Me.mFunctionName
        End Get
        Set(ByVal value As String)
            Me.mFunctionName = value
        End Set
    End Property

    Public Property FunctionAssignment() As String
        Get
            Return Me.mFunctionAssignment
        End Get
        Set(ByVal Value As String)
            Me.mFunctionAssignment = Value
        End Set
    End Property

    Public Property HasFunctionAssignment() As Boolean
        Get
            Return Me.mHasFunctionAssignment
        End Get
        Set(ByVal Value As Boolean)
            Me.mHasFunctionAssignment = Value
        End Set
    End Property

    Default Public Overloads Property Item(ByVal index As Integer) As String
        Get
            Return MyBase.Item(index)
        End Get
        Set(ByVal value As String)
            ' An out-of-range index is ignored without an exception. Remove followed by Insert
            ' keeps the item at the same position.
            If index >= 0 AndAlso index < Me.Count Then
                MyBase.RemoveAt(index)
                MyBase.Insert(index, value)
            End If
        End Set
    End Property

End Class
End Namespace
