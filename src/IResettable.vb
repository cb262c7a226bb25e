''' <summary>
'''   An object that can be reset.
''' </summary>
Friend Interface IResettable
    ''' <summary>
    '''   Resets this instance.
    ''' </summary>
    Sub Reset()
End Interface
