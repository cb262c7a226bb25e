''' <summary>
'''   Holds a value that may or may not have been created.
''' </summary>
Friend Interface IValueHolder

    ''' <summary>
    '''   Determines if the value has been created or not.
    ''' </summary>
    ''' <returns>True if created, false otherwise.</returns>
    Function HasValue() As Boolean

    ''' <summary>
    '''   Gets the value.
    ''' </summary>
    ''' <returns>The value.</returns>
    Function GetValue() As Object

    ''' <summary>
    '''   Clears the held value.
    ''' </summary>
    Sub Clear()

End Interface
