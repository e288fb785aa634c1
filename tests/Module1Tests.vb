' Each test runs Module1.Main in a fresh temporary folder that stands in for C:\, so all tests
' stay in this one class: they change the process's current directory.
Public Class Module1Tests
    Implements IDisposable

    Private Const Center As String = "C:\Program Files\MellaDor\IXVEVO Utility Center\"
    Private Const Target As String = Center & "Category.ini"
    Private Const LogFile As String = "C:\System.sav\logs\HPUC_Install.log"
    ''' <summary>
    ''' Captured when xUnit builds the instance for a test, before any Prepare call, so Dispose can
    ''' restore the process's working directory after each test.
    ''' </summary>
    Private ReadOnly startFolder As String = Directory.GetCurrentDirectory()
    Private folder As String

    ''' <summary>
    ''' Each candidate ini gets distinct contents, so the test can tell which one was copied; Target
    ''' starts as "installed" so the no-marker case shows it unchanged.
    ''' </summary>
    Private Sub Prepare(flag As Boolean, beats As Boolean)
        folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        Directory.SetCurrentDirectory(folder)
        File.WriteAllText(Center & "MSSign\Category.ini", "ms")
        File.WriteAllText(Center & "MSSign\Beats\Category.ini", "ms beats")
        File.WriteAllText(Center & "Beats\Category.ini", "beats")
        File.WriteAllText(Target, "installed")
        ' Marker files are written empty, so only their presence varies between cases.
        If flag Then File.WriteAllText("C:\SYSTEM.SAV\Flags\MSSign.flg", "")
        If beats Then File.WriteAllText("C:\IXVEVO\Data\BeatsEnable.txt", "")
    End Sub

    ''' <summary>
    ''' The four rows cover every combination of the two markers; for example, flag True and beats
    ''' True expects the MSSign\Beats contents, "ms beats".
    ''' </summary>
    <Theory>
    <InlineData(True, False, "ms", "NonBeats + MS Signature ini customized.")>
    <InlineData(True, True, "ms beats", "IDT Beats + MS ini Customized.")>
    <InlineData(False, True, "beats", "Win + Beats ini file customized.")>
    <InlineData(False, False, "installed", "ini file no need to be customized.")>
    Public Sub MainCopiesTheIniThatTheMarkersPick(flag As Boolean, beats As Boolean, expected As String, lastLog As String)
        Prepare(flag, beats)
        CustomIni.Module1.Main()
        Assert.Equal(expected, File.ReadAllText(Target))
        ' EndsWith skips the timestamp before "]", so only the message text is compared.
        Assert.EndsWith("]Message:" & lastLog, File.ReadAllLines(LogFile).Last())
    End Sub

    <Fact>
    Public Sub MainGoesOnWhenTheLogCannotBeOpened()
        Prepare(True, True)
        ' A directory at the log path means the log cannot be opened as a file, yet the copy is
        ' still expected to happen.
        Directory.CreateDirectory(LogFile)
        CustomIni.Module1.Main()
        Assert.Equal("ms beats", File.ReadAllText(Target))
    End Sub

    <Fact>
    Public Sub LogLineCarriesThe24HourTime()
        Prepare(False, False)
        CustomIni.Module1.Main()
        ' Substring(1, 19) skips the first character and takes the 19-character "yyyy/MM/dd
        ' HH:mm:ss" stamp; HH reads the hour on the 24-hour clock.
        Dim stamp = DateTime.ParseExact(File.ReadAllLines(LogFile)(0).Substring(1, 19), "yyyy/MM/dd HH:mm:ss", Nothing)
        Assert.InRange((DateTime.Now - stamp).TotalSeconds, -60, 60)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.SetCurrentDirectory(startFolder)
        ' folder stays Nothing if Prepare never ran; otherwise the recursive delete removes
        ' everything the test wrote.
        If folder IsNot Nothing Then Directory.Delete(folder, True)
    End Sub
End Class
