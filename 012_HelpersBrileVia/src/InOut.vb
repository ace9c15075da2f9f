Imports System.Threading
Imports System.Text
Imports System.IO

''' <summary>
''' Shared file and conversion helpers. Most of them report failure through a ByRef err string
''' instead of throwing. err is only written on failure and never cleared, so callers should
''' reset it first.
''' </summary>
Public Class InOut

#Region "--- ReadData / WriteData Functions ---"

    ''' <summary>
    ''' Reads a file and returns its content. In case of error, 
    ''' err string is filled with the error message
    ''' </summary>
    ''' <param name="Path">File to read</param>
    ''' <param name="err">In case of error, the string "err" will contain the error message</param>
    Public Shared Function ReadTextData(ByVal Path As String, ByRef err As String) As String
        ' A missing file returns "" and leaves err untouched. A read failure also returns ""
        ' but sets err.
        Dim retData As String = ""

        Dim file As New FileInfo(Path)
        If file.Exists Then
            Try
                Dim stream As New StreamReader(Path)
                retData = stream.ReadToEnd
                stream.Close()
                stream.Dispose()
            Catch ex As Exception
                err = "Cannot read file!"
            End Try
        End If

        Return retData
    End Function

    ''' <summary>
    ''' Write a file. If file does not exist, it will be created; 
    ''' If file exists, will be overwritten
    ''' In case of error, err string is filled with the error message.
    ''' </summary>
    ''' <param name="Path">File path</param>
    ''' <param name="Text">Text</param>
    ''' <param name="err">In case of error, the string "err" will contain the error message</param>
    Public Shared Sub WriteTextData(ByVal Path As String, ByVal Text As String, ByRef err As String)
        Dim errStr As String = ""

        'Check file existing
        Dim file As New FileInfo(Path)
        ' If creation fails, the write below is still tried, and its own failure message
        ' replaces err.
        If file.Exists = False Then
            Try
                Dim stream As FileStream = file.Create
                stream.Close()
            Catch ex As Exception
                err = "Cannot create file!"
            End Try
        End If

        'Overwrites/Writes file
        Try
            ' False means the file is truncated rather than appended to.
            Dim stream As New StreamWriter(Path, False)
            stream.Write(Text)
            stream.Flush()
            stream.Close()
        Catch ex As Exception
            err = "Cannot overwrite file!"
        End Try

    End Sub

#End Region

#Region "--- Stream/MemoryStream/Bytes/String Conversion ---"

    ''' <summary>
    ''' Stream => String
    ''' </summary>
    Public Shared Function StreamToString(ByVal inStream As Stream) As String
        ' The reader is never closed, so inStream stays open for the caller. Reading starts at
        ' the current position.
        Dim reader As New StreamReader(inStream, System.Text.Encoding.UTF8)
        Return reader.ReadToEnd
    End Function

    ''' <summary>
    ''' String => Stream
    ''' </summary>
    Public Shared Function StringToStream(ByVal inStr As String, ByVal enc As Encoding) As Stream
        Dim data() As Byte = enc.GetBytes(inStr)
        Return New MemoryStream(data)
    End Function

    ''' <summary>
    ''' String => ByteArray (UTF8)
    ''' </summary>
    Public Shared Function StringToByteArray(ByVal str As String) As Byte()
        Return StringToByteArray(str, System.Text.Encoding.UTF8)
    End Function

    ''' <summary>
    ''' String => ByteArray (Unicode 16bit)
    ''' </summary>
    ''' <remarks>Useful for performing MS SQLServer Image query</remarks>
    Public Shared Function StringToByteArray_Unicode(ByVal str As String) As Byte()
        ' UTF-16 little-endian uses 2 bytes per character, so "AB" becomes 4 bytes.
        Return StringToByteArray(str, System.Text.Encoding.Unicode)
    End Function

    ''' <summary>
    ''' String => ByteArray
    ''' </summary>
    Public Shared Function StringToByteArray(ByVal str As String, ByVal enc As Encoding) As Byte()
        Return enc.GetBytes(str)
    End Function

    ''' <summary>
    ''' ByteArray => String (Encoding=Default)
    ''' </summary>
    Public Shared Function ByteArrayToString(ByRef bytes() As Byte) As String
        ' Encoding.Default is the system ANSI code page, while StringToByteArray uses UTF-8,
        ' so non-ASCII text may not survive a round trip between the two.
        Return ByteArrayToString(bytes, System.Text.Encoding.Default)
    End Function

    ''' <summary>
    ''' ByteArray => String
    ''' </summary>
    Public Shared Function ByteArrayToString(ByRef bytes() As Byte, ByVal enc As Encoding) As String
        Dim retStr As String = ""

        If bytes IsNot Nothing AndAlso bytes.Length > 0 Then
            retStr = enc.GetString(bytes)
        End If

        Return retStr
    End Function

    ''' <summary>
    ''' Stream => ByteArray
    ''' </summary>
    Public Shared Function StreamToByteArray(ByVal inStream As Stream, ByVal streamLength As Long) As Byte()
        Dim binReader As BinaryReader
        Dim count As Integer

        binReader = New BinaryReader(inStream)
        count = 0

        ' In VB the array bound is the last index, so streamLength 10 gives indices 0 to 9 and
        ' streamLength 0 gives an empty array. ReadByte throws if the stream ends early.
        Dim array As Byte() = New Byte(streamLength - 1) {}
        Do While count < streamLength
            array(count) = binReader.ReadByte
            count += 1
        Loop

        Return array
    End Function

    ''' <summary>
    ''' MemoryStream => String
    ''' </summary>
    Public Shared Function MemoryStreamToString(ByVal ms As MemoryStream, ByVal enc As Encoding) As String
        ' ToArray returns the whole content no matter where Position is.
        Return enc.GetString(ms.ToArray)
    End Function

    ''' <summary>
    ''' String => MemoryStream
    ''' </summary>
    Public Shared Function StringToMemoryStream(ByVal str As String) As MemoryStream
        Dim ms As MemoryStream = New MemoryStream
        Dim writer As New StreamWriter(ms, New UTF8Encoding(False), 1024, True)
        writer.Write(str)
        writer.Flush()
        writer.Close()

        Return ms
    End Function

#End Region

#Region "--- File <-- String/ByteArray ---"

    ''' <summary>
    ''' File => String (Encoding must be same to creation of file)
    ''' </summary>
    Public Shared Function FileToString(ByRef err As String, ByVal inFilePath As String) As String
        Dim retStr As String = ""
        Try
            ' The file is always read as UTF-8. On failure err holds the exception message and
            ' "" is returned.
            Dim reader As New StreamReader(inFilePath, System.Text.Encoding.UTF8)
            retStr = reader.ReadToEnd
            reader.Close()
            reader.Dispose()
        Catch ex As Exception
            err = ex.Message
        End Try
        Return retStr
    End Function

    ''' <summary>
    ''' File => ByteArray
    ''' </summary>
    ''' <remarks>err is filled on error. Function returns "Nothing" on error</remarks>
    Public Shared Function FileToByteArray(ByRef err As String, ByVal inFilePath As String) As Byte()
        Dim retBytes() As Byte = Nothing
        Dim fStream As FileStream = Nothing

        Try
            fStream = New FileStream(inFilePath, FileMode.Open, FileAccess.Read)
        Catch ex As Exception
            err = String.Format("Cannot open file ""{0}""!\n\n{1}", inFilePath, ex.Message)
        End Try

        ' A zero-length file also returns Nothing with err set.
        If fStream IsNot Nothing AndAlso fStream.Length > 0 Then
            Dim reader As New BinaryReader(fStream)
            ' Length - 1 as the upper bound gives exactly Length bytes, and they are read in a
            ' single Read call.
            Dim data() As Byte = New Byte(fStream.Length - 1) {}
            reader.Read(data, 0, fStream.Length)
            reader.Close()
            fStream.Close()
            fStream.Dispose()
            retBytes = data
        ElseIf fStream IsNot Nothing Then
            fStream.Close()
            err = String.Format("File ""{0}"" is empty!", inFilePath)
        End If

        Return retBytes
    End Function

    ''' <summary>
    ''' Check if File is accessible (read only? no access?)
    ''' </summary>
    ''' <param name="Path">File to check</param>
    Public Shared Function FileIsAccessible(ByVal Path As String) As Boolean
        Dim retVal As Boolean = False
        Try
            ' Only read access is tested, and any failure, including a missing file, gives
            ' False.
            Dim fstream As FileStream = New FileStream(Path, FileMode.Open, FileAccess.Read)
            fstream.Close()
            fstream.Dispose()
            retVal = True
        Catch ex As Exception
            retVal = False
        End Try

        Return retVal
    End Function

    ''' <summary>Salva una sequenza di bytes su un file generato</summary>
    Public Shared Function BytesToFile(ByRef err As String, ByVal inBytes() As Byte, ByVal savePath As String) As Boolean
        Dim flag As Boolean = False

        ' FileMode.Create truncates an existing file. The open is outside the Try, so a
        ' failure to open throws to the caller; only write failures set err and return False.
        Dim fstream As FileStream = New FileStream(savePath, FileMode.Create)
        Try
            fstream.Write(inBytes, 0, inBytes.Length)
            flag = True
        Catch ex As Exception
            err = "Cannot write buffer on """ & savePath & """!"
        Finally
            fstream.Close()
        End Try

        Return flag
    End Function

#End Region

#Region "--- Files & Directories Functions / Others ---"

    ''' <summary>
    ''' Copies all files from a directory to another.
    ''' </summary>
    ''' <param name="sourceFolder">Folder to copy from</param>
    ''' <param name="destinationFolder">Folder to copy to</param>
    ''' <param name="patterns">Array of Pattern used for files filter
    ''' If null or not specified, every file and directory will be copied</param>
    Public Shared Sub CopyAllFiles(ByRef err As String, ByVal sourceFolder As String, ByVal destinationFolder As String, ByVal patterns As String())
        ' Patterns filter files only; every subfolder is visited no matter what the patterns
        ' are. Overlapping patterns can list a file twice. Existing destination files are not
        ' overwritten, so those copies fail and set err. err keeps only the last message.
        Dim arrayItems As New ArrayList()

        ' Gets the list of file names in the current folder
        ' and adds them to the ArrayList object
        Dim pattern As String
        If patterns Is Nothing OrElse patterns.Length = 0 Then
            arrayItems.AddRange(Directory.GetFiles(sourceFolder))
        Else
            For Each pattern In patterns
                arrayItems.AddRange(Directory.GetFiles(sourceFolder, pattern))
            Next
        End If

        ' Creates the destination directory if it doesn't exist
        If Not File.Exists(destinationFolder) Then
            Try
                Directory.CreateDirectory(destinationFolder)
            Catch ex As Exception
                err = ex.Message
            End Try
        End If

        ' Copies the files
        For Each fileName As String In arrayItems
            Try
                File.Copy(fileName, Path.Combine(destinationFolder, Path.GetFileName(fileName)))
            Catch ex As Exception
                err = ex.Message
            End Try
        Next

        ' Execute a recursive call for each subfolder
        For Each folderName As String In Directory.GetDirectories(sourceFolder)
            ' The subfolder name is appended to the destination, so the relative folder
            ' structure is kept.
            CopyAllFiles(err, folderName, Path.Combine(destinationFolder, Path.GetFileName(folderName)), patterns)
        Next

    End Sub

    ''' <summary>
    ''' Copy a file on a destination path. If file exists, it will be overwritten.
    ''' </summary>
    ''' <param name="err">String containing error message on error.</param>
    ''' <param name="sourceFilePath">Path of file to be moved</param>
    ''' <param name="destFilePath">Destination path (must contain file name with extension)</param>
    Public Shared Function CopyFile(ByRef err As String, ByVal sourceFilePath As String, ByVal destFilePath As String) As Boolean
        Dim flag As Boolean = False
        Try
            File.Copy(sourceFilePath, destFilePath, True)
            flag = True
        Catch ex As Exception
            err = "Cannot duplicate file on """ & destFilePath & """!"
        End Try
        Return flag
    End Function

    ''' <summary>
    ''' Deletes a directory and all files contained in it.
    ''' </summary>
    ''' <param name="dirPath">Directory to delete</param>
    Public Shared Sub DeleteDirectory(ByVal dirPath As String)
        ' Children are removed first because DirectoryInfo.Delete without the recursive flag
        ' only removes an empty folder. Every failure is swallowed, so the folder may still
        ' exist afterwards.
        Dim dir As New DirectoryInfo(dirPath)
        If dir.Exists = True Then

            ' First list all subfolders
            For Each di As DirectoryInfo In dir.GetDirectories
                DeleteDirectory(di.FullName)
            Next

            ' Then delete all files
            For Each df As FileInfo In dir.GetFiles
                DeleteFile(df.FullName)
            Next

            ' Then delete directory
            Try
                dir.Delete()
            Catch ex As Exception
                ' Do nothing
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Deletes all files and subdirectories contained in a directory.
    ''' </summary>
    ''' <param name="dirPath">Directory path</param>
    Public Shared Sub DeleteDirectoryContent(ByVal dirPath As String)
        ' Same as DeleteDirectory, except that dirPath itself is kept.
        Dim dir As New DirectoryInfo(dirPath)
        If dir.Exists = True Then

            ' First list all subfolders
            For Each di As DirectoryInfo In dir.GetDirectories
                DeleteDirectory(di.FullName)
            Next

            ' Then delete all files
            For Each df As FileInfo In dir.GetFiles
                DeleteFile(df.FullName)
            Next

        End If
    End Sub

    ''' <summary>
    ''' Deletes a file
    ''' </summary>
    ''' <param name="filePath">File path to be deleted</param>
    Public Shared Sub DeleteFile(ByVal filePath As String)
        ' A missing file is a no-op, and delete errors are swallowed.
        Dim file As New FileInfo(filePath)
        If file.Exists = True Then
            Try
                file.Delete()
            Catch ex As Exception
                ' Do nothing
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Search a Byte Array inside a ByteArray
    ''' </summary>
    ''' <param name="searchIn">ByteArray where searching</param>
    ''' <param name="searchFor">ByteArray to be searched</param>
    ''' <remarks>
    ''' Function returns -1 if target index is not found.
    ''' The function does not support wildcards.
    ''' </remarks>
    Public Shared Function ByteArrayIndexSearch(ByVal searchIn() As Byte, ByVal searchFor() As Byte) As Integer
        ' Returns the index of the first full occurrence of searchFor, or -1. After a partial
        ' match fails, i goes back to the start of that match and the Next moves on one byte,
        ' so overlapping candidates are still found. For example, {1,1,2} in {1,1,1,2} fails
        ' at index 2, restarts at 1 and returns 1.
        Dim i As Integer = 0
        Dim c As Integer = 0

        ' -1 means "not found" - Default
        ByteArrayIndexSearch = -1

        ' Nothing to match?
        If (searchIn Is Nothing OrElse searchIn.Length = 0) Or (searchFor Is Nothing OrElse searchFor.Length = 0) Then
            Exit Function
        End If

        ' Check source bytes (search array)
        For i = 0 To searchIn.Length - 1

            ' Check comparison byte (search target array)
            If Object.Equals(searchIn(i), searchFor(c)) Then

                ' First byte? then starting index will be this index
                If c = 0 Then ByteArrayIndexSearch = i

                ' increment
                c += 1

                ' Check end condition
                If c = searchFor.Length Then Exit For
            Else

                ' Restart right after the start of the partial match
                If c > 0 Then i = ByteArrayIndexSearch

                ' Unmatched condition => -1
                ByteArrayIndexSearch = -1
                c = 0
            End If
        Next

        ' Partial match at the end of the array => not found
        If c < searchFor.Length Then ByteArrayIndexSearch = -1
    End Function

    ''' <summary>
    ''' Grants "Modify" access level to the specified user on specified 
    ''' directory
    ''' </summary>
    ''' <param name="ex">Exception handling</param>
    ''' <param name="windowsAccountUserName"></param>
    ''' <param name="folderName">Directory</param>
    Public Shared Function GrantModifyAccessToFolder(ByRef ex As Exception, _
                                                     ByVal windowsAccountUserName As String, _
                                                     ByVal folderName As String) As Boolean
        ' Returns False without setting ex for an empty name, an empty folder name or a
        ' missing folder. Only a thrown exception sets ex, including a Nothing argument or an
        ' account name that cannot be resolved.
        Dim directoryInfo As System.IO.DirectoryInfo = Nothing
        Dim directorySecurity As System.Security.AccessControl.DirectorySecurity = Nothing
        Dim permission As System.Security.AccessControl.FileSystemAccessRule = Nothing
        Try
            If windowsAccountUserName.Length < 1 Then Return False
            If folderName.Length < 1 Then Return False
            If Not System.IO.Directory.Exists(folderName) Then Return False

            directoryInfo = New IO.DirectoryInfo(folderName)
            directorySecurity = directoryInfo.GetAccessControl
            ' ContainerInherit with ObjectInherit and PropagationFlags.None applies the rule
            ' to the folder, its subfolders and its files.
            permission = New System.Security.AccessControl.FileSystemAccessRule(windowsAccountUserName, _
                                                                                System.Security.AccessControl.FileSystemRights.Modify, _
                                                                                System.Security.AccessControl.InheritanceFlags.ContainerInherit Or _
                                                                                System.Security.AccessControl.InheritanceFlags.ObjectInherit, _
                                                                                System.Security.AccessControl.PropagationFlags.None, _
                                                                                System.Security.AccessControl.AccessControlType.Allow)

            ' SetAccessRule replaces any existing Allow rules for this account instead of
            ' adding to them. Nothing changes on disk until SetAccessControl writes the ACL
            ' back.
            directorySecurity.SetAccessRule(permission)
            directoryInfo.SetAccessControl(directorySecurity)
            Return True
        Catch exc As Exception
            ex = exc
            Return False
        End Try
    End Function

#End Region

End Class
