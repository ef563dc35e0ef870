Imports System.Configuration

''' <summary>Reads what a call appends to the error log named by the LogFileName setting.</summary>
Friend Module TestLog

    Function Appended(ByVal action As Action) As String
        Dim logFile As String = ConfigurationManager.AppSettings("LogFileName")
        Dim start As Long = If(File.Exists(logFile), New FileInfo(logFile).Length, 0)
        action()
        Using reader As New FileStream(logFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            reader.Seek(start, SeekOrigin.Begin)
            Return New StreamReader(reader).ReadToEnd()
        End Using
    End Function

    ''' <summary>A fresh folder under the temporary folder.</summary>
    Function NewFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "RenleTec.Tests", Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

End Module
