Imports System.Windows.Controls

Partial Public Class DragDropSplitter
    Inherits UserControl
     
    ''' <summary>
    ''' Builds the empty grid from DragDropSplitter.xaml; the class adds no behaviour of its own.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

End Class
