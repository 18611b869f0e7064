''' <summary>
''' Packs a tile's folder into &lt;folder name&gt;.tile, or unpacks a .tile into Library\&lt;name&gt;\ beside Dorrovel.Package.dll.
''' </summary>
Module Program
    Sub Main(ByVal args() As String)
        If args.Length = 2 AndAlso args(0) = "pack" Then
            Dorrovel.Package.Tile.Pack(args(1))
        ElseIf args.Length = 2 AndAlso args(0) = "unpack" Then
            Dorrovel.Package.Tile.UnPack(args(1))
        Else
            Console.WriteLine("Usage: Example pack <folder> | unpack <file.tile>")
        End If
    End Sub
End Module
