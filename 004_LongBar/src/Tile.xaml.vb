''' <summary>
''' Hosts one tile on the bar: its caption, its options button when it has options, and its content.
''' </summary>
Partial Public Class Tile
    Inherits UserControl

    Public Info As New TileInfo
    Private par As LongBar
    Private TileClass As TileLib.BaseTile
    Private TrayItem As TrayIcon

    ''' <summary>
    ''' Loads the tile into the host; it throws what the tile's Load throws.
    ''' </summary>
    Public Sub New(ByVal LongBar As LongBar, ByVal TileClass As TileLib.BaseTile)
        InitializeComponent()
        par = LongBar
        Me.TileClass = TileClass
        TileContent.Content = TileClass.Load()
        Info.TileName = TileClass.Caption
        Info.SmallIcon = TileClass.Icon
        Info.HasOptions = TileClass.HasOptions
        Info.IsLoaded = True
        TileName.Text = Info.TileName
        If Info.HasOptions Then OpenOptions.Visibility = Visibility.Visible
    End Sub

    ''' <summary>
    ''' Sends the tile to the tray, or brings a trayed tile back; a click on its tray icon calls it too.
    ''' </summary>
    Friend Sub TileName_MouseLeftButtonUp(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles TileName.MouseLeftButtonUp
        If Info.IsTrayed Then
            Visibility = Visibility.Visible
            Info.IsTrayed = False
            ' The icon's own completion handler takes it off the tray and hides an empty tray.
            TrayItem.Remove()
        Else
            Visibility = Visibility.Collapsed
            Info.IsTrayed = True
            TrayItem = New TrayIcon(par, par.Tiles.IndexOf(Me))
            par.Tray.Children.Add(TrayItem)
            par.TrayPanel.Visibility = Visibility.Visible
            par.MainPanel.Margin = New Thickness(0, 50, 0, 0)
        End If
    End Sub

    Friend Sub OpenOptions_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles OpenOptions.Click
        TileClass.ShowOptions()
    End Sub

    Private Sub Tile_MouseDoubleClick(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles Me.MouseDoubleClick
        TileClass.ShowFlyout()
    End Sub

    Friend Sub UnloadTile()
        TileClass.Unload()
        Info.IsLoaded = False
        par.MainPanel.Children.Remove(Me)
    End Sub
End Class

Public Class TileInfo
    Public SmallIcon As ImageSource
    Public TileName As String
    Public HasOptions As Boolean
    Public IsLoaded As Boolean
    Public IsTrayed As Boolean
End Class
