''' <summary>
'''   Represents a range with a low and a high bound.
''' </summary>
Friend Structure Range
    ''' <summary>
    '''   The low bound.
    ''' </summary>
    Dim Low As Integer
    ''' <summary>
    '''   The high bound.
    ''' </summary>
    Dim High As Integer
End Structure
