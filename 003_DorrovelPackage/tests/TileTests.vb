Imports System.IO
Imports Dorrovel.Package
Imports Xunit

Public Class TileTests
    ''' <summary>
    ''' xUnit makes a new instance for each test case, so each case works in its own fresh random
    ''' folder under the temp path.
    ''' </summary>
    Private ReadOnly Work As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub PackThenUnPackRestoresEveryFileUnderLibrary(ByVal absolute As Boolean)
        ' Dots are dropped so the name carries no extension, since the .tile and .dll names are
        ' built from it.
        Dim name As String = "Tile" & Path.GetRandomFileName().Replace(".", "")
        Dim source As String = Path.Combine(Work, name)
        Directory.CreateDirectory(Path.Combine(source, "sub", "deeper"))
        Dim binary(999) As Byte
        For i As Integer = 0 To binary.Length - 1
            ' Bytes cycle through 0 to 255, so index 300 holds 44.
            binary(i) = CByte(i Mod 256)
        Next
        File.WriteAllBytes(Path.Combine(source, "sub", "deeper", "data.bin"), binary)
        File.WriteAllText(Path.Combine(source, name & ".dll"), "top")

        ' Work is both the current directory and the folder's parent, so the .tile is expected
        ' there for either form of path.
        Directory.SetCurrentDirectory(Work)
        Tile.Pack(If(absolute, source, name))
        Assert.True(File.Exists(Path.Combine(Work, name & ".tile")))
        ' Deleting the source means every restored file must come from the .tile.
        Directory.Delete(source, True)
        Tile.UnPack(Path.Combine(Work, name & ".tile"))

        Dim library As String = Path.Combine(Path.GetDirectoryName(GetType(Tile).Assembly.Location), "Library", name)
        Assert.Equal(binary, File.ReadAllBytes(Path.Combine(library, "sub", "deeper", "data.bin")))
        Assert.Equal("top", File.ReadAllText(Path.Combine(library, name & ".dll")))
        ' Exactly two files shows that unpacking adds nothing else.
        Assert.Equal(2, Directory.GetFiles(library, "*", SearchOption.AllDirectories).Length)
    End Sub

    <Fact>
    Public Sub PackOfAMissingFolderWritesNoTile()
        Directory.SetCurrentDirectory(Work)
        Tile.Pack("missing")
        ' Work must hold no file at all, not even an empty .tile.
        Assert.Empty(Directory.GetFiles(Work))
    End Sub
End Class
