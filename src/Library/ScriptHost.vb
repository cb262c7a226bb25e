Namespace Library.SharedClass
''' <summary>
''' Stand-in for the object that the main window hands to its pages as a host object. Nothing
''' calls a member of it, so it has none.
''' </summary>
<Runtime.InteropServices.ComVisible(True)>
<Runtime.InteropServices.ClassInterface(Runtime.InteropServices.ClassInterfaceType.AutoDual)>
Public Class ScriptHost
End Class
End Namespace
