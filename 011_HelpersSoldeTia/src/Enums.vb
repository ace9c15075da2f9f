Public Class Enums
    ''' <summary>
    ''' The RequestType column of the licence request history.
    ''' </summary>
    Public Enum ServiceRequestType
        NewOrder = 1
        Upgrade = 2
        Cancellation = 3
        Update = Upgrade
    End Enum
End Class
