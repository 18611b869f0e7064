' Shows a LongBar tile as a small icon in the bar's tray, with a context menu to open the tile's
' options or remove it from the tray. Each icon keeps its LongBar and tile index, and passes
' clicks and option requests to that tile. Width animates from 0 to 20 on load and back to 0 in
' Remove. One Completed handler tells the two animations apart and, after shrinking, removes the
' icon and tidies the tray.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Effects
Imports System.Windows.Media.Animation

Public Class TrayIcon
    Inherits Image

    Private par As LongBar
    Friend ind As Integer
    Private WithEvents anim As DoubleAnimation
    Private WithEvents Menu As ContextMenu
    Private WithEvents CloseItem As MenuItem
    Private WithEvents MoveUpItem As MenuItem
    Private WithEvents MoveDownItem As MenuItem
    Private WithEvents OptsItem As MenuItem

    Public Sub New(ByRef LongBar As LongBar, ByVal index As Integer)
        MyBase.new()

        Height = 20
        par = LongBar
        ind = index

        ' The index must be valid in par.Tiles, because the icon, tooltip and menu text all come
        ' from that tile's Info.
        Source = par.Tiles(index).Info.SmallIcon
        HorizontalAlignment = HorizontalAlignment.Right

        ToolTip = par.Tiles(index).Info.TileName

        Menu = New ContextMenu
        ContextMenu = Menu

        CloseItem = New MenuItem
        CloseItem.Header = "Убрать с панели"

        ' The options item is added only when the tile reports options, so it appears above the
        ' close item.
        If par.Tiles(index).Info.HasOptions Then
            OptsItem = New MenuItem
            OptsItem.Header = "Настройки " & par.Tiles(index).Info.TileName
            Menu.Items.Add(OptsItem)
        End If

        Menu.Items.Add(CloseItem)

    End Sub

    Private Sub OptsItem_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles OptsItem.Click
        par.Tiles(ind).OpenOptions_Click(Me, Nothing)
    End Sub

    Private Sub TrayIcon_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        anim = New DoubleAnimation
        anim.From = 0
        anim.To = 20
        anim.Duration = TimeSpan.FromMilliseconds(300)
        anim.DecelerationRatio = 0.4
        ' FillBehavior.Stop drops the animated value when the animation ends, so the Completed
        ' handler sets Width to keep the icon at 20.
        anim.FillBehavior = FillBehavior.Stop
        BeginAnimation(WidthProperty, anim)
    End Sub

    Private Sub TrayIcon_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseLeftButtonDown
        par.Tiles(ind).TileName_MouseLeftButtonUp(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Clears both flags and removes the icon through Remove, whose completion handler unloads the
    ''' tile and hides an empty tray.
    ''' </summary>
    Private Sub CloseItem_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CloseItem.Click
        par.Tiles(ind).Info.IsLoaded = False
        par.Tiles(ind).Info.IsTrayed = False
        Remove()
    End Sub

    Private Sub anim_Completed(ByVal sender As Object, ByVal e As System.EventArgs) Handles anim.Completed
        ' Growing targets 20 and shrinking targets 0, so the target shows which animation
        ' finished.
        If anim.To = 20 Then
            Width = 20
        Else
            par.Tray.Children.Remove(Me)
            If Not par.Tiles(ind).Info.IsLoaded Then
                par.Tiles(ind).UnloadTile()
            End If
            ' Once the last icon is gone, the tray panel collapses and the main panel's top margin
            ' is set to 25.
            If par.Tray.Children.Count = 0 Then
                par.TrayPanel.Visibility = Windows.Visibility.Collapsed
                par.MainPanel.Margin = New Thickness(0, 25, 0, 0)
            End If
        End If
    End Sub

    Friend Sub Remove()
        anim = New DoubleAnimation
        anim.From = 20
        anim.To = 0
        anim.Duration = TimeSpan.FromMilliseconds(300)
        anim.DecelerationRatio = 0.4
        anim.FillBehavior = FillBehavior.Stop
        BeginAnimation(WidthProperty, anim)
    End Sub


End Class
