''' <summary>
''' The bar: a window at the right edge of the screen holding the tiles of its Library folder, and above
''' them the tray strip for the tiles put aside.
''' </summary>
Partial Public Class LongBar
    Inherits Window

    ''' <summary>
    ''' Every tile host ever loaded, in load order; a TrayIcon keeps its index, so none is taken out.
    ''' </summary>
    Public Tiles As New List(Of Tile)

    Public Sub New()
        InitializeComponent()
        Left = SystemParameters.WorkArea.Right - Width
        Top = SystemParameters.WorkArea.Top
        Height = SystemParameters.WorkArea.Height
    End Sub

    ''' <summary>
    ''' Unpacks the .tile files given on the command line, then loads every Library\&lt;name&gt;\&lt;name&gt;.dll
    ''' beside the program. A tile that fails is reported and the others still load.
    ''' </summary>
    Private Sub LongBar_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded
        For Each arg As String In Environment.GetCommandLineArgs().Skip(1)
            If arg.EndsWith(".tile", StringComparison.OrdinalIgnoreCase) Then Dorrovel.Package.Tile.UnPack(arg)
        Next
        Dim library As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Library")
        If Not IO.Directory.Exists(library) Then Return
        For Each folder As String In IO.Directory.GetDirectories(library)
            Dim name As String = IO.Path.GetFileName(folder)
            Try
                For Each type As Type In Reflection.Assembly.LoadFrom(IO.Path.Combine(folder, name & ".dll")).GetTypes()
                    If type.IsSubclassOf(GetType(TileLib.BaseTile)) AndAlso Not type.IsAbstract Then
                        Dim tileClass As TileLib.BaseTile = CType(Activator.CreateInstance(type), TileLib.BaseTile)
                        ' 0: the bar stands at the right edge of the screen.
                        tileClass.ChangeSide(0)
                        Dim host As New Tile(Me, tileClass)
                        MainPanel.Children.Add(host)
                        Tiles.Add(host)
                    End If
                Next
            Catch ex As Exception
                ErrorWindow.ShowWindow(ex.Message, "Не удалось загрузить плитку " & name)
            End Try
        Next
    End Sub

    Private Sub AboutItem_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles AboutItem.Click
        Dim about As New AboutBox
        about.ShowDialog()
    End Sub

    Private Sub CloseItem_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles CloseItem.Click
        Close()
    End Sub

    Private Sub LongBar_Closed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Closed
        For Each host As Tile In Tiles
            If host.Info.IsLoaded Then host.UnloadTile()
        Next
    End Sub
End Class
