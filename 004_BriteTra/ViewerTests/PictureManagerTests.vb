' Exercises the viewer's folder scanning, picture paging, letterboxing, rotation, GIF animation,
' settings loading and broken-file handling against throwaway temp folders. IOHelper.Initialize
' must run before each PictureManager is created, and the manager's Initialize gives the target
' size it fits pictures into.
Imports BriteTra

Public Class PictureManagerTests
    Private Shared Function MakeFolder() As String
        ' A fresh GUID per call keeps each test's folder separate from the others.
        Dim Dir = Path.Combine(Path.GetTempPath(), "viewer" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Dir)
        Using B As New Bitmap(200, 100)
            Using G = Graphics.FromImage(B)
                G.Clear(Color.Red)
            End Using
            B.Save(Path.Combine(Dir, "a.png"), Imaging.ImageFormat.Png)
            B.Save(Path.Combine(Dir, "b.bmp"), Imaging.ImageFormat.Bmp)
        End Using
        ' The text file sits beside the two pictures, so a count of 2 shows non-pictures are left
        ' out of AllPaths.
        File.WriteAllText(Path.Combine(Dir, "notes.txt"), "no picture")
        Return Dir
    End Function

    <Fact>
    Public Sub PagesThroughTheFolderAndRotates()
        Dim Dir = MakeFolder()
        ' A bare file name is taken from the working folder.
        Directory.SetCurrentDirectory(Dir)
        IOHelper.Initialize("a.png")
        Assert.Equal(2, IOHelper.AllPaths.Length)
        ' Restarting from the first listed path makes the manager start at index 0 whatever order
        ' the folder returns.
        IOHelper.Initialize(Path.Combine(Dir, "a.png"))
        ' Paging follows the order in which the folder lists its files.
        Dim First = IOHelper.AllPaths(0)
        IOHelper.Initialize(First)
        Assert.True(IOHelper.InitialPathExists)
        Assert.Equal(2, IOHelper.AllPaths.Length)

        Dim Manager As New PictureManager
        Manager.Initialize(400, 400)
        Assert.Equal(First, Manager.Path)
        Assert.Equal(400, Manager.Pic.Width)
        ' Letterboxed: a 200x100 picture fills 400x200 in the middle.
        Assert.Equal(0, CType(Manager.Pic.Bmp, Bitmap).GetPixel(20, 50).A)
        Assert.Equal(255, CType(Manager.Pic.Bmp, Bitmap).GetPixel(20, 200).A)

        Manager.NextPicture()
        Assert.Equal(IOHelper.AllPaths(1), Manager.Path)
        ' Already on the last of two pictures, so the index must stay at 1 rather than wrap to 0.
        Manager.NextPicture()
        Assert.Equal(1, Manager.Index)
        Manager.PreviousPicture()
        Assert.Equal(First, Manager.Path)

        ' After a right turn the picture is 100x200, which fits 400x400 as 200x400 centred on
        ' columns 100 to 300: column 200 is filled and column 20 is empty.
        Manager.RotatePicture(PictureManager.RotationMode.Right)
        Assert.Equal(255, CType(Manager.Pic.Bmp, Bitmap).GetPixel(200, 20).A)
        Assert.Equal(0, CType(Manager.Pic.Bmp, Bitmap).GetPixel(20, 200).A)
        Manager.Dispose()
    End Sub

    <Fact>
    Public Sub RefusesAMissingOrNonPictureArgument()
        Dim Dir = MakeFolder()
        IOHelper.Initialize(Path.Combine(Dir, "notes.txt"))
        Assert.False(IOHelper.InitialPathExists)
        IOHelper.Initialize(Path.Combine(Dir, "missing.png"))
        Assert.False(IOHelper.InitialPathExists)
    End Sub

    <Fact>
    Public Sub GifsOpenStillOrAnimatedAndKeepAnimatingAfterAResize()
        Dim Dir = MakeFolder()
        Using B As New Bitmap(30, 20)
            B.Save(Path.Combine(Dir, "d.gif"), Imaging.ImageFormat.Gif)
        End Using
        IOHelper.Initialize(Path.Combine(Dir, "d.gif"))
        Dim Still As New PictureManager
        Still.Initialize(400, 400)
        ' The still GIF is expected at its own width of 30, not stretched to the 400 target as the
        ' PNG was.
        Assert.Equal(30, Still.Pic.Width)
        Still.Dispose()

        ' Two 4x4 frames, red and blue, a tenth of a second each.
        File.WriteAllBytes(Path.Combine(Dir, "c.gif"), Convert.FromBase64String("R0lGODlhBAAEAPAAAP8AAAAAACH5BAAKAAAAIf8LTkVUU0NBUEUyLjADAQAAACwAAAAABAAEAAACBISPCQUAIfkEAAoAAAAsAAAAAAQABACAAAD/AAAAAgSEjwkFADs="))
        IOHelper.Initialize(Path.Combine(Dir, "c.gif"))
        Dim Manager As New PictureManager
        Manager.Initialize(400, 400)
        ' The resize happens before the handler is attached, so any counted change must come from
        ' frames shown after the resize.
        Manager.ChangeTargetSize(300, 300)
        Dim Changes = 0
        AddHandler Manager.PictureChanged, Sub() Changes += 1
        ' 600 ms covers several of the tenth-of-a-second frames.
        Threading.Thread.Sleep(600)
        Assert.NotEqual(0, Changes)
        Manager.Dispose()
    End Sub

    <Fact>
    Public Sub SettingsSkipALineWithoutAnEqualsSign()
        Dim Dir = MakeFolder()
        ' Pointing XDG_DATA_HOME at the temp folder puts Settings.ini under its BriteTra
        ' subfolder.
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", Dir)
        Dim Value = "a"
        Dim Settings As New SettingsManager(New PropertyBinder("Name", Function() Value, Sub(NewValue) Value = NewValue))
        Settings.Save()
        ' The appended newline adds a line with no equals sign, which Load must skip while still
        ' restoring the saved "a".
        File.AppendAllText(Path.Combine(Dir, "BriteTra", "Settings.ini"), Environment.NewLine)
        Value = "b"
        Settings.Load()
        Assert.Equal("a", Value)
    End Sub

    <Fact>
    Public Sub ABrokenPictureFileGivesInvalidBitmapException()
        Dim Dir = MakeFolder()
        ' The .png name gets the file listed, but its content cannot be decoded, so Initialize
        ' must throw InvalidBitmapException.
        File.WriteAllText(Path.Combine(Dir, "c.png"), "not a png")
        IOHelper.Initialize(Path.Combine(Dir, "c.png"))
        Assert.Throws(Of InvalidBitmapException)(Sub()
                                                      Dim Manager As New PictureManager
                                                      Manager.Initialize(100, 100)
                                                  End Sub)
    End Sub
End Class
