Namespace Library.Common
''' <summary>
''' Facts about the running program.
''' </summary>
Public Module Info
    ''' <summary>
    ''' The program's version, read from its assembly.
    ''' </summary>
    Public ReadOnly AppV As String = Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString()
End Module
End Namespace
