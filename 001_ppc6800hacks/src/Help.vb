''' <summary>
''' Help window that, on load, shows the ppc6800hacks.htm page from the running assembly's folder in
''' its browser control, and hides rather than closes when the menu item is clicked.
''' </summary>
Public Class Help
    Public CurDir As String = System.IO.Path.GetDirectoryName _
          (New Uri(System.Reflection.Assembly.GetExecutingAssembly().GetName().CodeBase).LocalPath)

    Private Sub MenuItem1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem1.Click
        Hide()
    End Sub

    Private Sub Help_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        WebBrowser1.Navigate(New Uri(CurDir + "\ppc6800hacks.htm"))
    End Sub
End Class
