' Text box for decimal input that lets through only digits, backspace and the current culture's
' separators and negative sign, then clamps the value into Minimum..Maximum when focus leaves.
' While disabled it shows no text. mText holds the last committed text: OnLeave and disabling
' write it, and the Enabled setter puts it back on re-enabling.
Option Compare Text

Imports System.Windows.Forms
Imports System.Globalization


Namespace Forms

    Public Class NumericTextBox

        Inherits System.Windows.Forms.TextBox


        ' Members
        Private mMinimum As Decimal
        Private mMaximum As Decimal
        Private mText As String = String.Empty


        ' Properties
        Public Property DecimalValue As Decimal
            Get
                ' Parses with the current culture and throws on empty or non-numeric text, which
                ' includes the blank text shown while disabled.
                Return Decimal.Parse(Me.Text)
            End Get
            Set(value As Decimal)
                Me.Text = value.ToString
            End Set
        End Property

        Public Property Minimum As Decimal
            Get
                Return mMinimum
            End Get
            Set(value As Decimal)
                mMinimum = value
            End Set
        End Property

        Public Property Maximum As Decimal
            Get
                Return mMaximum
            End Get
            Set(value As Decimal)
                mMaximum = value
            End Set
        End Property

        Public Shadows Property Enabled As Boolean
            Get
                Return MyBase.Enabled
            End Get
            Set(value As Boolean)
                ' Acting only on a real change keeps a second disable from overwriting the saved
                ' text with the blank one.
                If value <> MyBase.Enabled Then
                    If value Then
                        Me.Text = mText
                    Else
                        mText = Me.Text
                        Me.Text = String.Empty
                    End If
                    MyBase.Enabled = value
                End If
            End Set
        End Property

        ' Methods
        Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
            MyBase.OnKeyPress(e)

            Dim numberInfo As NumberFormatInfo = _
              System.Globalization.CultureInfo.CurrentCulture.NumberFormat

            Dim nds As String = numberInfo.NumberDecimalSeparator
            Dim ngs As String = numberInfo.NumberGroupSeparator
            Dim ns As String = numberInfo.NegativeSign
            Dim keyInput As String = e.KeyChar.ToString()

            ' Only which characters may be typed is checked, not where they go, so text such as
            ' "1-2" can still be entered; OnLeave then replaces it.
            If Not ((Char.IsDigit(e.KeyChar)) OrElse _
               (keyInput.Equals(nds)) OrElse _
               (keyInput.Equals(ngs)) OrElse _
               (keyInput.Equals(ns)) OrElse e.KeyChar = vbBack) Then
                e.Handled = True
            End If

        End Sub

        Protected Overrides Sub OnLeave(ByVal e As System.EventArgs)

            ' Empty text is kept and unparsable text becomes Minimum. Out-of-range values snap to
            ' the nearer bound: with 0..100, "150" becomes "100" and "-5" becomes "0".
            If Me.Text <> String.Empty Then
                Dim test As Decimal
                If Decimal.TryParse(Me.Text, test) Then
                    If test < mMinimum Then
                        Me.Text = mMinimum.ToString()
                    ElseIf test > mMaximum Then
                        Me.Text = mMaximum.ToString()
                    End If
                Else
                    Me.Text = mMinimum.ToString()
                End If
            End If

            mText = Me.Text

            MyBase.OnLeave(e)

        End Sub


    End Class

End Namespace
