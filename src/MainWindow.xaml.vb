' Loads an exported profiler XML file in the background, then checks the cast or the crew of each
' loaded profile for names that share a key but differ in form, and lists them in lstNames.
' Loading goes through ProData, whose progress and completion events drive the progress bar and
' hand over the profile dictionary. The check runs on a BackgroundWorker that fills slNames, and
' its completion handler compares sorted neighbours. The check menus are disabled while either
' task runs. m_CheckCast is set by the menu handler before StartCheck and is read by both worker
' handlers.
Imports System.ComponentModel
Imports System.Windows
Imports Microsoft.Win32
Imports ProfilerData


Public Class MainWindow
    ''' <summary>
    ''' Declared WithEvents so that each new ProData assigned in LoadFile is wired to the two
    ''' m_objData handlers below.
    ''' </summary>
    Private WithEvents m_objData As ProData
    Private m_Dict As Dictionary(Of String, clsProfile)
    ''' <summary>
    ''' Replaced for each check, and WithEvents attaches the DoWork, progress and completion
    ''' handlers to the new worker.
    ''' </summary>
    Private WithEvents m_bgw As BackgroundWorker
    Private m_CheckCast As Boolean      ' true : check cast
                                        ' false: check crew
    Private slNames As SortedList(Of String, clsName) ' All unique names in the profiler file

    Private Sub mnuLoad_Click(sender As Object, e As RoutedEventArgs) Handles mnuLoad.Click 'Load an exported profilerfile
        Try
            Dim objFile As New OpenFileDialog
            With objFile
                .Filter = "Profiler exports (*.xml)|*.xml"
                .FilterIndex = 0
                .Title = "Select exported collection"
                ' ShowDialog returns a nullable Boolean, so a cancelled dialog counts as False,
                ' nothing is loaded and the current profiles stay.
                If .ShowDialog Then LoadFile(.FileName)
            End With
            objFile = Nothing
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub m_objData_ProgressChanged(sender As Object, e As ProgressChangedEventArgs) Handles m_objData.ProgressChanged
        Try
            mnuShowProcessing.Header = String.Format("Processing {0}%", e.ProgressPercentage)
            pbarLoad.Value = e.ProgressPercentage
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub m_objData_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles m_objData.RunWorkerCompleted
        Try
            ' The loaded dictionary replaces any earlier one only once loading has finished, and
            ' only then are the check menus enabled again.
            m_Dict = m_objData.ProfilerDictionary
            mnuShowProcessing.Header = String.Format("{0} profiles loaded.", m_Dict.Count)
            pbarLoad.Value = 100
            mnuCheckCast.IsEnabled = True
            mnuCheckCrew.IsEnabled = True
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub LoadFile(Filename As String)
        Try
            ' Both check menus stay off until m_objData_RunWorkerCompleted, so no check can read a
            ' dictionary that is still being loaded.
            mnuCheckCrew.IsEnabled = False
            mnuCheckCast.IsEnabled = False
            ' A fresh ProData is made for each load, and assigning it to the WithEvents field
            ' moves the handlers from the previous object to this one.
            m_objData = New ProData()
            mnuShowProcessing.Header = "Loading the xml file"
            pbarLoad.Maximum = 100 ' a check leaves it at the profile count
            pbarLoad.Value = 0
            m_objData.Load(Filename, "")
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub mnuCheckCast_Click(sender As Object, e As RoutedEventArgs) Handles mnuCheckCast.Click
        Try
            m_CheckCast = True
            StartCheck()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub mnuCheckCrew_Click(sender As Object, e As RoutedEventArgs) Handles mnuCheckCrew.Click
        Try
            m_CheckCast = False
            StartCheck()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub StartCheck()
        mnuCheckCast.IsEnabled = False
        mnuCheckCrew.IsEnabled = False
        mnuShowProcessing.Header = String.Empty
        lstNames.Items.Clear()
        pbarLoad.Value = 0
        ' The worker reports the number of profiles done rather than a percentage, so the bar's
        ' Maximum is the profile count.
        pbarLoad.Maximum = m_Dict.Values.Count()

        m_bgw = New BackgroundWorker
        m_bgw.WorkerReportsProgress = True
        m_bgw.RunWorkerAsync()
    End Sub

    Private Sub m_bgw_DoWork(sender As Object, e As DoWorkEventArgs) Handles m_bgw.DoWork
        'Done in a background worker to not block the GUI
        Try
            Dim iCount As Integer = 0
            ' Rebuilt on each check, so names from an earlier cast or crew check do not mix in.
            slNames = New SortedList(Of String, clsName)
            For Each prof As clsProfile In m_Dict.Values
                If m_CheckCast Then
                    For Each actor As clsActor In prof.Actors
                        Dim objName As New clsName(actor.FirstName,
                                                    actor.MiddleName,
                                                    actor.LastName)
                        ' The first form seen for a key is stored under the plain key.
                        If Not slNames.ContainsKey(objName.Key) Then
                            slNames.Add(objName.Key, objName)
                        Else
                            ' A new form is compared only with the form stored under the plain
                            ' key. That first entry's Index counts the differing forms: if Index
                            ' starts at 0, the second form is stored under the key with 1 appended
                            ' and the third with 2, keeping every key in the SortedList unique.
                            If Not slNames(objName.Key).Compare(objName) Then
                                Dim iIndx As Integer = slNames(objName.Key).Index + 1
                                slNames(objName.Key).Index = iIndx
                                slNames.Add(objName.Key & iIndx.ToString, objName)
                            End If
                        End If
                    Next
                Else
                    ' The same bookkeeping as the cast branch, applied to the credits of the
                    ' profile.
                    For Each crew As clsCredit In prof.Credits
                        Dim objName As New clsName(crew.FirstName,
                                                    crew.MiddleName,
                                                    crew.LastName)
                        If Not slNames.ContainsKey(objName.Key) Then
                            slNames.Add(objName.Key, objName)
                        Else
                            If Not slNames(objName.Key).Compare(objName) Then
                                Dim iIndx As Integer = slNames(objName.Key).Index + 1
                                slNames(objName.Key).Index = iIndx
                                slNames.Add(objName.Key & iIndx.ToString, objName)
                            End If
                        End If
                    Next
                End If
                iCount += 1
                ' Raised once per profile with the running count, which arrives as
                ' ProgressPercentage in m_bgw_ProgressChanged.
                m_bgw.ReportProgress(iCount)
            Next
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub m_bgw_ProgressChanged(sender As Object, e As ProgressChangedEventArgs) Handles m_bgw.ProgressChanged
        pbarLoad.Value = e.ProgressPercentage
    End Sub

    Private Sub m_bgw_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles m_bgw.RunWorkerCompleted
        Try
            ' Neighbours in sorted order are compared, so the loop stops one short of the end.
            ' With fewer than two names it does not run. Neighbours with the same key in differing
            ' forms are listed. The Contains check keeps a name from being listed twice.
            For i As Integer = 0 To slNames.Count() - 2
                If slNames.Values(i).Key = slNames.Values(i + 1).Key AndAlso Not slNames.Values(i).Compare(slNames.Values(i + 1)) Then
                    Dim strName As String = slNames.Values(i).FullName
                    If Not lstNames.Items.Contains(strName) Then lstNames.Items.Add(strName)
                End If
            Next

            ' Runs back on the UI thread, so the menus, header and list can be updated here, and
            ' the header names which check was made.
            mnuCheckCast.IsEnabled = True
            mnuCheckCrew.IsEnabled = True
            If m_CheckCast Then
                mnuShowProcessing.Header = "Cast checked"
            Else
                mnuShowProcessing.Header = "Crew checked"
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub mnuAbout_Click(sender As Object, e As RoutedEventArgs) Handles mnuAbout.Click
        ' Shown modally, so the main window waits until the About window is closed.
        Dim abo As New winAbout()
        abo.ShowDialog()
    End Sub
End Class
