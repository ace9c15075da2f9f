''' <summary>
''' Declares an empty class that has no members and no behavior.
''' </summary>
Public Class WebSetup_OLD

End Class
