' Shows a window whose only code-behind logic closes it when Button1 is clicked.
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class AboutBox
    Inherits Window

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button1.Click
        Me.Close()
    End Sub
End Class
