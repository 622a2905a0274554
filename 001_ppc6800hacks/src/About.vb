''' <summary>
''' Hides the about window when its menu item is clicked, leaving the form undisposed so it can be
''' shown again.
''' </summary>
Public Class About

    Private Sub MenuItem1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem1.Click
        Hide()
    End Sub
End Class
