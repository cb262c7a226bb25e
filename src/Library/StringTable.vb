Namespace Library.Common
''' <summary>
''' Stand-in for the program's table of hidden strings. It decodes nothing and holds no text: it
''' hands back the number it is asked for, as text.
''' </summary>
Public Module StringTable
    Public Function GetString(ByVal id As Integer) As String
        Return id.ToString()
    End Function
End Module
End Namespace
