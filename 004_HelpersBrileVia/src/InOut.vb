Imports System.IO
Imports System.Web.UI
Imports System.Text
Imports System.Security.Cryptography
Imports System.DirectoryServices

''' <summary>
''' Static file and stream helpers. Most of them report failure through the ByRef err string and
''' assign it only on failure, so a caller must clear err before the call to tell success apart.
''' </summary>
Public Class InOut
    ''' <summary>
    ''' Reads the text from the file on the specified path.
    ''' </summary>
    ''' <param name="Path">File path</param>
    ''' <param name="err">Error message (if any)</param>
    ''' <remarks></remarks>
    Public Shared Function ReadTextData(ByVal Path As String, ByRef err As String) As String
        Dim result As String = ""
        Dim TextFile As New FileInfo(Path)
        ' A missing file returns "" and leaves err untouched, just like an empty file does.
        If TextFile.Exists Then
            Try
                ' StreamReader picks the encoding from a byte order mark if there is one, and
                ' otherwise reads UTF-8.
                Dim Reading As New StreamReader(Path)
                result = Reading.ReadToEnd
                Reading.Close()
                Reading.Dispose()
            Catch ex As Exception
                ' The exception detail is dropped. Only this fixed message reaches the caller.
                err = "Cannot read file!"
            End Try
        End If
        Return result
    End Function


    ''' <summary>
    ''' Write text overriding it on the specified path.
    ''' </summary>
    ''' <param name="Path">File text path</param>
    ''' <param name="Text">The text to be written</param>
    ''' <param name="err">Error message (if any)</param>
    ''' <remarks></remarks>
    Public Shared Sub WriteTextData(ByVal Path As String, ByVal Text As String, ByRef err As String)
        Dim result As String = ""
        Dim TextFile As New FileInfo(Path)
        ' If creating the file fails, the write below is still attempted. Its message, if any,
        ' replaces this one.
        If Not TextFile.Exists Then
            Try
                Dim NewTxtFile As FileStream = TextFile.Create
                NewTxtFile.Close()
            Catch ex As Exception
                err = "Cannot create file!"
            End Try
        End If
        Try
            ' Append is False, so any existing content is truncated before writing.
            Using Writing As New StreamWriter(Path, False)
                Writing.Write(Text)
                Writing.Flush()
                Writing.Close()
            End Using
        Catch ex As Exception
            err = "Cannot overwrite file!"
        End Try
    End Sub


    ''' <summary>
    ''' Converts Stream to String
    ''' </summary>
    ''' <param name="inStream"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function StreamToString(ByVal inStream As Stream) As String
        'Use StreamReader for convert Stream to String
        Dim reader As New StreamReader(inStream, Encoding.UTF8)
        ' The reader is not closed, so inStream stays open. Reading starts from the stream's
        ' current position.
        Return reader.ReadToEnd()
    End Function


    ''' <summary>
    ''' Converts String to Stream
    ''' </summary>
    ''' <param name="inStr"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function StringToStream(ByVal inStr As String, ByVal enc As System.Text.Encoding) As Stream
        'Use Encoding class to transform String to Byte[], and use MemoryStream for Byte[] to Stream
        Dim buffer As Byte() = enc.GetBytes(inStr)
        ' The returned stream is at position 0 and ready to read.
        Return New MemoryStream(buffer)
    End Function


    ''' <summary>
    ''' Gets bytes array from a string converted with UTF8 default encoding.
    ''' </summary>
    ''' <param name="str">The string to be converted in bytes.</param>
    ''' <returns>An array of bytes.</returns>
    ''' <remarks></remarks>
    Public Shared Function StringToByteArray(ByVal str As String) As Byte()
        Return InOut.StringToByteArray(str, Encoding.UTF8)
    End Function


    ''' <summary>
    ''' Gets bytes array from a string converted with Unicode default encoding.
    ''' </summary>
    ''' <param name="str">The string to be converted in bytes.</param>
    ''' <returns>An array of bytes.</returns>
    ''' <remarks></remarks>
    Public Shared Function StringToByteArray_Unicode(ByVal str As String) As Byte()
        Return InOut.StringToByteArray(str, Encoding.Unicode)
    End Function


    ''' <summary>
    ''' Gets bytes array from a string converted with specified encoding
    ''' </summary>
    ''' <param name="str">The string to be converted in bytes.</param>
    ''' <param name="enc">The encoding used.</param>
    ''' <returns>An array of bytes.</returns>
    ''' <remarks></remarks>
    Public Shared Function StringToByteArray(ByVal str As String, ByVal enc As Encoding) As Byte()
        Return enc.GetBytes(str)
    End Function


    ''' <summary>
    ''' Gets the string from a byte array, using default System encoding
    ''' </summary>
    ''' <param name="bytes">The byte array reference containing the string.</param>
    ''' <returns>The string saved in the byte array.</returns>
    ''' <remarks></remarks>
    Public Shared Function ByteArrayToString(ByRef bytes As Byte()) As String
        ' On .NET Framework, Encoding.Default is the system ANSI code page, not UTF-8. Bytes
        ' from StringToByteArray (UTF-8) can decode differently here for non-ASCII text.
        Return InOut.ByteArrayToString(bytes, Encoding.Default)
    End Function

    ''' <summary>
    ''' Gets the string from a byte array, using specified encoding
    ''' </summary>
    ''' <param name="bytes">The byte array reference containing the string.</param>
    ''' <returns>The string saved in the byte array.</returns>
    ''' <remarks></remarks>
    Public Shared Function ByteArrayToString(ByRef bytes As Byte(), ByVal enc As Encoding) As String
        Dim str As String = ""
        ' Nothing or an empty array gives "".
        If bytes IsNot Nothing AndAlso bytes.Length > 0 Then
            str = enc.GetString(bytes)
        End If
        Return str
    End Function


    ''' <summary>
    ''' Converts a Stream to a byte array.
    ''' </summary>
    ''' <param name="inStream">The Stream you want to convert.</param>
    ''' <param name="streamLength">The stream length, in Int64 object.</param>
    ''' <returns>Returns the byte array converted from the Stream specified.</returns>
    ''' <remarks></remarks>
    Public Shared Function StreamToByteArray(ByVal inStream As Stream, ByVal streamLength As Int64) As Byte()
        'Use BinaryReader for convert Stream to Byte[]
        If streamLength < 0 Then Return Nothing
        ' streamLength is the number of bytes to read from the current position. Zero gives an
        ' empty array, and a negative value returns Nothing. ReadByte throws if the stream
        ' ends first, and the reader is not closed, so inStream stays open.
        Dim binReader As BinaryReader = New BinaryReader(inStream)
        Dim i As Integer = 0
        Dim arr As Byte() = New Byte(CInt(streamLength - 1)) {}
        While i < streamLength
            arr(i) = binReader.ReadByte
            i = i + 1
        End While
        Return arr
    End Function


    ''' <summary>
    ''' Converts MemoryStream to String
    ''' </summary>
    ''' <param name="ms"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function MemoryStreamToString(ByVal ms As MemoryStream, ByVal enc As Encoding) As String
        'Stream convert to String
        Return enc.GetString(ms.ToArray())
    End Function

    ''' <summary>
    ''' Converts String to MemoryStream
    ''' </summary>
    ''' <param name="str"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function StringToMemoryStream(ByVal str As String) As MemoryStream
        'Use StreamWriter for convert String to MemoryStream
        Dim ms As MemoryStream = New MemoryStream
        ' StreamWriter writes UTF-8 without a byte order mark.
        Dim sw As StreamWriter = New StreamWriter(ms)
        sw.Write(str)
        sw.Flush()
        ' Closing the writer also closes ms, so its bytes are returned in a new open stream
        ' positioned at the start.
        sw.Close()
        Return New MemoryStream(ms.ToArray)
    End Function


    ''' <summary>
    ''' Convert a file content into a string
    ''' </summary>
    ''' <param name="err"></param>
    ''' <param name="inFilePath"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function FileToString(ByRef err As String, ByVal inFilePath As String) As String
        Dim ris As String = ""
        Try
            'Use StreamReader for convert Stream to String
            Dim lettore As StreamReader = New StreamReader(inFilePath, Encoding.UTF8)
            ris = lettore.ReadToEnd()
            lettore.Close()
            lettore.Dispose()
        Catch ex As Exception
            ' Unlike ReadTextData, a missing file ends up here, and the exception message goes
            ' to err as is.
            err = ex.Message
        End Try
        Return ris
    End Function


    ''' <summary>
    ''' Convert a file's binary content into a byte array
    ''' </summary>
    ''' <param name="err">The error string</param>
    ''' <param name="inFilePath">The file path</param>
    ''' <returns>A Byte array</returns>
    ''' <remarks></remarks>
    Public Shared Function FileToByteArray(ByRef err As String, ByVal inFilePath As String) As Byte()
        Dim ris As Byte() = Nothing 'Dichiaro e istanzio il Byte Array che conterrà lo _
        'Stream convertito
        Dim mFile As FileStream = Nothing 'Dichiaro e istanzio la variabile che manterrà lo Stream del file
        Try
            mFile = New FileStream(inFilePath, FileMode.Open, FileAccess.Read) 'Assegno lo Stream
            'del file (aperto in modalità di sola lettura) alla variabile mFile
            'con questo comando è anche possibile riconoscere se il file e accessibile
        Catch ex As Exception
            err = String.Format("Cannot open file ""{0}""!{2}{2}{1}", inFilePath, ex.Message, vbNewLine)
        End Try
        ' A failed open leaves mFile as Nothing and err keeps the open message.
        If mFile IsNot Nothing AndAlso mFile.Length > 0 Then
            Dim lBin As BinaryReader = New BinaryReader(mFile) 'Dichiaro e instanzio un BinaryReader _
            'che mi serve per leggere il contenuto dello Stream mFile, nella conversione
            Dim fileBytes(CInt(mFile.Length - 1)) As Byte 'L'array di Byte che conterrà lo stream convertito _
            'in Byte
            lBin.Read(fileBytes, 0, CInt(mFile.Length)) 'Legge lo Stream del file (mFile) e lo converte nel _
            'relativo array di Byte (fileBytes), senza offset
            lBin.Close() 'Chiude il BinaryReader
            mFile.Close() 'Chiude lo Stream del file
            mFile.Dispose()
            ris = fileBytes 'Ritorna l'array contenente lo Stream convertito, solo se non ci _
            'sono stati errori.
        ElseIf mFile IsNot Nothing Then
            mFile.Close()
            err = String.Format("File ""{0}"" is empty!", inFilePath)
        End If
        Return ris
    End Function


    ''' <summary>
    ''' Tells if a file is being used or is not locked, from reading or writing __
    ''' process, and can be used from another function.
    ''' </summary>
    ''' <param name="Path">The file path.</param>
    ''' <returns>True if the file can be accessed, false if not.</returns>
    ''' <remarks></remarks>
    Public Shared Function FileIsAccessible(ByVal Path As String) As Boolean
        ' Opening for read uses the default FileShare.Read. So a file that another process
        ' holds open for writing reports False, and so does a missing file. The answer can
        ' change right after it is returned.
        Dim result As Boolean = False
        Try
            Dim File As New FileStream(Path, FileMode.Open, FileAccess.Read)
            File.Close()
            File.Dispose()
            result = True
        Catch ex As Exception
            result = False
        End Try
        Return result
    End Function


    ''' <summary>
    ''' Write the bytes of a byte array to the stream of a new file
    ''' saved in the specified path.
    ''' </summary>
    ''' <param name="err">The error string</param>
    ''' <param name="inBytes"> </param>
    ''' <param name="savePath">The path where the new file will be saved.</param>
    ''' <returns>True if the file is written, false if not.</returns>
    ''' <remarks></remarks>
    Public Shared Function BytesToFile(ByRef err As String, ByVal inBytes() As Byte, ByVal savePath As String) As Boolean
        Dim ris As Boolean = False
        Dim mFile As FileStream 'Dichiaro lo Stream per il file
        ' FileMode.Create truncates an existing file or creates a new one. This open is
        ' outside the Try, so open failures throw to the caller instead of setting err.
        mFile = New FileStream(savePath, FileMode.Create) 'Istanzio lo Stream del file da allegare _
        'associandolo a quello presente nella directory di upload
        Try 'Per controllare eventuali errori in scrittura
            mFile.Write(inBytes, 0, inBytes.Length) 'Scrive l'array nello stream
            'del file situato in savePath
            ris = True 'Variabile di ritorno vera
        Catch ex As Exception
            err = "Cannot write buffer on """ & savePath & """!" 'Variabile di ritorno falsa -> l'upload fallisce
        Finally
            ' The stream closes even when the write fails, so a partly written file can remain
            ' at savePath.
            mFile.Close() 'Chiusura dello stream
        End Try
        Return ris
    End Function


    ''' <summary>
    ''' Move all files of a directory to another.
    ''' </summary>
    ''' <param name="sourceFolder">The source path to search files for.</param>
    ''' <param name="destinationFolder">The destination path.</param>
    ''' <param name="iterateForSubFolders">Tells if files in subfolders must be moved.</param>
    ''' <param name="err">A string containing an error message, if any.</param>
    ''' <param name="patterns">An optional String array containing search filters (i.e. "*.jpg" will search all .JPG files from path). _
    ''' Nothing value will iterates all files in the path.</param>
    ''' <remarks></remarks>
    Public Shared Sub MoveAllFiles(ByRef err As String, ByVal sourceFolder As String, ByVal destinationFolder As String, ByVal iterateForSubFolders As Boolean, ByVal patterns As String())
        Dim files As New ArrayList
        ' A file that matches several patterns is listed once.
        If patterns Is Nothing OrElse patterns.Length = 0 Then
            files.AddRange(Directory.GetFiles(sourceFolder))
        Else
            For Each pattern As String In patterns
                For Each f As String In Directory.GetFiles(sourceFolder, pattern)
                    If Not files.Contains(f) Then files.Add(f)
                Next
            Next
        End If
        ' File.Exists is False for a folder path, so CreateDirectory always runs. It does
        ' nothing when the folder already exists.
        If Not IO.File.Exists(destinationFolder) Then
            Try : Directory.CreateDirectory(destinationFolder) : Catch ex As Exception : err = ex.Message : End Try
        End If
        ' Each file has its own Try, so one failure does not stop the rest. err keeps only the
        ' last message.
        For Each file As String In files
            ' File.Move fails when the target file already exists.
            Try : IO.File.Move(file, Path.Combine(destinationFolder, Path.GetFileName(file))) : Catch ex As Exception : err = ex.Message : End Try
        Next
        If iterateForSubFolders Then 'Also moves in subfolders
            ' Subfolders are recreated by name under the destination, and the same patterns
            ' apply at every level. Only files move, so the source folders remain. A missing
            ' sourceFolder throws to the caller, because the listing calls are outside any
            ' Try.
            For Each Subfolder As String In Directory.GetDirectories(sourceFolder)
                Call MoveAllFiles(err, Subfolder, Path.Combine(destinationFolder, Path.GetFileName(Subfolder)), True, patterns)
            Next
        End If
    End Sub


    ''' <summary>
    ''' Copy all files of a directory to another.
    ''' </summary>
    ''' <param name="sourceFolder">The source path to search files for.</param>
    ''' <param name="destinationFolder">The destination path.</param>
    ''' <param name="iterateForSubFolders">Tells if files in subfolders must be copied.</param>
    ''' <param name="err">A string containing an error message, if any.</param>
    ''' <param name="patterns">An optional String array containing search filters (i.e. "*.jpg" will search all .JPG files from path). _
    ''' Nothing value will iterates all files in the path.</param>
    ''' <remarks></remarks>
    Public Shared Sub CopyAllFiles(ByRef err As String, ByVal sourceFolder As String, ByVal destinationFolder As String, ByVal iterateForSubFolders As Boolean, ByVal patterns As String())
        Dim files As New ArrayList
        ' A file that matches several patterns is listed once per pattern. Its repeat copy
        ' fails and sets err.
        If patterns Is Nothing OrElse patterns.Length = 0 Then
            files.AddRange(Directory.GetFiles(sourceFolder))
        Else
            For Each pattern As String In patterns
                files.AddRange(Directory.GetFiles(sourceFolder, pattern))
            Next
        End If
        If Not IO.File.Exists(destinationFolder) Then
            Try : Directory.CreateDirectory(destinationFolder) : Catch ex As Exception : err = ex.Message : End Try
        End If
        For Each file As String In files
            ' Overwrite is off, so existing targets keep their content and set err.
            Try : IO.File.Copy(file, Path.Combine(destinationFolder, Path.GetFileName(file))) : Catch ex As Exception : err = ex.Message : End Try
        Next
        If iterateForSubFolders Then 'Also copies in subfolders
            For Each Subfolder As String In Directory.GetDirectories(sourceFolder)
                Call CopyAllFiles(err, Subfolder, Path.Combine(destinationFolder, Path.GetFileName(Subfolder)), True, patterns)
            Next
        End If
    End Sub


    ''' <summary>
    ''' Copy a file
    ''' </summary>
    ''' <param name="err"></param>
    ''' <param name="sourceFilePath"></param>
    ''' <param name="destFilePath"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CopyFile(ByRef err As String, ByVal sourceFilePath As String, ByVal destFilePath As String) As Boolean
        Dim ris As Boolean = False
        Try
            ' Overwrite is on here, unlike in CopyAllFiles.
            IO.File.Copy(sourceFilePath, destFilePath, True)
            ris = True
        Catch ex As Exception
            err = "Cannot duplicate file on """ & destFilePath & """!"
        End Try
        Return ris
    End Function


    ''' <summary>
    ''' Delete a directory from disk, also removing the entire content.
    ''' </summary>
    ''' <param name="dirPath">The directory path on disk.</param>
    ''' <remarks></remarks>
    Public Shared Sub DeleteDirectory(ByVal dirPath As String)
        Dim myDir As New DirectoryInfo(dirPath)
        If myDir.Exists Then
            ' Children are removed first because DirectoryInfo.Delete() without the recursive
            ' flag fails on a non-empty folder. Failures are silent, so an undeletable file
            ' leaves its folders in place with no error reported.
            For Each Subfolder As DirectoryInfo In myDir.GetDirectories
                Call HelpersBrileVia.InOut.DeleteDirectory(Subfolder.FullName)
            Next
            For Each file As FileInfo In myDir.GetFiles
                Call HelpersBrileVia.InOut.DeleteFile(file.FullName)
            Next
            Try
                myDir.Delete()
            Catch ex As Exception
                'No privileges? No space? Impossible to access?
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Delete the content of a directory from disk.
    ''' </summary>
    ''' <param name="dirPath">The directory path on disk.</param>
    ''' <remarks></remarks>
    Public Shared Sub DeleteDirectoryContent(ByVal dirPath As String)
        ' Same removal as DeleteDirectory, but the folder itself is kept.
        Dim myDir As New DirectoryInfo(dirPath)
        If myDir.Exists Then
            For Each Subfolder As DirectoryInfo In myDir.GetDirectories
                Call HelpersBrileVia.InOut.DeleteDirectory(Subfolder.FullName)
            Next
            For Each file As FileInfo In myDir.GetFiles
                Call HelpersBrileVia.InOut.DeleteFile(file.FullName)
            Next
        End If
    End Sub


    ''' <summary>
    ''' Delete a file from disk.
    ''' </summary>
    ''' <param name="filePath">The file path on disk.</param>
    ''' <remarks></remarks>
    Public Shared Sub DeleteFile(ByVal filePath As String)
        Dim file As New FileInfo(filePath)
        ' A missing file does nothing, and delete failures are swallowed, so the caller cannot
        ' tell if the file is gone.
        If file.Exists Then
            Try
                file.Delete()
            Catch ex As Exception
                'No privileges? No space? Impossible to access?
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Searches for a byte index in a binary array, and returns the first position where it occurs.
    ''' </summary>
    ''' <param name="searchIn">The bytes array to be searched in (cannot be null).</param>
    ''' <param name="searchFor">the bytes array to be found (cannot be null).</param>
    ''' <returns>The first index position where the bytes are found, -1 if the search fails.</returns>
    ''' <remarks></remarks>
    Public Shared Function ByteArrayIndexSearch(searchIn As Byte(), searchFor As Byte()) As Int32
        Dim index As Int32 = 0, matchIndex As Int32 = 0, matchPos As Int32 = -1

        If searchIn Is Nothing OrElse searchIn.Length = 0 OrElse _
            searchFor Is Nothing OrElse searchFor.Length = 0 Then Return matchPos

        ' A naive scan. Searching {1,1,2} in {1,1,1,2} fails the partial match at index 2,
        ' then resumes at index 1 and returns 1.
        For index = 0 To searchIn.Length - 1
            If Object.Equals(searchIn(index), searchFor(matchIndex)) Then
                If matchIndex = 0 Then matchPos = index
                matchIndex += 1
                If matchIndex = searchFor.Length Then Exit For
            Else
                ' The scan restarts one past where the failed partial match began. Next adds
                ' one to matchPos, so overlapping starts are not skipped.
                If matchIndex > 0 Then index = matchPos
                matchPos = -1
                matchIndex = 0
            End If
        Next

        ' A match cut short by the end of searchIn is rejected.
        If matchIndex < searchFor.Length Then matchPos = -1

        Return matchPos
    End Function


    ''' <summary>
    ''' Grant full access rights to a folder to one user.
    ''' </summary>
    ''' <param name="ex">If an error occurs, it will be handled and stored here (thrown exception).</param>
    ''' <param name="windowsAccountUserName">The user name like  SERVERNAME\Administrator or COMPUTERNAME\User</param>
    ''' <param name="folderName">The target folder name (complete path)</param>
    ''' <returns>True if the user access is successfully modified, False if not.</returns>
    ''' <remarks></remarks>
    Public Shared Function GrantModifyAccessToFolder(ByRef ex As Exception, ByVal windowsAccountUserName As String, ByVal folderName As String) As Boolean
        Dim di As System.IO.DirectoryInfo = Nothing
        Dim ds As System.Security.AccessControl.DirectorySecurity = Nothing
        Dim rule As System.Security.AccessControl.FileSystemAccessRule = Nothing
        Try
            ' An empty account or folder returns False and leaves ex untouched. Nothing throws
            ' inside the Try, and the exception is returned through ex.
            If windowsAccountUserName.Length < 1 Then Return False
            If folderName.Length < 1 Then Return False
            If IO.Directory.Exists(folderName) = False Then Return False
            di = New System.IO.DirectoryInfo(folderName) 'create an instance
            ds = di.GetAccessControl 'retrieve DirectorySecurity instance which implements prev created DirectoryInfo instance
            ' The right granted is Modify: read, write, execute and delete, but not changing
            ' permissions or ownership. The inheritance flags carry it to all subfolders and
            ' files.
            rule = New System.Security.AccessControl.FileSystemAccessRule(windowsAccountUserName, _
                                System.Security.AccessControl.FileSystemRights.Modify, _
                                System.Security.AccessControl.InheritanceFlags.ObjectInherit Or _
                                System.Security.AccessControl.InheritanceFlags.ContainerInherit, _
                                System.Security.AccessControl.PropagationFlags.None, _
                                System.Security.AccessControl.AccessControlType.Allow)
            ' SetAccessRule replaces any existing Allow rules for this same account. Rules for
            ' other accounts are kept.
            ds.SetAccessRule(rule) 'add access rule (we do not remove any rules)
            ' Nothing changes on disk until this call. It needs the process to hold permission
            ' to change the folder's access list, or it throws and the method returns False.
            di.SetAccessControl(ds) 'set your new settings to the disk
            Return True
        Catch ex0 As Exception
            ex = ex0
            Return False
        End Try
    End Function
End Class
