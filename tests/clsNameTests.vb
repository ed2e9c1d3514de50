''' <summary>
''' Checks that a split form and a joined form of one name share a Key but differ in Compare, and
''' that a different middle name gives another Key.
''' </summary>
Public Class clsNameTests
    <Fact>
    Public Sub FormsOfOneNameShareTheKeyAndDifferInCompare()
        Dim objSplit As New clsName("Anna", "M.", "Berg")
        Dim objJoined As New clsName("Anna M.", "", "Berg")
        Dim objOther As New clsName("Anna", "Maria", "Berg")

        Assert.Equal("Anna M. Berg", objSplit.FullName)
        Assert.Equal(objSplit.Key, objJoined.Key)
        Assert.False(objSplit.Compare(objJoined))
        Assert.True(objSplit.Compare(New clsName("Anna", "M.", "Berg")))
        Assert.NotEqual(objSplit.Key, objOther.Key)
    End Sub
End Class
