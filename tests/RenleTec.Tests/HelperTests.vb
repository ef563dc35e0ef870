Imports System.Security.Cryptography
Imports System.Text

Public Class CryptographyTests

    <Fact>
    Public Sub EncryptsToBase64AndDecryptsBack()
        Harness.Run(Sub()
                        ' Encrypt with no flag gives text that must differ from the input and
                        ' decrypt back exactly.
                        Dim cipher As String = clsCryptography.Encrypt("Pass word 1")
                        Assert.NotEqual("Pass word 1", cipher)
                        Assert.Equal("Pass word 1", clsCryptography.Decrypt(cipher))
                    End Sub)
    End Sub

    <Fact>
    Public Sub EncryptsRawAndDecryptsBack()
        Harness.Run(Sub()
                        ' With False passed to both calls, the round trip still gives back the
                        ' input.
                        Dim cipher As String = clsCryptography.Encrypt("Pass word 1", False)
                        Assert.Equal("Pass word 1", clsCryptography.Decrypt(cipher, False))
                    End Sub)
    End Sub

    <Fact>
    Public Sub BadCipherTextIsLoggedAndRethrown()
        Harness.Run(Sub()
                        ' A buffer of 200 bytes that Encrypt never produced is expected to fail
                        ' with CryptographicException. The log text captured while the inner
                        ' action runs must contain the resource text and the source " :-
                        ' Decrypt.".
                        Dim log As String = TestLog.Appended(Sub() Assert.Throws(Of CryptographicException)(Function() clsCryptography.Decrypt(Convert.ToBase64String(New Byte(199) {}))))
                        Assert.Contains("The text could not be encrypted or decrypted. ", log)
                        Assert.Contains(" :- Decrypt.", log)
                    End Sub)
    End Sub

End Class

Public Class CSVFileReaderTests

    <Fact>
    Public Sub ReadsRecordsAfterTheHeaderKeepingEmptyFields()
        Harness.Run(Sub()
                        Dim file As String = Path.Combine(TestLog.NewFolder(), "import.csv")
                        ' The first line is a header and is skipped. "A100,,5" keeps its empty
                        ' middle field. A quoted field keeps its comma, and the quote inside the
                        ' unquoted "5"" screen" stays in the value.
                        IO.File.WriteAllText(file, "stk_code,descr,qty" & vbCrLf & "A100,,5" & vbCrLf & "B200,Blue case," & vbCrLf & "C300,""Case, blue"",5"" screen" & vbCrLf)
                        Dim reader As New CSVFileReader
                        ' init returns the underlying StreamReader, so Peek can confirm that three
                        ' records used up the file.
                        Dim stream As StreamReader = reader.init(file)
                        Assert.Equal(New String() {"A100", "", "5"}, reader.readLine())
                        Assert.Equal(New String() {"B200", "Blue case", ""}, reader.readLine())
                        Assert.Equal(New String() {"C300", "Case, blue", "5"" screen"}, reader.readLine())
                        Assert.Equal(-1, stream.Peek())
                        ' After the last record, readLine returns Nothing rather than throwing.
                        Assert.Null(reader.readLine())
                        Assert.True(reader.closeFile())
                    End Sub)
    End Sub

End Class

Public Class FileSystemHandlerTests

    <Fact>
    Public Sub CreatesCopiesMovesRenamesAndDeletesFiles()
        Harness.Run(Sub()
                        Dim folder As String = TestLog.NewFolder()
                        Dim handler As New FileSystemHandler
                        Dim file As String = Path.Combine(folder, "notes.txt")
                        Assert.True(handler.CreateFile(file, "first text", Encoding.UTF8))
                        Assert.Equal("first text", handler.OpenFileAsString(file))
                        ' Creating an existing file replaces its contents.
                        Assert.True(handler.CreateFile(file, "second", Encoding.UTF8))
                        Assert.Equal("second", handler.OpenFileAsString(file))

                        Assert.True(handler.CreateFolder(folder, "out"))
                        Dim outFolder As String = Path.Combine(folder, "out")
                        Assert.True(handler.IsFolderExist(outFolder))
                        ' The destination of CopyFile is a folder, and the copy keeps the file
                        ' name.
                        Assert.True(handler.CopyFile(file, outFolder))
                        Assert.Equal("second", IO.File.ReadAllText(Path.Combine(outFolder, "notes.txt")))

                        Assert.True(handler.MoveFile(file, Path.Combine(folder, "moved.txt")))
                        Assert.False(handler.IsFileExists(file))
                        ' ReNameFile takes a new name without extension and keeps ".txt", giving
                        ' "renamed.txt".
                        Assert.True(handler.ReNameFile(Path.Combine(folder, "moved.txt"), "renamed"))
                        Assert.Equal("second", IO.File.ReadAllText(Path.Combine(folder, "renamed.txt")))

                        Assert.True(handler.DeleteFile(Path.Combine(folder, "renamed.txt")))
                        Assert.False(IO.File.Exists(Path.Combine(folder, "renamed.txt")))
                    End Sub)
    End Sub

    <Fact>
    Public Sub SaveFileWritesANewFile()
        Harness.Run(Sub()
                        Dim file As String = Path.Combine(TestLog.NewFolder(), "saved.txt")
                        Assert.True(New FileSystemHandler().SaveFile(file, "KD 12.500", Encoding.ASCII))
                        Assert.Equal("KD 12.500", IO.File.ReadAllText(file))
                        ' SaveFile also replaces an existing file's text.
                        Assert.True(New FileSystemHandler().SaveFile(file, "KD 9", Encoding.ASCII))
                        Assert.Equal("KD 9", IO.File.ReadAllText(file))
                    End Sub)
    End Sub

    <Fact>
    Public Sub MissingFolderIsReportedAndBlankFolderIsNotCreated()
        Harness.Run(Sub()
                        Dim folder As String = TestLog.NewFolder()
                        Dim handler As New FileSystemHandler
                        Assert.False(handler.IsFolderExist(Path.Combine(folder, "none")))
                        ' A blank name is reported as missing, and CreateFolder returns False
                        ' without creating anything.
                        Assert.False(handler.IsFolderExist(" "))
                        Assert.False(handler.CreateFolder(folder, " "))
                        Assert.Empty(Directory.GetDirectories(folder))
                    End Sub)
    End Sub

    <Fact>
    Public Sub BlankFileNameIsLoggedAndThrownAsFccException()
        Harness.Run(Sub()
                        Dim handler As New FileSystemHandler
                        ' A blank name makes CopyFile throw fccException, and the log gets the
                        ' not-found text plus the source " :- Copy file.".
                        Dim log As String = TestLog.Appended(Sub() Assert.Throws(Of fccException)(Function() handler.CopyFile(" ", "/tmp")))
                        Assert.Contains("The file was not found. ", log)
                        Assert.Contains(" :- Copy file.", log)
                        ' An empty name gets a different text, the required-object message with
                        ' its own detail.
                        log = TestLog.Appended(Sub() Assert.Throws(Of fccException)(Function() handler.IsFileExists("")))
                        Assert.Contains("A required object was not set. Message: File name is not defined.", log)
                    End Sub)
    End Sub

    <Fact>
    Public Sub FileWithoutExtensionIsRefused()
        Harness.Run(Sub()
                        Dim file As String = Path.Combine(TestLog.NewFolder(), "noextension")
                        IO.File.WriteAllText(file, "x")
                        ' DeleteFile refuses a name without an extension, logs the load-failure
                        ' text and leaves the file in place.
                        Dim log As String = TestLog.Appended(Sub() Assert.Throws(Of fccException)(Function() New FileSystemHandler().DeleteFile(file)))
                        Assert.Contains("The file could not be loaded. ", log)
                        Assert.True(IO.File.Exists(file))
                    End Sub)
    End Sub

End Class

Public Class ReadSpecsTests

    <Fact>
    Public Sub ReadsLaptopAndMonitorHeadersAndRows()
        Harness.Run(Sub()
                        Dim file As String = Path.Combine(TestLog.NewFolder(), "specs.xml")
                        IO.File.WriteAllText(file, "<Specs><Laptops>" &
                            "<Laptop><Model>TravelMate 1</Model><CPU>2.0 GHz</CPU><RAM>4 GB</RAM></Laptop>" &
                            "<Laptop><Model>TravelMate 2</Model><CPU>2.4 GHz</CPU><RAM>8 GB</RAM></Laptop>" &
                            "</Laptops><Monitors><Monitor><Model>View 24</Model><Size>24 in</Size></Monitor></Monitors></Specs>")
                        Dim specs As New ReadSpecs(file)
                        ' Header names come from the child elements of the first item.
                        Assert.Equal(New Object() {"Model", "CPU", "RAM"}, specs.GetLapSpecsHeader().ToArray())
                        ' Each item's values are flattened into one list, with the marker
                        ' "NewItem" before every item.
                        Assert.Equal(New Object() {"NewItem", "TravelMate 1", "2.0 GHz", "4 GB", "NewItem", "TravelMate 2", "2.4 GHz", "8 GB"}, specs.GetLapSpecs().ToArray())
                        Assert.Equal(New Object() {"Model", "Size"}, specs.GetMonitorSpecsHeader().ToArray())
                        Assert.Equal(New Object() {"NewItem", "View 24", "24 in"}, specs.GetMonitorSpecs().ToArray())
                    End Sub)
    End Sub

    <Fact>
    Public Sub NoFileGivesEmptyLists()
        Harness.Run(Sub()
                        ' Without a file, every list is empty rather than Nothing.
                        Dim specs As New ReadSpecs
                        Assert.Empty(specs.GetLapSpecsHeader())
                        Assert.Empty(specs.GetMonitorSpecs())
                    End Sub)
    End Sub

End Class

Public Class FccExceptionTests

    <Fact>
    Public Sub LogsTheResourceTextForTheExceptionKind()
        Harness.Run(Sub()
                        Dim handler As New fccException
                        ' GetErrorMessage writes two log lines, each starting "  :". The first
                        ' holds the resource text for the exception kind plus the message, the
                        ' second the source. ErrorMessage gets its own short form.
                        Dim log As String = TestLog.Appended(Sub() handler.GetErrorMessage(New NullReferenceException("code not set"), " :- test source."))
                        Assert.Contains("  :A required object was not set. Message: code not set" & Environment.NewLine, log)
                        Assert.Contains("  : :- test source." & Environment.NewLine, log)
                        Assert.Equal("null reference  Exception : code not set", handler.ErrorMessage)
                    End Sub)
    End Sub

    <Fact>
    Public Sub ErrorNumberChoosesTheText()
        Harness.Run(Sub()
                        Dim handler As New fccException
                        handler.ErrorNumber = "err_error_016"
                        Dim log As String = TestLog.Appended(Sub() handler.GetErrorMessage(New IOException("disk busy"), "io source"))
                        Assert.Contains("  :The operation timed out. disk busy" & Environment.NewLine, log)
                        log = TestLog.Appended(Sub() Call New fccException().GetErrorMessage(New IOException("disk busy"), "io source"))
                        Assert.Contains("  :A file read or write error occurred. disk busy" & Environment.NewLine, log)
                    End Sub)
    End Sub

    <Fact>
    Public Sub OtherExceptionsGetTheGeneralText()
        Harness.Run(Sub()
                        Dim log As String = TestLog.Appended(Sub() Call New fccException().GetErrorMessage(New Exception("plain"), "general"))
                        Assert.Contains("  :An unexpected error occurred. Message: plain" & Environment.NewLine, log)
                        ' A plain Exception gets the general text with "Message: " and the
                        ' message. A TimeoutException gets the same text with nothing after it
                        ' before the line break.
                        log = TestLog.Appended(Sub() Call New fccException().GetErrorMessage(New TimeoutException("late"), "general"))
                        Assert.Contains("  :An unexpected error occurred. " & Environment.NewLine, log)
                    End Sub)
    End Sub

End Class
