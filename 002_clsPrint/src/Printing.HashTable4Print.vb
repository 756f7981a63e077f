' Sets a key's value in HashTable4Print, overwriting an existing entry or adding a new one.
Partial Public Class Printing
    Private Sub HashTableAddOrUpdate4Print(ByVal Key As Object, ByVal Value As Object)
        If HashTable4Print.ContainsKey(Key) Then
            HashTable4Print.Item(Key) = Value
        Else
            HashTable4Print.Add(Key, Value)
        End If
    End Sub
End Class
