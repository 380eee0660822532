''' <summary>
''' Site-wide values.
''' </summary>
Public Class AppGlobal

    ''' <summary>
    ''' Where a submission was made.
    ''' </summary>
    Public Enum SubmissionMethod
        Website = 1
    End Enum

End Class
