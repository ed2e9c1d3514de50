Namespace Global.ProfilerData
    ''' <summary>
    ''' One profile of an exported collection: its cast and its crew.
    ''' </summary>
    Public Class clsProfile
        Public ReadOnly Property Actors As New List(Of clsActor)
        Public ReadOnly Property Credits As New List(Of clsCredit)
    End Class
End Namespace
