' Turns a caught exception into a message taken from an embedded resource table, logs it, and
' stores a short label-and-text string in ErrorMessage. A caller creates an instance, may set
' ErrorNumber to a resource key that overrides the default message, and then calls GetErrorMessage
' with the exception and a source label. GetErrorMessage picks a default resource key from the
' exception's runtime type name, and for SqlException also from its Number. It appends some of the
' exception's own text and passes the result, with the source, to clsCommonFunctions.LogError.
' Although the class inherits Exception, the callers in clsCryptography and clsGeneralQuery only
' build it and call GetErrorMessage; they rethrow their own exception.
Imports System.Resources
Imports System.Text
Imports System.Data.SqlClient
Imports System.Reflection
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports RenleTec.clsCommonFunctions
Imports System.IO
Imports System.Security



Public Class fccException
    Inherits Exception
    ''' <summary>
    ''' Empty means no override. The branches that honour an override test this against String.Empty
    ''' before using it as a resource key.
    ''' </summary>
    Private e_ErrorNumber As String = String.Empty
    Private e_ErrorMessage As String = String.Empty


    ''' <summary>
    ''' Holds a resource key in RenleTec.err_res_msg. It only takes effect if set before
    ''' GetErrorMessage is called.
    ''' </summary>
    Public Property ErrorNumber() As String
        Get
            Return e_ErrorNumber
        End Get
        Set(ByVal value As String)
            e_ErrorNumber = value
        End Set

    End Property

    Public Property ErrorMessage() As String
        Get
            Return e_ErrorMessage
        End Get
        Set(ByVal value As String)
            e_ErrorMessage = value
        End Set
    End Property

    ''' <summary>
    ''' sender is the caught exception. source is a caller label, such as " :- Decrypt.", passed on
    ''' to the log.
    ''' </summary>
    Public Sub GetErrorMessage(ByVal sender As Object, ByVal source As String)
        Dim filename As String
        Dim errorMessage As New StringBuilder
        ' Messages are read from the resource RenleTec.err_res_msg embedded in the assembly of
        ' clsCommonFunctions. A missing key returns Nothing, which Append adds as empty text.
        Dim resourceManager As New ResourceManager("RenleTec.err_res_msg", GetType(clsCommonFunctions).Assembly)
        Dim errorString As String
        If e_ErrorNumber <> String.Empty Then
            errorString = resourceManager.GetString(e_ErrorNumber)
        End If
        filename = ""


        ' Matches the exact runtime type name in lower case. A derived exception type with a
        ' different name does not reach its base type's case and falls to Case Else. A Nothing
        ' sender throws NullReferenceException here, before anything is logged.
        Select Case LCase(sender.GetType().Name)
            Case "sqlexception"
                Dim sqlException As SqlException
                sqlException = sender


                ' Number carries the server's error number. 2627, 515 and 547 each have their own
                ' default key. Any other number uses err_error_006 even when ErrorNumber is set.
                Select Case sqlException.Number

                    ' For example, a SqlException with Number 2627 and no ErrorNumber appends the
                    ' text of err_error_004. ErrorMessage then becomes "sql Exception : " followed
                    ' by the server's message.
                    Case 2627
                        If e_ErrorNumber <> String.Empty Then
                            errorMessage.Append(resourceManager.GetString(e_ErrorNumber))
                        Else
                            errorMessage.Append(resourceManager.GetString("err_error_004"))
                        End If
                        filename = "sql Exception : " & sqlException.Message.ToString()
                    Case 515
                        If e_ErrorNumber <> String.Empty Then
                            errorMessage.Append(resourceManager.GetString(e_ErrorNumber))
                        Else
                            errorMessage.Append(resourceManager.GetString("err_error_005"))
                        End If
                        filename = "sql Exception : " & sqlException.Message.ToString()

                    Case 547

                        If e_ErrorNumber <> String.Empty Then
                            errorMessage.Append(resourceManager.GetString(e_ErrorNumber))
                        Else
                            errorMessage.Append(resourceManager.GetString("err_error_019"))
                        End If
                        filename = "sql Exception : " & sqlException.Message.ToString()

                    Case Else
                        errorMessage.Append(resourceManager.GetString("err_error_006"))
                        filename = "sql Exception : " & sqlException.Message.ToString()
                End Select
            Case "nullreferenceexception"
                Dim nullreferenceexception As NullReferenceException
                nullreferenceexception = sender
                If e_ErrorNumber <> String.Empty Then
                    errorMessage.Append(resourceManager.GetString(e_ErrorNumber))
                Else

                    errorMessage.Append(resourceManager.GetString("err_error_002"))
                End If
                ' Unlike the SQL branches, this one adds the exception's own Message after the
                ' resource text, joined only by the "Message: " prefix.
                errorMessage.Append("Message: " & nullreferenceexception.Message)
                filename = "null reference  Exception : " & nullreferenceexception.Message.ToString()
            Case "filenotfoundexception"
                Dim filenotfoundexception As System.IO.FileNotFoundException
                filenotfoundexception = sender
                If e_ErrorNumber <> String.Empty Then
                    errorMessage.Append(resourceManager.GetString(e_ErrorNumber))
                Else

                    errorMessage.Append(resourceManager.GetString("err_error_003"))
                End If
                ' Adds the missing file's name, so the log entry shows which path failed.
                errorMessage.Append("File name : " & filenotfoundexception.FileName & ", " & filenotfoundexception.Message)
                filename = "null reference  Exception : " & filenotfoundexception.Message.ToString()
            ' Matches only when the type is exactly IOException. Subclasses such as
            ' DirectoryNotFoundException and EndOfStreamException have their own names and so
            ' reach their own cases.
            Case "ioexception"
                Dim ioexception As System.IO.IOException
                ioexception = sender
                If e_ErrorNumber <> String.Empty Then
                    errorMessage.Append(resourceManager.GetString(e_ErrorNumber))
                Else

                    errorMessage.Append(resourceManager.GetString("err_error_015"))
                End If
                errorMessage.Append(ioexception.Message)
                filename = "null reference  Exception : " & ioexception.Message.ToString()

            Case "directorynotfoundexception"
                Dim directorynotfoundexception As System.IO.DirectoryNotFoundException
                directorynotfoundexception = sender
                If e_ErrorNumber <> String.Empty Then
                    errorMessage.Append(resourceManager.GetString(e_ErrorNumber))
                Else

                    errorMessage.Append(resourceManager.GetString("err_error_014"))
                End If
                errorMessage.Append(directorynotfoundexception.Message)
                filename = "null reference  Exception : " & directorynotfoundexception.Message.ToString()
            Case "endofstreamexception"
                Dim endofstreamexception As System.IO.EndOfStreamException
                endofstreamexception = sender
                If e_ErrorNumber <> String.Empty Then
                    errorMessage.Append(resourceManager.GetString(e_ErrorNumber))
                Else

                    errorMessage.Append(resourceManager.GetString("err_error_013"))
                End If
                errorMessage.Append(endofstreamexception.Message)
                filename = "null reference  Exception : " & endofstreamexception.Message.ToString()

            Case "fileloadexception"
                Dim fileloadexception As System.IO.FileLoadException
                fileloadexception = sender
                If e_ErrorNumber <> String.Empty Then
                    errorMessage.Append(resourceManager.GetString(e_ErrorNumber))
                Else

                    errorMessage.Append(resourceManager.GetString("err_error_012"))
                End If
                errorMessage.Append(fileloadexception.Message)
                filename = "null reference  Exception : " & fileloadexception.Message.ToString()

            Case "filenotfoundexception"
                Dim filenotfoundexception As System.IO.FileNotFoundException
                filenotfoundexception = sender
                If e_ErrorNumber <> String.Empty Then
                    errorMessage.Append(resourceManager.GetString(e_ErrorNumber))
                Else

                    errorMessage.Append(resourceManager.GetString("err_error_011"))
                End If
                errorMessage.Append(filenotfoundexception.Message)
                filename = "null reference  Exception : " & filenotfoundexception.Message.ToString()
            Case "pathtoolongexception"
                Dim pathtoolongexception As System.IO.PathTooLongException
                pathtoolongexception = sender
                If e_ErrorNumber <> String.Empty Then
                    errorMessage.Append(resourceManager.GetString(e_ErrorNumber))
                Else

                    errorMessage.Append(resourceManager.GetString("err_error_010"))
                End If
                errorMessage.Append(pathtoolongexception.Message)
                filename = "null reference  Exception : " & pathtoolongexception.Message.ToString()
            Case "argumentexception"
                Dim argumentexception As System.ArgumentException
                argumentexception = sender
                If e_ErrorNumber <> String.Empty Then
                    errorMessage.Append(resourceManager.GetString(e_ErrorNumber))
                Else

                    errorMessage.Append(resourceManager.GetString("err_error_007"))
                End If
                errorMessage.Append(argumentexception.Message)
                filename = "null reference  Exception : " & argumentexception.Message.ToString()
            Case "invalidcastexception"
                Dim invalidcastexception As System.InvalidCastException
                invalidcastexception = sender
                If e_ErrorNumber <> String.Empty Then
                    errorMessage.Append(resourceManager.GetString(e_ErrorNumber))
                Else

                    errorMessage.Append(resourceManager.GetString("err_error_009"))
                End If
                errorMessage.Append(invalidcastexception.Message)
                filename = "null reference  Exception : " & invalidcastexception.Message.ToString()

            ' clsCryptography passes its caught exceptions here, so a CryptographicException from
            ' RSA encryption or decryption lands in this branch.
            Case "cryptographicexception"
                Dim cryptographicexception As System.Security.Cryptography.CryptographicException
                cryptographicexception = sender
                If e_ErrorNumber <> String.Empty Then
                    errorMessage.Append(resourceManager.GetString(e_ErrorNumber))
                Else

                    errorMessage.Append(resourceManager.GetString("err_error_017"))
                End If
                errorMessage.Append(cryptographicexception.Message)
                filename = "null reference  Exception : " & cryptographicexception.Message.ToString()

            Case "entrypointnotfoundexception"
                Dim entrypointnotfoundexception As System.EntryPointNotFoundException
                entrypointnotfoundexception = sender
                If e_ErrorNumber <> String.Empty Then
                    errorMessage.Append(resourceManager.GetString(e_ErrorNumber))
                Else

                    errorMessage.Append(resourceManager.GetString("err_error_018"))
                End If
                errorMessage.Append(entrypointnotfoundexception.Message)
                filename = "null reference  Exception : " & entrypointnotfoundexception.Message.ToString()

            ' Matches only a plain System.Exception. Here and in Case Else, a caller-set
            ' ErrorNumber is ignored and err_error_001 is used.
            Case "exception"
                errorMessage.Append(resourceManager.GetString("err_error_001"))
                errorMessage.Append("Message: " & CType(sender, Exception).Message)
                filename = "null reference  Exception : " & CType(sender, Exception).Message.ToString()
            ' Any other type appends no exception text to the message. CType throws
            ' InvalidCastException if sender is not an Exception.
            Case Else
                errorMessage.Append(resourceManager.GetString("err_error_001"))
                filename = "null reference  Exception : " & CType(sender, Exception).Message.ToString()
        End Select
        ' Logging happens before the source and type name are appended, so the logged text is the
        ' resource message plus any exception text, with the source passed separately.
        clsCommonFunctions.LogError(errorMessage.ToString(), source)
        errorMessage.Append(source)
        errorMessage.Append("Name of the exception : " & sender.GetType().Name)
        ' ErrorMessage gets the label-and-message string, not the resource text built above.
        e_ErrorMessage = filename
    End Sub

End Class
