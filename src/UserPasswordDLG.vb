''' <summary>
''' Declares the class; this file adds no members to it.
''' </summary>
Public Class UserPasswordDLG

End Class
