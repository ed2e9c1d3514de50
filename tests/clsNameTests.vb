Public Class clsNameTests
    <Fact>
    Public Sub FormsOfOneNameCompareEqualAndSortAsNeighbours()
        Dim objSplit As New clsName("Anna", "M.", "Berg")
        Dim objJoined As New clsName("Anna M.", "", "Berg")
        Dim objOther As New clsName("Anna", "Maria", "Berg")

        Assert.Equal("Anna M. Berg", objSplit.FullName)
        Assert.Equal("Anna M. Berg", objJoined.FullName)
        Assert.True(objSplit.Compare(objJoined))
        Assert.NotEqual(objSplit.Key, objJoined.Key)
        Assert.False(objSplit.Compare(objOther))

        Dim slNames As New SortedList(Of String, clsName)
        For Each objName As clsName In {objSplit, objOther, objJoined}
            slNames.Add(objName.Key, objName)
        Next
        Assert.Equal(1, Math.Abs(slNames.IndexOfKey(objSplit.Key) - slNames.IndexOfKey(objJoined.Key)))
    End Sub
End Class
