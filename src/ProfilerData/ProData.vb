Imports System.ComponentModel
Imports System.IO
Imports System.Text
Imports System.Xml
Imports NameParseCheck

Namespace Global.ProfilerData
    ''' <summary>
    ''' Reads an exported collection on a worker thread. When RunWorkerCompleted is raised,
    ''' ProfilerDictionary holds one clsProfile per profile, keyed by the profile's ID.
    ''' </summary>
    Public Class ProData
        Inherits BackgroundWorker

        Public ReadOnly Property ProfilerDictionary As New Dictionary(Of String, clsProfile)
        Private m_FileName As String
        Private m_CollectionType As String

        Public Sub New()
            WorkerReportsProgress = True
        End Sub

        ''' <summary>
        ''' Starts the load and returns. When CollectionType (Owned, Ordered or Wish List) is not
        ''' empty, only profiles of that collection type are loaded.
        ''' </summary>
        Public Sub Load(FileName As String, CollectionType As String)
            m_FileName = FileName
            m_CollectionType = CollectionType
            RunWorkerAsync()
        End Sub

        Protected Overrides Sub OnDoWork(e As DoWorkEventArgs)
            Try
                ' Exports declare encoding="windows-1252".
                Encoding.RegisterProvider(CodePagesEncodingProvider.Instance)
                Using fs As New FileStream(m_FileName, FileMode.Open, FileAccess.Read),
                      reader As XmlReader = XmlReader.Create(fs)
                    reader.MoveToContent()
                    Do Until reader.EOF
                        If reader.NodeType = XmlNodeType.Element AndAlso reader.Name = "DVD" Then
                            AddProfile(CType(XNode.ReadFrom(reader), XElement))
                            ReportProgress(CInt(fs.Position * 100 \ fs.Length))
                        Else
                            reader.Read()
                        End If
                    Loop
                End Using
            Catch ex As Exception
                ' The load still completes, with the profiles read so far.
                clsError.ShowError(ex)
            End Try
        End Sub

        Private Sub AddProfile(dvd As XElement)
            If m_CollectionType <> "" AndAlso dvd.<CollectionType>.Value <> m_CollectionType Then Return
            Dim prof As New clsProfile
            ' Only <Actor> and <Credit> elements are people; the <Divider> headings are left out.
            For Each actor As XElement In dvd.<Actors>.<Actor>
                prof.Actors.Add(New clsActor With {.FirstName = actor.@FirstName,
                                                   .MiddleName = actor.@MiddleName,
                                                   .LastName = actor.@LastName})
            Next
            For Each crew As XElement In dvd.<Credits>.<Credit>
                prof.Credits.Add(New clsCredit With {.FirstName = crew.@FirstName,
                                                     .MiddleName = crew.@MiddleName,
                                                     .LastName = crew.@LastName})
            Next
            ProfilerDictionary.Add(dvd.<ID>.Value, prof)
        End Sub
    End Class
End Namespace
