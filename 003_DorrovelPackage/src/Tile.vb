Imports System.IO
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.Reflection
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary

''' <summary>
''' Packs every file under a folder into one serialized ".tile" file, and unpacks such a file into a
''' folder of the same name under the Library folder beside the running assembly.
''' </summary>
Public Class Tile
    ''' <summary>
    ''' One packed file: Size is its length in bytes, Data its full contents, and Path its location
    ''' relative to the packed folder, starting with a separator.
    ''' </summary>
    <Serializable()> Private Structure FileInfo
        Dim Name As String
        Dim Size As Integer
        Dim Path As String
        Dim Data() As Byte
    End Structure
    <Serializable()> Private Structure Package
        Dim Files As List(Of FileInfo)
    End Structure
    ''' <summary>
    ''' Lets a package hold only its own structures, so unpacking a file creates no other type.
    ''' </summary>
    Private Class PackageBinder
        Inherits SerializationBinder
        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            Dim T As Type = Type.GetType(typeName & ", " & assemblyName)
            If T Is GetType(Package) OrElse T Is GetType(FileInfo) OrElse T Is GetType(List(Of FileInfo)) Then Return T
            Throw New SerializationException(typeName & " is not part of a tile package.")
        End Function
    End Class
    ''' <summary>
    ''' The same formatter and binder serve both Pack and UnPack, so deserializing accepts only the
    ''' types that Pack writes.
    ''' </summary>
    Private Shared BF As New BinaryFormatter With {.Binder = New PackageBinder}
    ''' <summary>
    ''' Folder of the executing assembly; UnPack writes under its Library subfolder.
    ''' </summary>
    Private Shared Path As String = GetFileInfo(Assembly.GetExecutingAssembly.Location).DirectoryName

    Public Shared Sub Pack(ByVal Folder As String)
        If Directory.Exists(Folder) Then
            Dim TileInfo As Package = Nothing
            Dim MStream As New MemoryStream
            TileInfo.Files = New List(Of FileInfo)
            ' The file listing is fetched again for each use of index x, so name, size, path and
            ' data of an entry all come from position x of that listing.
            For x As Integer = 0 To GetFiles(Folder, FileIO.SearchOption.SearchAllSubDirectories).Count - 1
                Dim Entry As New FileInfo With {.Name = GetFileInfo(GetFiles(Folder, FileIO.SearchOption.SearchAllSubDirectories)(x)).Name, .Size = GetFileInfo(GetFiles(Folder, FileIO.SearchOption.SearchAllSubDirectories)(x)).Length}
                Dim FStream As New FileStream(GetFiles(Folder, FileIO.SearchOption.SearchAllSubDirectories)(x), IO.FileMode.Open, FileAccess.Read, FileShare.Read)
                Dim BReader As New BinaryReader(FStream)
                Entry.Path = GetRelativePath(GetDirectoryInfo(Folder).FullName, GetFiles(Folder, FileIO.SearchOption.SearchAllSubDirectories)(x))
                Entry.Data = BReader.ReadBytes(Entry.Size)
                BReader.Close()
                TileInfo.Files.Add(Entry)
            Next
            BF.Serialize(MStream, TileInfo)
            ' The tile is named after the packed folder and written to the current directory,
            ' replacing any file of that name.
            My.Computer.FileSystem.WriteAllBytes(GetDirectoryInfo(Folder).Name & ".tile", MStream.ToArray, False)
        End If
    End Sub
    Public Shared Sub UnPack(ByVal File As String)
        Dim TileInfo As Package = CType(BF.Deserialize(New MemoryStream(My.Computer.FileSystem.ReadAllBytes(File))), Package)
        For x As Integer = 0 To TileInfo.Files.Count - 1
            ' Left drops the five characters of ".tile", so "Forest.tile" unpacks into
            ' Library\Forest; an entry whose resolved path leaves that folder throws, and entries
            ' written before it stay on disk.
            If Not IO.Path.GetFullPath(Path & "\Library\" & Left(GetFileInfo(File).Name, GetFileInfo(File).Name.Length - 5) & TileInfo.Files(x).Path).StartsWith(IO.Path.GetFullPath(Path & "\Library\" & Left(GetFileInfo(File).Name, GetFileInfo(File).Name.Length - 5) & "\"), StringComparison.OrdinalIgnoreCase) Then Throw New IOException(TileInfo.Files(x).Path & " lies outside the tile's folder.")
            If Not DirectoryExists(GetFileInfo(Path & "\Library\" & Left(GetFileInfo(File).Name, GetFileInfo(File).Name.Length - 5) & TileInfo.Files(x).Path).DirectoryName) Then CreateDirectory(GetFileInfo(Path & "\Library\" & Left(GetFileInfo(File).Name, GetFileInfo(File).Name.Length - 5) & TileInfo.Files(x).Path).DirectoryName)
            ' FileMode.Create replaces any existing file at that path.
            Dim FStream As New FileStream(Path & "\Library\" & Left(GetFileInfo(File).Name, GetFileInfo(File).Name.Length - 5) & TileInfo.Files(x).Path, FileMode.Create)
            FStream.Write(TileInfo.Files(x).Data, 0, TileInfo.Files(x).Size)
            FStream.Close()
        Next
    End Sub
    Private Shared Function GetRelativePath(ByVal RelativeTo As String, ByVal File As String) As String
        ' InStr looks for File inside RelativeTo, so any longer file path gives 0; with RelativeTo
        ' "C:\A" and File "C:\A\b\c.txt", 12 - 4 = 8 keeps "\b\c.txt".
        If InStr(RelativeTo, File) = 0 Then Return Right(File, File.Length - RelativeTo.Length)
        Return ""
    End Function
End Class
