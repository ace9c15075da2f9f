Namespace ASP
    ''' <summary>The precompiled application class of ~/Global.asax.</summary>
    Public Class global_asax
        Inherits Global.[Global]
    End Class
End Namespace
