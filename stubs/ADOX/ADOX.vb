' Stand-in for ADOX (Microsoft ADO Ext. for DDL and Security, COM), used by SQL2.CreateADODatabase to create
' an Access file. Access (Jet) does not run on Mono, so Create always refuses.
Namespace Global.ADOX
    Public Class Catalog
        Public Function Create(connectString As String) As Object
            Throw New NotSupportedException("Access (Jet/ADOX) databases cannot be created: Jet does not run on Mono. Use MySQL or SQLite.")
        End Function
    End Class
End Namespace
