' Shows a modal message: ShowWindow builds a new instance, fills in its title, header and message
' text, and waits until Button1 closes it.
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class ErrorWindow
    Inherits Window

    Private Shared Head As String
    Private Shared Msg As String
    Private Shared WndTitle As String

    Sub New()
        InitializeComponent()
    End Sub

    Public Shared Sub ShowWindow(ByVal Message As String, ByVal Header As String, Optional ByVal Title As String = "Error")
        Dim Wnd As New ErrorWindow
        Wnd.Title = Title
        Wnd.Header.Text = Header
        Wnd.Message.Text = Message
        ' ShowDialog returns only after the window closes, so the caller waits here.
        Wnd.ShowDialog()
    End Sub

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button1.Click
        Close()
    End Sub
End Class
