''' <summary>
''' A person's name in the form it was entered: first, middle and last name.
''' </summary>
Public Class clsName
    Private ReadOnly m_FirstName As String
    Private ReadOnly m_MiddleName As String
    Private ReadOnly m_LastName As String

    ''' <summary>
    ''' Counts the differing forms added under this entry's key; MainWindow keeps it.
    ''' </summary>
    Public Property Index As Integer

    Public Sub New(FirstName As String, MiddleName As String, LastName As String)
        m_FirstName = FirstName
        m_MiddleName = MiddleName
        m_LastName = LastName
    End Sub

    ''' <summary>
    ''' The name as it reads: its non-empty parts joined by single spaces.
    ''' </summary>
    Public ReadOnly Property FullName As String
        Get
            Return String.Join(" ", {m_FirstName, m_MiddleName, m_LastName}.Where(Function(s) Not String.IsNullOrEmpty(s)))
        End Get
    End Property

    ''' <summary>
    ''' The FullName, so that every form of one name gets the same key.
    ''' </summary>
    Public ReadOnly Property Key As String
        Get
            Return FullName
        End Get
    End Property

    ''' <summary>
    ''' True when both are the same form: the same first, middle and last name.
    ''' </summary>
    Public Function Compare(other As clsName) As Boolean
        Return m_FirstName = other.m_FirstName AndAlso m_MiddleName = other.m_MiddleName AndAlso m_LastName = other.m_LastName
    End Function
End Class
