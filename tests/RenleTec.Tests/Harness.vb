Imports System.Reflection
Imports System.Web.Configuration
Imports System.Web.Hosting
Imports System.Web.SessionState
Imports System.Xml

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs a test body as a page would: inside one ASP.NET application domain over src/ and its
''' web.config, with HttpContext.Current set and a session started by Global's own Session_Start.
''' A body is a lambda or a Shared method that captures nothing, so that it crosses the domains.
''' </summary>
Public NotInheritable Class Harness

    Private Shared ReadOnly Gate As New Object
    Private Shared m_runner As Runner
    Private Shared m_databaseError As String

    ''' <summary>Folder of src/ (the web root), found upwards from the test assembly.</summary>
    Public Shared ReadOnly Property SourceRoot() As String
        Get
            Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
            Do Until File.Exists(Path.Combine(dir, "src", "web.config"))
                dir = Path.GetDirectoryName(dir)
            Loop
            Return Path.Combine(dir, "src")
        End Get
    End Property

    Public Shared Sub Run(ByVal body As Action)
        SyncLock Gate
            If m_runner Is Nothing Then
                ' The host type's assembly must load in the new domain, whose bin is src/bin.
                Dim bin As String = Path.Combine(SourceRoot, "bin")
                For Each dll As String In New String() {"RenleTec.Tests.dll", "xunit.assert.dll"}
                    File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, dll), Path.Combine(bin, dll), True)
                Next
                m_runner = ApplicationHost.CreateApplicationHost(GetType(Runner), "/", SourceRoot)
            End If
            Dim failure As String = m_runner.Run(body)
            If failure IsNot Nothing Then Throw New Xunit.Sdk.XunitException(failure)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Deploys src/Database once per test run on an empty database (scripts/Deploy), the one that
    ''' web.config's DBConnection names. A database test calls it
    ''' first, in its own method and not in the body it passes to Run.
    ''' </summary>
    Public Shared Sub EnsureDatabase()
        SyncLock Gate
            If m_databaseError Is Nothing Then
                m_databaseError = ""
                Try
                    CreateDatabase()
                Catch ex As Exception
                    m_databaseError = ex.Message
                End Try
            End If
            If m_databaseError <> "" Then Throw New Xunit.Sdk.XunitException(m_databaseError)
        End SyncLock
    End Sub

    Private Shared Sub CreateDatabase()
        Dim config As New XmlDocument
        config.Load(Path.Combine(SourceRoot, "web.config"))
        RenleTec.Deploy.Program.DeployDatabase(config.SelectSingleNode("/configuration/appSettings/add[@key='DBConnection']/@value").Value, Path.Combine(SourceRoot, "Database"))
    End Sub

    ''' <summary>Lives in the application domain; one request context and session per body.</summary>
    Public Class Runner
        Inherits MarshalByRefObject

        Public Function Run(ByVal body As Action) As String
            ' A request runs in the culture that web.config's globalization section names.
            Dim globalization As GlobalizationSection = DirectCast(WebConfigurationManager.GetSection("system.web/globalization"), GlobalizationSection)
            Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
            Dim uiCulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentUICulture
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo(globalization.Culture)
            Threading.Thread.CurrentThread.CurrentUICulture = New Globalization.CultureInfo(globalization.UICulture)
            Try
                Dim context As New HttpContext(New SimpleWorkerRequest("default.aspx", "", New StringWriter))
                HttpContext.Current = context
                SessionStateUtility.AddHttpSessionStateToContext(context, New HttpSessionStateContainer(Guid.NewGuid().ToString("N"), _
                    New SessionStateItemCollection, New HttpStaticObjectsCollection, 20, True, HttpCookieMode.UseCookies, SessionStateMode.InProc, False))
                Dim application As New RenleTec.[Global]
                ' HttpApplication.Session reads the application's own context, which only the runtime
                ' sets: Mono's HttpApplicationFactory calls the internal SetContext before it fires an
                ' application event, and so does this.
                GetType(HttpApplication).GetMethod("SetContext", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(application, New Object() {context})
                application.Session_Start(application, EventArgs.Empty)
                body()
                Return Nothing
            Catch ex As Exception
                Return ex.ToString()
            Finally
                HttpContext.Current = Nothing
                Threading.Thread.CurrentThread.CurrentCulture = culture
                Threading.Thread.CurrentThread.CurrentUICulture = uiCulture
            End Try
        End Function

        Public Overrides Function InitializeLifetimeService() As Object
            Return Nothing
        End Function
    End Class

End Class
