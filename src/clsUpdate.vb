' Looks up a program in a version list fetched from a fixed web address and returns the listed
' version when it is numerically higher than the running one. In every other case, errors
' included, it returns an empty string. The parameterless and Assembly overloads derive a name and
' a three-part version and pass them to the main CheckUpdate. That one rebuilds the shared dict
' through BuildDictionary on each call and then calls NewExists, which reads the same dict, so
' BuildDictionary must succeed first.
Imports System.IO
Imports System.Net
Imports System.Net.NetworkInformation

Public Class clsUpdate
    ''' <summary>
    ''' Maps a program name to its listed version. It is shared and is rebuilt by each
    ''' BuildDictionary call.
    ''' </summary>
    Private Shared dict As Dictionary(Of String, String)
    Const VersionFile As String = "http://updates.example/Versions.txt"

    Public Shared Function CheckUpdate(ProgName As String, CurrentVersion As String) As String
        Try
            If Not NetworkInterface.GetIsNetworkAvailable() Then Return String.Empty
            If Not BuildDictionary() Then Return String.Empty
            If Not dict.ContainsKey(ProgName) Then Return String.Empty
            ' Identical strings mean no update, and a listed version lower than the running one is
            ' filtered out by NewExists.
            If dict.Item(ProgName) = CurrentVersion Then Return String.Empty
            If Not NewExists(ProgName, CurrentVersion) Then Return String.Empty
            Return dict.Item(ProgName)
        Catch ex As Exception
            clsError.ShowError(ex)
            Return String.Empty
        End Try
    End Function

    Public Shared Function CheckUpdate(assembly As Reflection.Assembly) As String
        Dim nameParts As String() = assembly.FullName.Split(","c)
        Dim ProgName As String = nameParts(0)
        Dim versionParts As String() = nameParts(1).Split("="c)(1).Split("."c)
        Dim CurrentVersion As String = String.Join(".", versionParts(0), versionParts(1), versionParts(2))
        Return CheckUpdate(ProgName, CurrentVersion)
    End Function

    Public Shared Function CheckUpdate() As String
        ' Major, Minor and Build give the same three-part form as the Assembly overload.
        Dim ver = My.Application.Info.Version
        Dim CurrentVersion As String = String.Format("{0}.{1}.{2}",
                                                     ver.Major,
                                                     ver.Minor,
                                                     ver.Build)
        ver = Nothing
        Return CheckUpdate(My.Application.Info.ProductName, CurrentVersion)
    End Function

    Private Shared Function BuildDictionary() As Boolean
        Dim ok As Boolean = False
        Try
            dict = New Dictionary(Of String, String)

            Using client As New WebClient()
                Dim infoReader As Stream
                Try
                    client.Headers.Add("User-Agent: Other")
                    infoReader = client.OpenRead(VersionFile)
                Catch ex As Exception
                    ' An unreachable list gives False without showing an error, so CheckUpdate
                    ' quietly returns an empty string.
                    Return False
                End Try
                Using reader As New StreamReader(infoReader)
                    Do While reader.Peek >= 0
                        ' Split without arguments splits on whitespace, and only lines with
                        ' exactly a name and a version are kept. A name listed twice makes Add
                        ' throw; the outer handler then shows the error and the function returns
                        ' the ok reached so far.
                        Dim txtline() As String = reader.ReadLine().Split
                        If txtline.Count = 2 Then
                            dict.Add(txtline(0), txtline(1))
                            ' Becomes True once at least one pair has been read.
                            ok = True
                        End If
                    Loop
                End Using
            End Using
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return ok
    End Function

    ''' <summary>
    ''' Parts of the running and the listed version are compared as numbers, so 1.10.0 is higher
    ''' than 1.9.0. Equal versions, fewer than three parts or a non-numeric part give False.
    ''' </summary>
    Private Shared Function NewExists(ProgName As String, CurrentVersion As String) As Boolean
        Try
            Dim currentVer() As String = CurrentVersion.Split(".".ToCharArray)
            Dim listedVer() As String = dict.Item(ProgName).Split(".".ToCharArray)
            ' Major, then minor, then build decide. For current 2.0.5 against listed 1.9.9, the
            ' first test already returns False.
            If CInt(currentVer(0)) > CInt(listedVer(0)) Then Return False
            If CInt(currentVer(0)) < CInt(listedVer(0)) Then Return True
            If CInt(currentVer(1)) > CInt(listedVer(1)) Then Return False
            If CInt(currentVer(1)) < CInt(listedVer(1)) Then Return True
            If CInt(currentVer(2)) > CInt(listedVer(2)) Then Return False
            If CInt(currentVer(2)) < CInt(listedVer(2)) Then Return True
        Catch ex As Exception
            ' Too few parts or a non-numeric part throws above, so the error is shown and the
            ' function falls through to False.
            clsError.ShowError(ex)
        End Try
        Return False
    End Function

End Class
