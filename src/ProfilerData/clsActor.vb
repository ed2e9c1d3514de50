Namespace Global.ProfilerData
    ''' <summary>
    ''' A cast member of a profile.
    ''' </summary>
    Public Class clsActor
        Public Property FirstName As String
        Public Property MiddleName As String
        Public Property LastName As String
    End Class
End Namespace
