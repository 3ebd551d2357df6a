' Starts the built ThemeCopyWinForms.exe under mono, as a user would, and compares what it copied.
' One class, so the tests never run at once: they share /opt/Portable Hygrometer and /Theme.
Public Class ThemeCopyTests
    Implements IDisposable

    Private Const Install As String = "/opt/Portable Hygrometer"
    Private Const Install32 As String = Install & "/Portable Hygrometer Application Software (32-bit)"
    ''' <summary>
    ''' A new random folder under the temp path stands in for the user's home, so each test instance
    ''' gets its own Desktop and Dispose can remove it whole.
    ''' </summary>
    Private ReadOnly home As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    Private ReadOnly desktop As String = Path.Combine(home, "Desktop")

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Every folder a test may create is deleted recursively afterwards, so a theme or install
        ' folder left by one test cannot decide another's result.
        For Each made As String In {home, Install, "/Theme"}
            If Directory.Exists(made) Then Directory.Delete(made, True)
        Next
    End Sub

    <Fact>
    Public Sub DesktopThemeIsCopiedInto32BitPath()
        Dim source As String = MakeTheme(desktop, "desktop")
        RunProgram()
        AssertSameTree(source, Install32 & "/Theme")
    End Sub

    <Fact>
    Public Sub Existing64BitFolderIsPreferred()
        Dim folder64 As String = Directory.CreateDirectory(Install & "/Portable Hygrometer Application Software (64-bit)").FullName
        Dim source As String = MakeTheme(desktop, "desktop")
        RunProgram()
        AssertSameTree(source, Path.Combine(folder64, "Theme"))
        ' With the 64-bit folder present, no 32-bit folder may be made as well.
        Assert.False(Directory.Exists(Install32))
    End Sub

    <Fact>
    Public Sub DriveRootThemeIsCopiedBeforeTheDesktopOne()
        MakeTheme(desktop, "desktop")
        ' Both themes exist and differ only in text ("drive" against "desktop"), so the comparison
        ' shows which one was copied.
        Dim source As String = MakeTheme("/", "drive")
        RunProgram()
        AssertSameTree(source, Install32 & "/Theme")
    End Sub

    Private Shared Function MakeTheme(parent As String, text As String) As String
        Dim theme As String = Path.Combine(parent, "Theme")
        ' A nested folder and an empty one check that the copy keeps depth and folders without
        ' files.
        Directory.CreateDirectory(Path.Combine(theme, "sub", "deep"))
        Directory.CreateDirectory(Path.Combine(theme, "empty"))
        File.WriteAllText(Path.Combine(theme, "top.txt"), text)
        File.WriteAllText(Path.Combine(theme, "sub", "deep", "inner.txt"), text & " inner")
        Return theme
    End Function

    Private Sub RunProgram()
        Dim exe As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "../../../../src/bin/Debug/net48/ThemeCopyWinForms.exe"))
        Dim info As New ProcessStartInfo("mono", """" & exe & """")
        ' HOME is pointed at the temp home, where the tests put Desktop/Theme.
        info.Environment("HOME") = home
        info.Environment("MONO_IOMAP") = "all"
        Using program As Process = Process.Start(info)
            ' WaitForExit returns False after 60000 ms, which fails the test instead of hanging
            ' it.
            Assert.True(program.WaitForExit(60000), "the program did not end by itself")
        End Using
    End Sub

    Private Shared Sub AssertSameTree(source As String, copy As String)
        Dim entries As String() = Listing(source)
        ' Equal listings mean the same relative names, empty folders included.
        Assert.Equal(entries, Listing(copy))
        For Each entry As String In entries.Where(Function(p) File.Exists(Path.Combine(source, p)))
            Assert.Equal(File.ReadAllText(Path.Combine(source, entry)), File.ReadAllText(Path.Combine(copy, entry)))
        Next
    End Sub

    Private Shared Function Listing(root As String) As String()
        ' Relative paths make both trees comparable, and sorting both the same way lines them up
        ' entry by entry.
        Return Directory.GetFileSystemEntries(root, "*", SearchOption.AllDirectories).Select(Function(p) Path.GetRelativePath(root, p)).OrderBy(Function(p) p).ToArray()
    End Function
End Class
