''' <summary>
''' What every tile derives from. The bar creates the tile, tells it its side, shows what Load returns
''' under Caption, and calls the overridable members from its menus and clicks.
''' </summary>
Public MustInherit Class BaseTile
    Public Property Caption As String
    Public Property Icon As ImageSource
    ''' <summary>
    ''' Shown by ShowFlyout. The same control may be handed every time: the closed window lets go of it.
    ''' </summary>
    Public Property FlyoutContent As UserControl
    ''' <summary>
    ''' When True the bar shows the tile's options button and menu item, which call ShowOptions.
    ''' </summary>
    Public Property HasOptions As Boolean

    ''' <summary>
    ''' The screen edge the bar stands at: 0 the right one, any other value the left one.
    ''' </summary>
    Private Side As Integer
    Private Flyout As Window

    Public MustOverride Function Load() As UserControl

    ''' <summary>
    ''' Shows FlyoutContent, if the tile has one, in a borderless window beside the bar, at the height
    ''' of the pointer; the window closes when it loses focus.
    ''' </summary>
    Public Overridable Sub ShowFlyout()
        CloseFlyout()
        If FlyoutContent Is Nothing Then Return
        Dim bar As Window = Application.Current.MainWindow
        Flyout = New Window With {.WindowStyle = WindowStyle.None, .ResizeMode = ResizeMode.NoResize, .ShowInTaskbar = False,
                                  .Topmost = True, .SizeToContent = SizeToContent.WidthAndHeight, .Content = FlyoutContent}
        AddHandler Flyout.Loaded, Sub(sender, e)
                                      Dim wnd As Window = CType(sender, Window)
                                      wnd.Left = If(Side = 0, bar.Left - wnd.ActualWidth, bar.Left + bar.ActualWidth)
                                      wnd.Top = bar.Top + Math.Max(0, Math.Min(Mouse.GetPosition(bar).Y, bar.ActualHeight - wnd.ActualHeight))
                                  End Sub
        AddHandler Flyout.Deactivated, Sub(sender, e) CloseFlyout()
        Flyout.Show()
        Flyout.Activate()
    End Sub

    ''' <summary>
    ''' Empty here; a tile with options overrides it.
    ''' </summary>
    Public Overridable Sub ShowOptions()
    End Sub

    Public Overridable Sub ChangeSide(ByVal side As Integer)
        Me.Side = side
    End Sub

    Public Overridable Sub Unload()
        CloseFlyout()
    End Sub

    ''' <summary>
    ''' Closes the open flyout, if any, and takes its content out so that it can be shown again.
    ''' </summary>
    Private Sub CloseFlyout()
        Dim wnd As Window = Flyout
        Flyout = Nothing
        If wnd IsNot Nothing Then
            wnd.Close()
            wnd.Content = Nothing
        End If
    End Sub
End Class
