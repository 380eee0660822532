''' <summary>
''' Sends stored files to the browser.
''' </summary>
Public Class FileAccess

    ''' <summary>
    ''' Sends the file as the whole response, then ends the response.
    ''' </summary>
    Public Shared Sub WriteFileToResponse(fullFileName As String)
        Dim response As HttpResponse = HttpContext.Current.Response
        response.Clear()
        response.ContentType = MimeMapping.GetMimeMapping(fullFileName)
        response.AddHeader("Content-Disposition", "attachment; filename=""" & IO.Path.GetFileName(fullFileName) & """")
        response.WriteFile(fullFileName)
        response.End()
    End Sub

End Class
