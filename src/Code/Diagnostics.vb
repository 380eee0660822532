''' <summary>
''' Diagnostics of the current request: the page's name, error emails and trace entries.
''' </summary>
Public Class Diagnostics

    ''' <summary>
    ''' The current request's diagnostics, made on first use.
    ''' </summary>
    Public Shared ReadOnly Property CurrentContext As Diagnostics
        Get
            If HttpContext.Current.Items("Diagnostics") Is Nothing Then
                HttpContext.Current.Items("Diagnostics") = New Diagnostics()
            End If
            Return HttpContext.Current.Items("Diagnostics")
        End Get
    End Property

    ''' <summary>
    ''' The page the error emails name; the requested page unless set.
    ''' </summary>
    Public Property PageName As String = HttpContext.Current.Request.AppRelativeCurrentExecutionFilePath.TrimStart("~"c, "/"c)

    ''' <summary>
    ''' Emails the exception, naming the page, to the site's error address.
    ''' </summary>
    Public Sub SendErrorEmail(ex As Exception)
        Using message As New MailMessage(ConfigurationManager.AppSettings("ContactUsEmail"), ConfigurationManager.AppSettings("ErrorEmail"))
            message.Subject = "Error on " & PageName
            message.Body = "Page: " & PageName & vbCrLf & ex.ToString()
            Call New SmtpClient().Send(message)
        End Using
    End Sub

    ''' <summary>
    ''' Writes an entry to the ASP.NET trace.
    ''' </summary>
    Public Sub AddTraceInfo(className As String, methodName As String, info As String)
        HttpContext.Current.Trace.Write(className, methodName & " " & info)
    End Sub

End Class
