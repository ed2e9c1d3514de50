''' <summary>
''' Shows the program's name and version and whether the update server lists a newer version.
''' </summary>
Public Class winAbout
    Private Sub winAbout_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            lblProduct.Text = My.Application.Info.ProductName
            lblVersion.Text = String.Format("Version {0}", My.Application.Info.Version)
            Dim strNewVersion As String = clsUpdate.CheckUpdate()
            If strNewVersion = String.Empty Then
                lblUpdate.Text = "No newer version was found."
            Else
                lblUpdate.Text = String.Format("Version {0} is available.", strNewVersion)
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub btnClose_Click(sender As Object, e As RoutedEventArgs) Handles btnClose.Click
        Close()
    End Sub
End Class
