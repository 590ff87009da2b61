Imports IntraSell_DLL

''' <summary>
''' Declares no members, so it holds no state and no behaviour.
''' </summary>
Public Class AbstractClient


End Class
