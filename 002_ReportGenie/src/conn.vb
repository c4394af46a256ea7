''' <summary>
''' Value type holding two public strings, a title and its text.
''' </summary>
Structure conn
    Dim title As String
    Dim text As String
End Structure
