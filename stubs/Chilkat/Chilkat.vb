' Stand-in for Chilkat.Zip / Chilkat.ZipEntry (the maker's native zip library for .NET, not served here).
' Only the members the editor calls. The zip work is done by System.IO.Compression; the self-extracting
' Windows exe (WriteExe, WriteExeToMemory and its Exe*/AutoRun* settings) is a Windows format, so those
' calls write the plain zip instead and the settings are only kept.
Imports System.IO
Imports System.IO.Compression

Namespace Global.Chilkat

    Public Class ZipEntry
        Public Property FileName As String
        Private ReadOnly data As Byte()

        Friend Sub New(name As String, bytes As Byte())
            FileName = name
            data = bytes
        End Sub

        ''' <summary>The entry's uncompressed bytes.</summary>
        Public Function Inflate() As Byte()
            Return data
        End Function
    End Class

    Public Class Zip
        Private ReadOnly entries As New List(Of ZipEntry)

        Public Property FileName As String = ""
        Public Property Comment As String = ""
        Public Property LastErrorHtml As String = ""
        Public Property TempDir As String = ""
        Public Property AutoTemp As Boolean
        Public Property AutoRun As String = ""
        Public Property AutoRunParams As String = ""
        Public Property ExeUnzipDir As String = ""
        Public Property ExeIconFile As String = ""
        Public Property ExeWaitForSetup As Boolean
        Public Property ExeNoInterface As Boolean
        Public Property ExeFinishNotifier As Boolean
        Public Property ExeSilentProgress As Boolean

        Public Function UnlockComponent(unlockCode As String) As Boolean
            Return False ' a stand-in passes no purchase check
        End Function

        Public ReadOnly Property NumEntries As Integer
            Get
                Return entries.Count
            End Get
        End Property

        Public Function GetEntryByIndex(index As Integer) As ZipEntry
            Return entries(index)
        End Function

        ''' <summary>Reads the entries of an existing zip file.</summary>
        Public Function OpenZip(path As String) As Boolean
            Try
                entries.Clear()
                Using archive As ZipArchive = ZipFile.OpenRead(path)
                    For Each e As ZipArchiveEntry In archive.Entries
                        Using s As Stream = e.Open(), ms As New MemoryStream
                            s.CopyTo(ms)
                            entries.Add(New ZipEntry(e.FullName, ms.ToArray))
                        End Using
                    Next
                End Using
                FileName = path
                Return True
            Catch ex As Exception
                LastErrorHtml = ex.Message
                Return False
            End Try
        End Function

        Public Function AppendData(fileName As String, data As Byte()) As Boolean
            entries.Add(New ZipEntry(fileName, data))
            Return True
        End Function

        Public Function AppendString(fileName As String, str As String) As Boolean
            Return AppendData(fileName, System.Text.Encoding.UTF8.GetBytes(str))
        End Function

        ''' <summary>Adds a file by its name, or a folder's files below the folder's name.</summary>
        Public Function AppendOneFileOrDir(path As String, saveExtraPath As Boolean) As Boolean
            Try
                If Directory.Exists(path) Then
                    Dim root As String = IO.Path.GetDirectoryName(path.TrimEnd(IO.Path.DirectorySeparatorChar))
                    For Each f As String In Directory.GetFiles(path, "*", SearchOption.AllDirectories)
                        AppendData(f.Substring(root.Length).TrimStart(IO.Path.DirectorySeparatorChar), File.ReadAllBytes(f))
                    Next
                Else
                    AppendData(If(saveExtraPath, path, IO.Path.GetFileName(path)), File.ReadAllBytes(path))
                End If
                Return True
            Catch ex As Exception
                LastErrorHtml = ex.Message
                Return False
            End Try
        End Function

        Public Function WriteToMemory() As Byte()
            Using ms As New MemoryStream
                Using archive As New ZipArchive(ms, ZipArchiveMode.Create, True)
                    For Each e As ZipEntry In entries
                        Using s As Stream = archive.CreateEntry(e.FileName).Open()
                            Dim data As Byte() = e.Inflate()
                            s.Write(data, 0, data.Length)
                        End Using
                    Next
                End Using
                Return ms.ToArray
            End Using
        End Function

        ''' <summary>The plain zip (no self-extracting exe here).</summary>
        Public Function WriteExeToMemory() As Byte()
            Return WriteToMemory()
        End Function

        ''' <summary>Writes the plain zip to path (no self-extracting exe here).</summary>
        Public Function WriteExe(path As String) As Boolean
            Try
                File.WriteAllBytes(path, WriteToMemory())
                Return True
            Catch ex As Exception
                LastErrorHtml = ex.Message
                Return False
            End Try
        End Function

        Public Sub CloseZip()
            entries.Clear()
        End Sub

        Public Sub Dispose()
            entries.Clear()
        End Sub
    End Class

End Namespace
