' The inventory scan from the WMI stand-in's wmi.ini and the registry's Windows and client keys.
Public Class ScanTests
    ''' <summary>
    ''' Takes the block from its heading up to the first empty line.
    ''' </summary>
    Private Shared Function Scanned() As String()
        Return Log().SkipWhile(Function(Line) Line <> "Current Workstation Values:").TakeWhile(Function(Line) Line <> "").ToArray
    End Function

    <Fact>
    Public Sub ACompatibleScanListsEveryFieldAndSkipsOtherAdaptersAndDisks()
        Run()
        ' Take(19) is the heading plus eighteen fields. Each bracketed item ends with a space, so
        ' lists end in "] ".
        Assert.Equal({"Current Workstation Values:",
            "   ZEN:INV Video Type: 1280 by 1024 pixels, True Color, 60 Hertz (Standard VGA Graphics Adapter)",
            "   ZEN:INV BIOS Type: A12",
            "   ZEN:INV Computer Model: Acme Desk 7400",
            "   ZEN:INV Computer Type: Acme Computers",
            "   ZEN:INV NIC Type: [Intel(R) PRO/1000 MT Network Connection] ",
            "   ZEN:INV Memory Size: 4095 MB",
            "   ZEN:INV Novell Client Version: 4.91.5.0 SP1",
            "   ZEN:INV OS Revision: 5.1 SP3",
            "   ZEN:INV OS Type: Microsoft Windows XP Professional",
            "   ZEN:INV Processor Type: Intel Core(TM)2 Duo CPU     E8400  @ 3.00GHz",
            "   ZEN:INV Serial Number: SN-48213-77",
            "   ZEN:INV Model Number: Desk 7400",
            "   ZEN:INV MAC Address: [001AA03C5E71] ",
            "   ZEN:INV IP Address: [192.0.2.25,192.0.2.26] ",
            "   ZEN:INV IPX Address: [0000ABCD:001AA03C5E71] ",
            "   ZEN:INV SubNet Address: [255.255.255.0,255.255.255.0] ",
            "   ZEN:INV Disk Info: [C: 76317 MB] [D: 152625 MB] ",
            "   ZEN:INV Asset Tag: ACME-00417"}, Scanned().Take(19))
    End Sub

    <Fact>
    Public Sub AnEnhancedScanAddsDatesFreeSpaceColonsAndVersions()
        ' The enhanced mode shows up both in the licence line and in the richer field formats.
        Run("Enhanced=1")
        Assert.Contains("   Trial (enhanced, no license required)", Log())
        Dim Lines = Scanned()
        ' The BIOS date is formatted by CStr in the current culture.
        Assert.Contains("   ZEN:INV BIOS Type: A12 (" & CStr(#5/12/2008#) & ")", Lines)
        Assert.Contains("   ZEN:INV Novell Client Version: [C32: 4.91.5.0 SP1] [ZFD: 7.0 SP1] ", Lines)
        Assert.Contains("   ZEN:INV MAC Address: [00:1A:A0:3C:5E:71] ", Lines)
        Assert.Contains("   ZEN:INV Disk Info: [C: 76317 MB, 39324 MB free, NTFS] [D: 152625 MB, 114471 MB free, FAT32] ", Lines)
    End Sub

    <Fact>
    Public Sub AnOSTheTableDoesNotKnowIsNamedByItsKeys()
        ' With a build number the table lacks, the name is built from the build number followed by
        ' "WinNT".
        Run("SOFTWARE\Microsoft\Windows NT\CurrentVersion\CurrentBuildNumber=9200")
        Assert.Contains("   ZEN:INV OS Type: Microsoft Unknown Operating System (9200WinNT)", Scanned())
    End Sub

    <Fact>
    Public Sub AWorkstationWithoutServicePacksOrClientKeyIsStillScanned()
        Reset()
        Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion", True).DeleteValue("CSDVersion")
        Registry.LocalMachine.OpenSubKey("SOFTWARE\Novell\NetWareWorkstation\CurrentVersion", True).DeleteValue("Service Pack")
        Start()
        ' Index 7 is the client version line. Without service packs the version has no suffix,
        ' while the OS revision keeps its trailing space.
        Assert.Equal({"   ZEN:INV Novell Client Version: 4.91.5.0", "   ZEN:INV OS Revision: 5.1 "}, Scanned().Skip(7).Take(2))
        Reset()
        Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\Novell\NetWareWorkstation")
        Start()
        ' Without the client key at all, the version is empty and the scan still completes.
        Assert.Contains("   ZEN:INV Novell Client Version: ", Scanned())
    End Sub
End Class
