Namespace Library.SharedClass
''' <summary>
''' Stand-in for the handler of the main window's timer tick. It decodes nothing: the invoker calls
''' the target's public method of the name it is given, and the target, this class, bears none of
''' the names that the timer passes.
''' </summary>
Public Class TickHandler
    Private Shared ReadOnly Instance As New TickHandler()

    Public Shared Function GetInvoker() As TickHandler
        Return Instance
    End Function

    Public Shared Function GetTarget() As Object
        Return Instance
    End Function

    ''' <summary>
    ''' Calls the target's public method of that name with those arguments; a name that no method
    ''' bears is passed over.
    ''' </summary>
    Public Function Invoke(ByVal target As Object, ByVal name As String, ByVal args As Object()) As Object
        Dim method = target.GetType().GetMethod(name)
        If method Is Nothing Then
            Return Nothing
        End If
        Return method.Invoke(target, args)
    End Function
End Class
End Namespace
