Namespace MinoLix.Web.ApplicationObjects

    ''' <summary>
    ''' The trace lines of one request, and the error e-mail that carries them.
    ''' </summary>
    Public Class Diagnostics

        Private ReadOnly traceLines As New List(Of String)

        ''' <summary>
        ''' The instance of the current request.
        ''' </summary>
        Public Shared ReadOnly Property CurrentContext() As Diagnostics
            Get
                Dim items As IDictionary = HttpContext.Current.Items
                If items("Diagnostics") Is Nothing Then
                    items("Diagnostics") = New Diagnostics
                End If
                Return items("Diagnostics")
            End Get
        End Property

        Public Sub AddTraceInfo(ByVal className As String, ByVal methodName As String, ByVal info As String)
            traceLines.Add(String.Format("{0:u} {1}.{2} {3}", Date.Now, className, methodName, info))
        End Sub

        ''' <summary>
        ''' Mails the exception and this request's trace lines to the ErrorEmailTo setting, through
        ''' the mail settings of web.config.
        ''' </summary>
        Public Sub SendErrorEmail(ByVal ex As Exception)
            Using mail As New MailMessage()
                mail.To.Add(ConfigurationManager.AppSettings("ErrorEmailTo"))
                mail.Subject = "Error: " & ex.Message
                mail.Body = ex.ToString & vbCrLf & vbCrLf & "Trace:" & vbCrLf & String.Join(vbCrLf, traceLines)
                Using client As New SmtpClient()
                    ' Mono's SmtpClient reads only the network part of the settings itself.
                    Dim settings As Net.Configuration.SmtpSection = ConfigurationManager.GetSection("system.net/mailSettings/smtp")
                    client.DeliveryMethod = settings.DeliveryMethod
                    client.PickupDirectoryLocation = settings.SpecifiedPickupDirectory.PickupDirectoryLocation
                    client.Send(mail)
                End Using
            End Using
        End Sub

    End Class

End Namespace
