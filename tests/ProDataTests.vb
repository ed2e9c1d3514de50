Imports System.IO
Imports System.Threading
Imports ProfilerData

''' <summary>
''' Writes a small export to a temporary file, loads it through ProData as a caller would, and
''' checks what ends up in ProfilerDictionary with and without a collection-type filter.
''' </summary>
Public Class ProDataTests
    ' A small export as the profiler writes it: windows-1252, Dividers among the people.
    Private Shared ReadOnly Export As XDocument =
        <?xml version="1.0" encoding="windows-1252"?>
        <Collection>
            <DVD>
                <ID>111</ID>
                <CollectionType>Owned</CollectionType>
                <Actors>
                    <Divider Caption="Main cast" Type="Episode"/>
                    <Actor FirstName="Anna" MiddleName="M." LastName="Berg" Role="Ida"/>
                    <Actor FirstName="José" MiddleName="" LastName="Núñez" Role=""/>
                </Actors>
                <Credits>
                    <Credit FirstName="Lars" MiddleName="" LastName="Ek" CreditType="Direction"/>
                </Credits>
            </DVD>
            <DVD>
                <ID>222</ID>
                <CollectionType>Wish List</CollectionType>
                <Actors>
                    <Actor FirstName="Anna M." MiddleName="" LastName="Berg" Role="Eva"/>
                </Actors>
                <Credits>
                    <Divider Caption="Crew" Type="Group"/>
                    <Credit FirstName="Lars" MiddleName="" LastName="Ek" CreditType="Writing"/>
                </Credits>
            </DVD>
        </Collection>

    ''' <summary>
    ''' Loads as MainWindow does: Load, then wait for RunWorkerCompleted.
    ''' </summary>
    Private Shared Function LoadExport(FileName As String, CollectionType As String) As Dictionary(Of String, clsProfile)
        Dim objData As New ProData()
        ' The event is set when the load completes, so the wait below returns once OnDoWork has
        ' finished, whether it read everything or stopped on an error.
        Dim completed As New ManualResetEventSlim()
        AddHandler objData.RunWorkerCompleted, Sub(sender, e) completed.Set()
        objData.Load(FileName, CollectionType)
        ' Wait returns False if the load has not completed within 30 seconds, which fails the test
        ' instead of hanging it.
        Assert.True(completed.Wait(TimeSpan.FromSeconds(30)))
        ' The dictionary is read only after completion because the worker fills it on another
        ' thread.
        Return objData.ProfilerDictionary
    End Function

    <Fact>
    Public Sub LoadReadsEveryProfileOrThoseOfOneCollectionType()
        Dim strFile As String = Path.GetTempFileName()
        Try
            ' Latin-1 writes these letters as windows-1252 does.
            File.WriteAllText(strFile, Export.Declaration.ToString() & Export.ToString(), Text.Encoding.Latin1)

            ' An empty collection type turns off the filter in AddProfile, so both profiles load.
            Dim dict = LoadExport(strFile, "")
            ' The keys are sorted so the check does not depend on the dictionary's enumeration
            ' order.
            Assert.Equal({"111", "222"}, dict.Keys.OrderBy(Function(k) k))
            Dim actors = dict("111").Actors
            ' The Divider is skipped, leaving two actors in document order; the empty MiddleName
            ' attribute comes back as an empty string, which gives the double bar.
            Assert.Equal({"Anna|M.|Berg", "José||Núñez"},
                         actors.Select(Function(a) String.Join("|", a.FirstName, a.MiddleName, a.LastName)))
            ' The joined first name is kept exactly as exported, because nothing is split at load.
            Assert.Equal("Anna M.", dict("222").Actors.Single().FirstName)
            Assert.Equal("Ek", dict("111").Credits.Single().LastName)
            ' The Divider before the only Credit is skipped, so Single finds exactly one.
            Assert.Equal("Lars", dict("222").Credits.Single().FirstName)

            ' With a filter, only the profile whose CollectionType matches exactly is added.
            Assert.Equal({"222"}, LoadExport(strFile, "Wish List").Keys)
        Finally
            ' Removes the temporary file even when an assertion fails.
            File.Delete(strFile)
        End Try
    End Sub
End Class
