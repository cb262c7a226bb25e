Imports System.Security.Cryptography

''' <summary>
'''   Defines a block transform with its key and block sizes.
''' </summary>
Friend Interface IBlockCipher

    ''' <summary>
    '''   Gets the block size.
    ''' </summary>
    Function GetBlockSize() As Integer

    ''' <summary>
    '''   Gets the key size.
    ''' </summary>
    Function GetKeySize() As Integer

    ''' <summary>
    '''   Transforms one block of input into the output buffer.
    ''' </summary>
    Function TransformBlock(input As Byte(), inputOffset As Integer, inputCount As Integer, output As Byte(), outputOffset As Integer, random As RandomNumberGenerator) As Integer

End Interface
