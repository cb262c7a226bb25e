''' <summary>
'''   Provides a value holder.
''' </summary>
Friend Interface IHolderProvider
    ''' <summary>
    '''   Gets the value holder.
    ''' </summary>
    ''' <returns>The value holder.</returns>
    Function GetHolder() As IValueHolder
End Interface
