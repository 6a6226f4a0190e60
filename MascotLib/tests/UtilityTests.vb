Imports System.IO
Imports MascotLib
Imports Xunit

Public Class UtilityTests

    <Fact>
    Public Sub ValuesAndTolerances()
        ' A round trip keeps non-ASCII characters, and an empty string decrypts to an empty
        ' string.
        Assert.Equal("Pa55 wörd", Utilities.Decrypt(Utilities.Encrypt("Pa55 wörd")))
        Assert.Equal("", Utilities.Decrypt(""))
        ' GetFieldOrDefault returns the default for Nothing or an empty nullable, and otherwise
        ' the value.
        Assert.Equal("d", Utilities.GetFieldOrDefault(CStr(Nothing), "d"))
        Assert.Equal(5, Utilities.GetFieldOrDefault(New Integer?(5), 0))
        Assert.Equal(1.5F, Utilities.GetFieldOrDefault(New Single?(), 1.5F))
        ' For a mass of 1000, 10 PPM gives 10×1000/1,000,000 = 0.01, 1% gives 10, 5 MMU gives
        ' 0.005, and -2 Da gives 2, so the sign is dropped.
        Assert.Equal(0.01, CDbl(Utilities._tolVal(10, "PPM", 1000)), 6)
        Assert.Equal(10, CDbl(Utilities._tolVal(1, "%", 1000)), 6)
        Assert.Equal(0.005, CDbl(Utilities._tolVal(5, "MMU", 1000)), 6)
        Assert.Equal(2, CDbl(Utilities._tolVal(-2, "Da", 1000)), 6)
    End Sub

    <Fact>
    Public Sub FoldersAndLocalNames()
        Dim sDir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(sDir, "sub"))
        ' New Byte(9) holds 10 bytes and New Byte(4) holds 5, so the recursive size is 15 and the
        ' top folder alone is 10.
        File.WriteAllBytes(Path.Combine(sDir, "a"), New Byte(9) {})
        File.WriteAllBytes(Path.Combine(sDir, "sub", "b"), New Byte(4) {})
        Assert.Equal(15L, Utilities.GetFolderSize(sDir))
        Assert.Equal(10L, Utilities.GetFolderSize(sDir, False))
        ' without the share list (no WMI here) a path comes back as given
        Dim sUnc As String = "//" & Environment.MachineName & "/data/x.raw"
        Assert.Equal(sUnc, Utilities.GetLocalName(sUnc))
        Assert.Equal("/data/x.raw", Utilities.GetLocalName("/data/x.raw"))
        Assert.Equal("/data/x.raw", UNCPath.GetUNCPath("/data/x.raw").UNCName)
    End Sub

    <Fact>
    Public Sub CommandsAndExitCodes()
        ' The output keeps the child's trailing newline.
        Assert.Equal("hi" & vbLf, Utilities.GetCommandOutput("/bin/echo", "hi"))
        ' With the third argument False and the fourth True, only stderr is returned.
        Assert.Equal("e" & vbLf, Utilities.GetCommandOutput("/bin/sh", "-c ""echo e >&2""", False, True))
        ' a child that fills the stderr pipe before it writes to stdout
        Dim both As Task(Of String) = Task.Run(Function() Utilities.GetCommandOutput("/bin/sh", "-c ""head -c 100000 /dev/zero >&2; echo out""", True, True))
        ' The timeout turns a pipe deadlock into a test failure instead of a hang.
        Assert.True(both.Wait(30000))
        Assert.StartsWith("out" & vbLf, both.Result)
        ' 100000 bytes on stderr plus "out" and a newline make 100004 characters, with stdout
        ' first.
        Assert.Equal(100004, both.Result.Length)
        ' Asking for neither stream throws.
        Assert.Throws(Of ApplicationException)(Function() Utilities.GetCommandOutput("/bin/echo", "", False, False))
        ' With the third argument True the exit code 3 comes back, and with it False the result is
        ' 1.
        Assert.Equal(3, Utilities._ExecCmd("/bin/sh", "-c ""exit 3""", True, ProcessWindowStyle.Normal))
        Assert.Equal(1, Utilities._ExecCmd("/bin/sh", "-c ""exit 3""", False, ProcessWindowStyle.Normal))
        ' A missing program throws from _ExecCmd, while ExecCmd returns -1 and writes the MDS1026
        ' event instead.
        Assert.Throws(Of MascotException)(Function() Utilities._ExecCmd("/no/such/cmd", "", True, ProcessWindowStyle.Normal))

        ' ExecCmd logs the failure instead
        Dim sDir As String = NewAppDataPath()
        ' g_Log is shared state, so it is opened before the call and closed before the log file is
        ' read.
        Utilities.g_Log = New MascotLog()
        Utilities.g_Log.Open(FileAccess.Write)
        Assert.Equal(-1, Utilities.ExecCmd("/no/such/cmd", "", True, ProcessWindowStyle.Normal))
        Utilities.g_Log.Close()
        Assert.Contains("(MDS1026)", File.ReadAllText(Path.Combine(sDir, "Mascot_Daemon_Event_Log.csv")))
    End Sub

    <Fact>
    Public Sub LockFiles()
        Dim sDir As String = NewAppDataPath()
        ' After CreatePidLockFile(123), the other process's lock file is gone and only its own
        ' remains.
        File.WriteAllText(Path.Combine(sDir, "MascotDaemonPid_999.lck"), "999")
        Assert.True(Utilities.CreatePidLockFile(123))
        Assert.True(Utilities.IsMyPidLockFileUnique(123))
        Assert.Equal({"MascotDaemonPid_123.lck"}, Directory.GetFiles(sDir).Select(Function(f) Path.GetFileName(f)))

        ' NeedToExit returns False here and writes 123 as the first line of the engine lock file.
        Assert.False(Utilities.NeedToExit("MascotDaemonEngine", 123))
        Assert.Equal("123", File.ReadAllLines(Path.Combine(sDir, "MascotDaemonEngine.lck"))(0))
    End Sub

    <Fact>
    Public Sub UtilityXmlFile()
        Dim sXml As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "daemon_di_utils.xml")
        Dim sXsd As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "daemon_di_utils_1.xsd")
        Dim utils As New UtilXmlAccess(sXml, sXsd)
        Const U As String = "Peak list converter"
        Assert.Equal({U}, utils.UtilityNames)
        Assert.Equal("mzML", utils.GetFormat(U))
        Assert.Equal("peakconvert", utils.exe_name(U))
        Assert.Equal("/usr/local/bin", utils(U))
        ' The node for the single utility has 8 children in the shipped file.
        Assert.Equal(8, utils.GetUtilityNode(U).ChildNodes.Count)

        ' Outer XML edits and property setters both survive SaveToFile and a reread.
        utils.SetUtilityOuterXML(U, utils.GetUtilityOuterXML(U).Replace("peakconvert", "conv2"))
        utils.description(U) = "changed"
        Dim sSaved As String = Path.GetTempFileName()
        utils.SaveToFile(sSaved)
        Dim reread As New UtilXmlAccess(sSaved, sXsd)
        Assert.Equal({"conv2", "changed"}, {reread.exe_name(U), reread.description(U)})

        ' a comment among the format's enum items; an output format argument without enum items
        File.WriteAllText(sSaved, File.ReadAllText(sXml).Replace("<ddiu:enum>", "<ddiu:enum><!-- formats -->"))
        ' A comment among the enum items does not change the format, and with no enum items the
        ' format is "".
        Assert.Equal("mzML", New UtilXmlAccess(sSaved, sXsd).GetFormat(U))
        File.WriteAllText(sSaved, File.ReadAllText(sXml).Replace("<ddiu:type>combo</ddiu:type>", "<ddiu:type>string</ddiu:type>").Replace("<ddiu:enum>", "<!--").Replace("</ddiu:enum>", "-->"))
        Assert.Equal("", New UtilXmlAccess(sSaved, sXsd).GetFormat(U))

        ' a file the schema refuses
        File.WriteAllText(sSaved, File.ReadAllText(sXml).Replace("<ddiu:exe_name>", "<ddiu:exe>").Replace("</ddiu:exe_name>", "</ddiu:exe>"))
        ' A file that fails schema validation makes the constructor throw.
        Assert.Throws(Of ApplicationException)(Function() New UtilXmlAccess(sSaved, sXsd))
    End Sub
End Class
