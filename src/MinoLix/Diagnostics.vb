Namespace MinoLix.Web

    ' The current request's diagnostics: its trace lines, and the error mail that carries them
    Public Class Diagnostics
        ''' <summary>
        ''' Trace lines build up here for the life of one instance, one line per AddTraceInfo call,
        ''' and SendErrorEmail adds them in that order after the exception.
        ''' </summary>
        Private ReadOnly traceInfo As New StringBuilder

        Public Property PageName As String

        ''' <summary>
        ''' The instance lives in HttpContext.Items under "Diagnostics" and is made on first use, so
        ''' each request gets its own object and one request's trace lines never reach another
        ''' request's mail.
        ''' </summary>
        Public Shared ReadOnly Property CurrentContext As Diagnostics
            Get
                Dim items As IDictionary = HttpContext.Current.Items
                If items("Diagnostics") Is Nothing Then items("Diagnostics") = New Diagnostics
                Return items("Diagnostics")
            End Get
        End Property

        Public Sub AddTraceInfo(ByVal typeName As String, ByVal methodName As String, ByVal info As String)
            ' Each line reads type, dot, method, a space, then info: for example "A.B started".
            traceInfo.AppendLine(typeName & "." & methodName & " " & info)
        End Sub

        ' Mails the error to ErrorEmailTo through the mail settings in web.config
        Public Sub SendErrorEmail(ByVal ex As Exception)
            ' The body lists the page, the signed-in user name, the exception text with its stack,
            ' and then the trace.
            Dim body As String = "Page: " & PageName & vbCrLf & "User: " & HttpContext.Current.User.Identity.Name & vbCrLf &
                ex.ToString & vbCrLf & "Trace:" & vbCrLf & traceInfo.ToString

            Using client As New SmtpClient
                client.Send(New MailMessage(ConfigurationManager.AppSettings("ErrorEmailFrom"), ConfigurationManager.AppSettings("ErrorEmailTo"),
                                            "Error on " & PageName, body))
            End Using
        End Sub
    End Class

End Namespace
