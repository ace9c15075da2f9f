''' <summary>
''' Class with no members, so it holds no state or behaviour.
''' </summary>
Public Class Ajax
End Class
