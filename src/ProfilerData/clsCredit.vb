Namespace Global.ProfilerData
    ''' <summary>
    ''' A crew member of a profile.
    ''' </summary>
    Public Class clsCredit
        Public Property FirstName As String
        Public Property MiddleName As String
        Public Property LastName As String
    End Class
End Namespace
