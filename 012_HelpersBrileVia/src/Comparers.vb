''' <summary>
''' Non-generic IComparer implementations that order IO.FileInfo objects, for use with sorts such as
''' Array.Sort or ArrayList.Sort. CreationTime_ASC puts the oldest file first, CreationTime_DESC
''' puts the newest first, and Size puts the smallest first by byte length. Each converts both
''' arguments to IO.FileInfo, so an argument of any other type throws at that conversion, and a
''' Nothing argument fails when its property is read.
''' </summary>
Public Class Comparers

    Public Class FileInfo

        Public Class CreationTime_ASC
            Implements IComparer
            Public Function Compare(x As Object, y As Object) As Integer Implements System.Collections.IComparer.Compare
                Dim File1 As IO.FileInfo = x
                Dim File2 As IO.FileInfo = y
                If File1.CreationTime > File2.CreationTime Then
                    Return 1
                ElseIf File1.CreationTime < File2.CreationTime Then
                    Return -1
                Else
                    Return 0
                End If
            End Function
        End Class

        Public Class CreationTime_DESC
            Implements IComparer
            Public Function Compare(x As Object, y As Object) As Integer Implements System.Collections.IComparer.Compare
                ' The arguments are deliberately loaded crosswise, which reverses the ascending
                ' logic: if x was created before y, File1 (y) is later and 1 is returned, so x
                ' sorts after y.
                Dim File2 As IO.FileInfo = x
                Dim File1 As IO.FileInfo = y
                If File1.CreationTime > File2.CreationTime Then
                    Return 1
                ElseIf File1.CreationTime < File2.CreationTime Then
                    Return -1
                Else
                    Return 0
                End If
            End Function
        End Class

        Public Class Size
            Implements IComparer
            Public Function Compare(x As Object, y As Object) As Integer Implements System.Collections.IComparer.Compare
                Dim File1 As IO.FileInfo = x
                Dim File2 As IO.FileInfo = y
                ' Length is the file size in bytes; two files of equal size compare as 0, so their
                ' relative order is left to the sort.
                If File1.Length > File2.Length Then
                    Return 1
                ElseIf File1.Length < File2.Length Then
                    Return -1
                Else
                    Return 0
                End If
            End Function
        End Class
    End Class
End Class
