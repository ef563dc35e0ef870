''' <summary>
''' Wraps System.IO operations for reading a whole file as text, checking whether a file or folder
''' exists, deleting, creating, overwriting, copying, renaming and moving files, and creating
''' folders. The methods keep no state between calls and work only on the paths they are given.
''' Every exception a method catches is wrapped in an fccException that carries an operation suffix
''' or module name, and then rethrown. Delete, copy, rename and move reject blank paths and source
''' names without an extension. Delete, create, save, copy, rename and move return True whenever
''' they return at all.
''' </summary>
Public Class FileSystemHandler

#Region "File Handling"

    ''' <summary>
    ''' Returns the whole file as text, or an empty string when IsFileExists reports no file. An
    ''' fccException from IsFileExists, for example on a blank path, passes through unchanged. The
    ''' FileStream is closed in Finally, so the handle is released even if ReadToEnd fails.
    ''' </summary>
    Public Function OpenFileAsString(ByVal pi_strPath As String) As String
        Dim l_strFileValue As String = ""
        Dim l_fsReadFile As IO.FileStream
        Dim l_trStreamReader As IO.StreamReader

        If IsFileExists(pi_strPath) = True Then
            ' This is opened before the Try, so an exception here, for example if the file
            ' vanished after the check, reaches the caller unwrapped and there is nothing to
            ' close.
            l_fsReadFile = New IO.FileStream(pi_strPath, IO.FileMode.Open, IO.FileAccess.Read)
            Try
                l_trStreamReader = New IO.StreamReader(l_fsReadFile)
                l_trStreamReader.BaseStream.Seek(0, IO.SeekOrigin.Begin)
                l_strFileValue = l_trStreamReader.ReadToEnd()
            Finally
                l_fsReadFile.Close()
            End Try
            l_trStreamReader = Nothing
            l_fsReadFile = Nothing
        End If
        Return l_strFileValue

    End Function

    ''' <summary>
    ''' Returns True only when the path names an existing file; a directory path gives False because
    ''' FileInfo.Exists is false for directories. A blank or all-space path, a Nothing path (which
    ''' fails on Trim) and any other failure are all rethrown as an fccException with the suffix "
    ''' :- Is file exists.".
    ''' </summary>
    Public Function IsFileExists(ByVal pi_strFileNamePath As String) As Boolean
        Dim l_fiFileInfo As IO.FileInfo
        Dim l_bolResult As Boolean = False

        Try
            If pi_strFileNamePath.Trim = "" Then
                Throw New NullReferenceException("File name is not defined.")
            End If


            l_fiFileInfo = New IO.FileInfo(pi_strFileNamePath)

            If l_fiFileInfo.Exists = True Then
                l_bolResult = True
            End If

            l_fiFileInfo = Nothing
        Catch ex As Exception
            Dim loException As New fccException
            Dim strExtraMessage As String = " :- Is file exists."
            loException.GetErrorMessage(ex, strExtraMessage)

            Throw loException
        End Try


        Return l_bolResult
    End Function

    ''' <summary>
    ''' Deletes the file if it is present; a missing file is not an error and still returns True. A
    ''' blank path raises FileNotFoundException and a path without an extension raises
    ''' FileLoadException, and both are rewrapped. So a name such as README, whose Extension is
    ''' empty, is never deleted here.
    ''' </summary>
    Public Function DeleteFile(ByVal pi_strSourceFileNamePath As String) As Boolean
        Dim l_fiSourceFileInfo As IO.FileInfo
        Dim l_bolResult As Boolean = True

        Try
            If pi_strSourceFileNamePath.Trim <> "" Then

                l_fiSourceFileInfo = New IO.FileInfo(pi_strSourceFileNamePath)

                If l_fiSourceFileInfo.Extension <> "" Then
                    If l_fiSourceFileInfo.Exists = True Then
                        l_fiSourceFileInfo.Delete()
                    End If
                Else
                    Throw New IO.FileLoadException()
                End If
            Else
                Throw New IO.FileNotFoundException()
            End If
        Catch ex As Exception
            l_bolResult = False

            Dim loException As New fccException
            Dim strExtraMessage As String = " :- Delete file."
            loException.GetErrorMessage(ex, strExtraMessage)

            Throw loException
        End Try

        Return l_bolResult
    End Function

    ''' <summary>
    ''' FileMode.Create replaces any existing file, so afterwards the file holds exactly pi_strValue
    ''' in the given encoding, preceded by that encoding's preamble if it has one.
    ''' </summary>
    Public Function CreateFile(ByVal pi_strPath As String, ByVal pi_strValue As String, ByVal pi_EncodingType As System.Text.Encoding) As Boolean

        Dim l_bolResult As Boolean = True
        Dim l_fsWriteFile As IO.FileStream
        Dim l_swStreamWriter As IO.StreamWriter

        Try
            l_fsWriteFile = New IO.FileStream(pi_strPath, IO.FileMode.Create, IO.FileAccess.Write)
            l_swStreamWriter = New IO.StreamWriter(l_fsWriteFile, pi_EncodingType)
            l_swStreamWriter.BaseStream.Seek(0, IO.SeekOrigin.Begin)
            l_swStreamWriter.Write(pi_strValue)
            l_swStreamWriter.Flush()
            l_swStreamWriter.Close()
            l_fsWriteFile.Close()
            l_swStreamWriter = Nothing
            l_fsWriteFile = Nothing
        Catch ex As Exception
            l_bolResult = False
            ' The stream may still be Nothing if its constructor failed. Errors from Close are
            ' swallowed so that the original exception is the one rewrapped and reported.
            If l_fsWriteFile IsNot Nothing Then
                Try
                    l_fsWriteFile.Close()
                Catch
                End Try
            End If

            Dim loException As New fccException
            Dim strExtraMessage As String = " :- create file."
            loException.GetErrorMessage(ex, strExtraMessage)

            Throw loException
        End Try

        Return l_bolResult

    End Function

    ''' <summary>
    ''' OpenOrCreate does not truncate and the position starts at 0, so the text overwrites from the
    ''' start. The file is then cut at the end of the text, so no old content is left after it.
    ''' </summary>
    Public Function SaveFile(ByVal pi_strPath As String, ByVal pi_strValue As String, ByVal pi_EncodingType As System.Text.Encoding) As Boolean
        Dim l_bolResult As Boolean = True
        Dim l_fsWriteFile As IO.FileStream
        Dim l_swStreamWriter As IO.StreamWriter

        Try
            l_fsWriteFile = New IO.FileStream(pi_strPath, IO.FileMode.OpenOrCreate, IO.FileAccess.ReadWrite)
            l_swStreamWriter = New IO.StreamWriter(l_fsWriteFile, pi_EncodingType)
            l_swStreamWriter.BaseStream.Seek(0, IO.SeekOrigin.Current)
            l_swStreamWriter.Write(pi_strValue)
            l_swStreamWriter.Flush()
            ' Flush must come first so that Position counts every encoded byte. For example, a
            ' 10-byte file overwritten with 4 bytes is cut to 4 bytes instead of keeping old bytes
            ' 5 to 10.
            l_fsWriteFile.SetLength(l_fsWriteFile.Position)
            l_swStreamWriter.Close()
            l_fsWriteFile.Close()
            l_swStreamWriter = Nothing
            l_fsWriteFile = Nothing
        Catch ex As Exception
            l_bolResult = False
            If l_fsWriteFile IsNot Nothing Then
                Try
                    l_fsWriteFile.Close()
                Catch
                End Try
            End If

            Dim loException As New fccException
            Dim strExtraMessage As String = " :- save file."
            loException.GetErrorMessage(ex, strExtraMessage)

            Throw loException
        End Try

        Return l_bolResult

    End Function

    ''' <summary>
    ''' Copies over any existing destination. A destination with an extension is taken as the full
    ''' target file path; one without is taken as a folder, and the source's file name is appended
    ''' to it. A source that does not exist is skipped without error and the method still returns
    ''' True.
    ''' </summary>
    Public Function CopyFile(ByVal pi_strSourceFileNamePath As String, ByVal pi_strDestinationFileNamePath As String) As Boolean
        Dim l_fiSourceFileInfo As IO.FileInfo
        Dim l_fiDestinationFileInfo As IO.FileInfo
        Dim l_bolResult As Boolean = True

        Try
            If pi_strSourceFileNamePath.Trim <> "" And pi_strDestinationFileNamePath.Trim <> "" Then

                l_fiSourceFileInfo = New IO.FileInfo(pi_strSourceFileNamePath)

                If l_fiSourceFileInfo.Extension <> "" Then
                    If l_fiSourceFileInfo.Exists = True Then

                        l_fiDestinationFileInfo = New IO.FileInfo(pi_strDestinationFileNamePath)

                        If l_fiDestinationFileInfo.Extension <> "" Then
                            l_fiSourceFileInfo.CopyTo(pi_strDestinationFileNamePath, True)
                        Else
                            l_fiSourceFileInfo.CopyTo(pi_strDestinationFileNamePath & "\\" & l_fiSourceFileInfo.Name, True)
                        End If

                    End If
                Else
                    Throw New IO.FileLoadException()
                End If
            Else
                Throw New IO.FileNotFoundException()
            End If
        Catch ex As Exception
            Dim loException As New fccException
            Dim strExtraMessage As String = " :- Copy file."
            loException.GetErrorMessage(ex, strExtraMessage)

            Throw loException
        End Try

        Return l_bolResult

    End Function

    ''' <summary>
    ''' Renames within the source's own folder: pi_strNewFileName is joined to the source directory
    ''' as a bare name. If it has no extension, the source's extension is added, so renaming
    ''' C:\d\a.txt to b gives C:\d\b.txt. There is no existence check here, so a missing source
    ''' fails inside MoveTo and is rethrown as an fccException.
    ''' </summary>
    Public Function ReNameFile(ByVal pi_strSourceFileNamePath As String, ByVal pi_strNewFileName As String) As Boolean
        Dim l_fiSourceFileInfo As IO.FileInfo
        Dim l_fiDestinationFileInfo As IO.FileInfo
        Dim l_diSourceDirectoryInfo As IO.DirectoryInfo
        Dim l_bolResult As Boolean = True

        Try
            If pi_strSourceFileNamePath.Trim <> "" And pi_strNewFileName.Trim <> "" Then

                l_fiSourceFileInfo = New IO.FileInfo(pi_strSourceFileNamePath)

                If l_fiSourceFileInfo.Extension <> "" Then

                    l_diSourceDirectoryInfo = l_fiSourceFileInfo.Directory
                    l_fiDestinationFileInfo = New IO.FileInfo(pi_strNewFileName)

                    If l_fiDestinationFileInfo.Extension <> "" Then
                        l_fiSourceFileInfo.MoveTo(l_diSourceDirectoryInfo.FullName & "\" & pi_strNewFileName)
                    Else
                        l_fiSourceFileInfo.MoveTo(l_diSourceDirectoryInfo.FullName & "\" & pi_strNewFileName & l_fiSourceFileInfo.Extension)
                    End If
                Else
                    Throw New IO.FileLoadException()
                End If
            Else
                Throw New IO.FileNotFoundException()
            End If
        Catch ex As Exception
            l_bolResult = False

            Dim loException As New fccException
            Dim strExtraMessage As String = " :- Rename file."
            loException.GetErrorMessage(ex, strExtraMessage)

            Throw loException
        End Try

        Return l_bolResult

    End Function

    ''' <summary>
    ''' Moves the file, treating the destination as CopyFile does: with an extension it is the new
    ''' full path, without one it is a folder that receives the source's name. MoveTo does not
    ''' overwrite, so an existing target file makes the call throw, and the exception is rewrapped.
    ''' A missing source is skipped and the method returns True.
    ''' </summary>
    Public Function MoveFile(ByVal pi_strSourceFileNamePath As String, ByVal pi_strDestinationPath As String) As Boolean
        Dim l_fiSourceFileInfo As IO.FileInfo
        Dim l_fiDestinationFileInfo As IO.FileInfo
        Dim l_bolResult As Boolean = True

        Try
            If pi_strSourceFileNamePath.Trim <> "" And pi_strDestinationPath.Trim <> "" Then

                l_fiSourceFileInfo = New IO.FileInfo(pi_strSourceFileNamePath)

                If l_fiSourceFileInfo.Extension <> "" Then
                    If l_fiSourceFileInfo.Exists = True Then

                        l_fiDestinationFileInfo = New IO.FileInfo(pi_strDestinationPath)

                        If l_fiDestinationFileInfo.Extension <> "" Then
                            l_fiSourceFileInfo.MoveTo(pi_strDestinationPath)
                        Else
                            l_fiSourceFileInfo.MoveTo(pi_strDestinationPath & "\\" & l_fiSourceFileInfo.Name)
                        End If

                    End If
                Else
                    Throw New IO.FileLoadException()
                End If
            Else
                Throw New IO.FileNotFoundException()
            End If
        Catch ex As Exception
            Dim loException As New fccException
            Dim strExtraMessage As String = " :- Move file."
            loException.GetErrorMessage(ex, strExtraMessage)

            Throw loException
        End Try

        Return l_bolResult

    End Function

#End Region

#Region "Folder Handling"

    ''' <summary>
    ''' Returns False for a blank path or a folder that does not exist, and True otherwise; a file
    ''' path gives False because DirectoryInfo.Exists is false for files. A Nothing path fails on
    ''' Trim and is tagged err_error_002, while other failures get err_error_001.
    ''' </summary>
    Public Function IsFolderExist(ByVal FolderPath As String) As Boolean

        Dim RtnValue As Boolean = True
        Dim ModuleName As String = "File System handler. Folder Exist"

        Try
            If FolderPath.Trim = String.Empty Then
                RtnValue = False
            Else
                Dim dirInfo As New IO.DirectoryInfo(FolderPath)

                If dirInfo.Exists = False Then
                    RtnValue = False
                End If
                dirInfo = Nothing
            End If

        Catch ex As NullReferenceException
            ' This handler has to stay ahead of the general Exception handler, or it would never
            ' be reached.
            Dim loException As New fccException
            loException.ErrorNumber = "err_error_002"
            loException.GetErrorMessage(ex, ModuleName)
            Throw loException
        Catch exErr As Exception
            Dim loException As New fccException
            loException.ErrorNumber = "err_error_001"
            loException.GetErrorMessage(exErr, ModuleName)
            Throw loException
        End Try
        Return RtnValue
    End Function

    ''' <summary>
    ''' Description           : is to create a new folder.
    ''' Parameters/Arguments  : DestinationPath as string, NewFolderName as string
    ''' Return Value          : Boolean
    ''' Algo
    ''' 1. If DestinationPath are empty return false, else continue to step 2
    ''' 2. split up destination path where the path delimeter is "\" ( my Assumption ).
    ''' to get the root path
    ''' 3. add new folder name to the end of the path.
    ''' 4. create new folder.
    ''' </summary>
    ''' <param name="DestinationPath"></param>
    ''' <param name="NewFolderName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CreateFolder(ByVal DestinationPath As String,
                                 ByVal NewFolderName As String) As Boolean

        Dim RtnValue As Boolean = True
        Dim ModuleName As String = "File System handler. CreateFolder"

        Try

            ' Or evaluates both sides, so a Nothing value in either argument throws
            ' NullReferenceException, which lands in the general handler as err_error_001.
            If DestinationPath.Trim = String.Empty Or NewFolderName.Trim = String.Empty Then
                RtnValue = False
            Else
                'Point1
                Dim Temp As String = StrReverse(DestinationPath)
                ' Reversing the path and taking the first character reads its last character, so a
                ' backslash is added only when it is missing. Both C:\data and C:\data\ become
                ' C:\data\ before NewFolderName is appended.
                Temp = Mid(Temp, 1, 1)
                If Temp <> "\" Then
                    DestinationPath = DestinationPath & "\"
                End If
                DestinationPath = DestinationPath & NewFolderName

                'Point 4
                Dim dirInfo As New IO.DirectoryInfo(DestinationPath)

                ' An existing folder is left alone and still gives True. DirectoryInfo.Create also
                ' makes any missing parent folders along the path.
                If Not dirInfo.Exists Then
                    dirInfo.Create()
                End If

                dirInfo = Nothing
            End If

        Catch ex As IO.FileNotFoundException
            ' FileNotFoundException gets its own error number, err_error_003; every other
            ' exception falls through to err_error_001.
            Dim loException As New fccException
            loException.ErrorNumber = "err_error_003"
            loException.GetErrorMessage(ex, ModuleName)
            RtnValue = False
            Throw loException
        Catch exErr As Exception
            Dim loException As New fccException
            loException.ErrorNumber = "err_error_001"
            loException.GetErrorMessage(exErr, ModuleName)
            RtnValue = False
            Throw loException
        End Try

        Return RtnValue
    End Function

#End Region

End Class
