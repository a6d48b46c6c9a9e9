' The workstation object in the directory (the stand-in's directory.xml): reading and updating it.
Public Class DirectoryTests
    ''' <summary>
    ''' Reloads directory.xml on every call, so it sees what the last run saved. It matches the
    ''' prefixed field name exactly and returns Nothing when the field is absent, which the refusal
    ''' test depends on.
    ''' </summary>
    Private Shared Function Field(Name As String) As XElement
        Return XDocument.Load("directory.xml").Descendants("field").FirstOrDefault(Function(F) F.@name = "ZEN:INV " & Name)
    End Function

    ''' <summary>
    ''' Turns each character's UTF-16 code into one byte and joins the hex pairs without dashes, the
    ''' form in which DirectoryEntry stores octet strings. For example, "AB" gives "4142". CByte
    ''' throws for any character above 255.
    ''' </summary>
    Private Shared Function Octets(Text As String) As String
        Return BitConverter.ToString(Text.Select(Function(C) CByte(AscW(C))).ToArray).Replace("-", "")
    End Function

    ' What a run wrote to a field, from its log: a trial puts its texts into two fields at random.
    Private Shared Function NewValue(Lines As String(), Name As String) As String
        ' Skips to the update section first, so that the same field's line under "Current
        ' eDirectory Values:" is not taken. It then returns the text after the first " -> ". First
        ' throws if the field was never updated.
        Dim Change = Lines.SkipWhile(Function(Line) Line <> "Updating changed eDirectory Values:").First(Function(Line) Line.StartsWith("   ZEN:INV " & Name & ": "))
        Return Change.Substring(Change.IndexOf(" -> ") + 4)
    End Function

    ''' <summary>
    ''' The second half calls Start without Reset, so it reads the tree exactly as the first run
    ''' saved it.
    ''' </summary>
    <Fact>
    Public Sub ATrialRunWritesEachChangedFieldAndTheNextRunReadsThemBack()
        Run()
        Dim Lines = Log()
        Assert.Equal("   admin.Acme", Lines(Array.IndexOf(Lines, "eDirectory Account Name:") + 1))
        Dim Current = Lines.SkipWhile(Function(Line) Line <> "Current eDirectory Values:").ToArray
        Assert.Contains("   ZEN:INV Video Type: 640 by 480 pixels, 16 Colors (Standard VGA Graphics Adapter)", Current)
        ' The sample's scan date is expected back as local time: the stored instant shifted by
        ' today's UTC offset, formatted by CStr in the current culture.
        Assert.Contains("   ZEN:INV Last Scan Date: " & CStr(#1/1/2010 10:00:00 AM#.Add(TimeZone.CurrentTimeZone.GetUtcOffset(Now))), Current)
        ' A trial writes these two texts into randomly chosen fields, so only the endings of the
        ' lines are checked, never which field took them.
        Assert.Contains(Lines, Function(Line) Line.EndsWith(" -> +++ Inventory Data collected and updated by ZFD Mini Inventory +++"))
        Assert.Contains(Lines, Function(Line) Line.EndsWith(" -> +++ Unlicensed Trial Mode, see www.elberio.com/inventory +++"))
        Assert.DoesNotContain(Lines, Function(Line) Line.Contains("-> Failure") OrElse Line.Contains("Error"))
        Dim Disks = NewValue(Lines, "Disk Info")
        Assert.Equal(Octets(Disks), Field("Disk Info").@value)
        ' SYN_TIME is stored as milliseconds since 1970. Adding them to the epoch and the current
        ' UTC offset must give a time no more than a minute before Now.
        Dim Written = #1/1/1970#.AddMilliseconds(CDbl(Field("Last Scan Date").@value)).Add(TimeZone.CurrentTimeZone.GetUtcOffset(Now))
        Assert.InRange(Now - Written, TimeSpan.Zero, TimeSpan.FromMinutes(1))

        Start()
        Current = Log().SkipWhile(Function(Line) Line <> "Current eDirectory Values:").ToArray
        Assert.Contains("   ZEN:INV Disk Info: " & Disks, Current)
        Assert.Contains("   ZEN:INV Last Scan Date: " & CStr(Written), Current)
        ' The expected tag comes from the first run's log, which is what the second run should now
        ' read from the tree.
        Assert.Contains("   ZEN:INV Asset Tag: " & NewValue(Lines, "Asset Tag"), Current)
    End Sub

    ''' <summary>
    ''' Removing Serial Number makes SetFieldValue find no field. Giving NIC Type a string syntax
    ''' makes it reject the octet-string value it is handed. Either way it returns False.
    ''' </summary>
    <Fact>
    Public Sub AFieldTheEntryLacksOrThatDoesNotFitIsRefused()
        Reset()
        Dim Tree = XDocument.Load("directory.xml")
        Tree.Descendants("field").First(Function(F) F.@name = "ZEN:INV Serial Number").Remove()
        Tree.Descendants("field").First(Function(F) F.@name = "ZEN:INV NIC Type").@syntax = "SYN_CI_STRING"
        Tree.Save("directory.xml")
        Start()
        Dim Lines = Log()
        For Each Name In {"Serial Number", "NIC Type"}
            ' The line containing " -> " is the update line, not the current-value line. The
            ' result is logged on the line after it.
            Dim Change = Array.FindIndex(Lines, Function(Line) Line.StartsWith("   ZEN:INV " & Name & ": ") AndAlso Line.Contains(" -> "))
            Assert.Equal("     -> Failure", Lines(Change + 1).TrimEnd)
        Next
        Assert.Null(Field("Serial Number"))
        ' NIC Type keeps the sample's stored bytes, because a refused value never reaches Pending.
        Assert.Equal("5B5374616E646172642045746865726E657420416461707465725D20", Field("NIC Type").@value)
        ' The two refusals do not stop the other fields: Asset Tag is still saved by Update.
        Assert.Equal(NewValue(Lines, "Asset Tag"), Field("Asset Tag").@value)
    End Sub

    <Fact>
    Public Sub AssetTagOnlyWritesTheAssetTagAloneOrLeavesItUnchanged()
        Run("AssetTagOnly=1")
        Dim Lines = Log()
        Assert.Contains("   Asset Tag Only (no license required)", Lines)
        ' The tag goes from the sample's value to the scanned one, and the result is logged on the
        ' third line.
        Assert.Equal({"Updating Asset Tag:", "   ACME-00001 -> ACME-00417", "     -> Success"}, Lines.SkipWhile(Function(Line) Line <> "Updating Asset Tag:").Take(3))
        Assert.Equal("ACME-00417", Field("Asset Tag").@value)
        ' Memory Size keeps the sample's "2048 MB" although the scan finds 4095 MB, because this
        ' mode writes nothing but the tag.
        Assert.Equal("2048 MB", Field("Memory Size").@value)
        Start()
        ' The second run finds the field already equal to the scan, so it logs only "(Unchanged)".
        Assert.Equal({"Updating Asset Tag:", "     -> (Unchanged)"}, Log().SkipWhile(Function(Line) Line <> "Updating Asset Tag:").Take(2))
    End Sub

    <Fact>
    Public Sub AnUnknownWorkstationObjectChangesNothing()
        ' A "Key\Name=Value" option sets the identification value directly. The object is logged
        ' as an NDS path, FindEntry returns Nothing, and the tree file must stay byte-for-byte
        ' equal to the sample.
        Run(IdentificationKey & "\Workstation Object=CN=WKS99.OU=Workstations.O=Acme")
        Dim Lines = Log()
        Assert.Contains("   NDS:\\TREE\Acme\Workstations\WKS99", Lines)
        Assert.Contains(Lines, Function(Line) Line.EndsWith("(ra)"))
        Assert.DoesNotContain("     -> Success", Lines)
        Assert.Equal(File.ReadAllText(Path.Combine(Sample, "directory.xml")), File.ReadAllText("directory.xml"))
    End Sub
End Class
