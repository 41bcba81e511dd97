' Converts between delimited text of name and value pairs and a NameValueCollection, in both
' directions, and wraps these helpers in a collection class whose constructors can start empty,
' copy another collection or parse text. Parse splits on the separators and adds each trimmed name
' and value; Join rebuilds text from the entries in their stored order.
Imports System.Collections.Specialized
Imports Microsoft.VisualBasic
Namespace Collections

    Public Class NameValueCollection : Inherits KeyedValueCollection(Of String)
        'NameValueCollection.Parse(ref, text, separator
        Public Shared Sub Parse(ByRef nameValueCollection As System.Collections.Specialized.NameValueCollection,
                ByVal text As String, ByVal pairingCharacter As Char, ByVal ParamArray listSeparators() As Char)
            ' Null or empty text leaves the collection untouched, and it is created only when a
            ' pair is found, so it may still be Nothing afterwards.
            If text Is Nothing OrElse text.Length <= 0 Then Return
            Dim listItems() As String = text.Split(listSeparators)
            For Each listItem As String In listItems
                Dim iLoc As Integer = listItem.IndexOf(pairingCharacter)
                ' iLoc > 0 skips items without the pairing character and items that start with it,
                ' so "a = 1; =2" split on ';' with '=' yields only a→1. Only the first pairing
                ' character splits, so "x=y=z" gives x→"y=z".
                If iLoc > 0 Then
                    If nameValueCollection Is Nothing Then
                        nameValueCollection = New NameValueCollection
                    End If
                    nameValueCollection.Add(Trim(listItem.Substring(0, iLoc)),
                        Trim(listItem.Substring(iLoc + 1)))
                End If
            Next
        End Sub

        Public Shared Function Join(ByVal nameValueCollection As System.Collections.Specialized.NameValueCollection, ByVal pairingCharacter As Char, ByVal listDelimiter As Char) As String
            Dim text As String
            If Not nameValueCollection Is Nothing AndAlso nameValueCollection.Count > 0 Then
                For index As Integer = 0 To nameValueCollection.Count - 1
                    Dim key As String = nameValueCollection.Keys(index)
                    Dim value As String = nameValueCollection.Item(index)
                    Dim pair As String = key & pairingCharacter & value
                    If Not text Is Nothing Then
                        text = text & listDelimiter & pair
                    Else
                        text = pair
                    End If
                Next
                ' For a null or empty collection the function returns Nothing, not an empty
                ' string.
                Join = text
            End If
        End Function

        Public Sub New()
        End Sub

        Public Sub New(ByVal collection As System.Collections.Specialized.NameValueCollection)
            MyBase.New(collection)
        End Sub

        Public Sub New(ByVal text As String, ByVal pairingCharacter As Char, ByVal ParamArray listSeparators() As Char)
            NameValueCollection.Parse(Me, text, pairingCharacter, listSeparators)
        End Sub

    End Class
End Namespace
