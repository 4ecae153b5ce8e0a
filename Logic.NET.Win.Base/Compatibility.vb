' Declares an empty Compatibility class that has no members or state.
Imports Microsoft.VisualBasic

Public Class Compatibility

End Class
