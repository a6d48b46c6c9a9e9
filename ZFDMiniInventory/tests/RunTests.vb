' Start and run modes: the window, the log, the licence check.
Public Class RunTests
    ''' <summary>
    ''' At DebugLevel=2 the window stays open after Load. The accept button both closes and disposes
    ''' it.
    ''' </summary>
    <Fact>
    Public Sub VisibleRunShowsTheRunAndOkClosesIt()
        Dim Form = Run("DebugLevel=2")
        Assert.True(Form.Visible)
        Assert.Contains("Updating changed eDirectory Values:", Form.TextBox1.Text)
        CType(Form.AcceptButton, Button).PerformClick()
        Assert.True(Form.IsDisposed)
        Dim Lines = Log()
        ' The rule line is second to last, since one more line follows it.
        Assert.Equal("________________________________________________________________", Lines(Lines.Length - 2))
    End Sub

    <Fact>
    Public Sub HiddenRunGoesToTheLogAndEndsByItself()
        ' At DebugLevel=0, Load finishes the run and disposes the form itself.
        Dim Form = Run("DebugLevel=0")
        Assert.True(Form.IsDisposed)
        Dim Lines = Log()
        Assert.Contains("Updating changed eDirectory Values:", Lines)
        Assert.Equal("________________________________________________________________", Lines(Lines.Length - 2))
    End Sub

    <Fact>
    Public Sub OverwriteStartsAFreshLogAndAnyOtherModeAppends()
        Run()
        ' Start without Reset keeps the default mode, so the log is still overwritten and holds a
        ' single run.
        Start()
        Assert.Single(Log().Where(Function(Line) Line = "Windows Account Name:"))
        Run("LogMode=Append")
        Assert.Equal(2, Log().Count(Function(Line) Line = "Windows Account Name:"))
    End Sub

    <Fact>
    Public Sub AFailedRunShowsTheWindowFromDebugLevelOne()
        Reset("DebugLevel=1")
        ' Deleting the identification key makes the run fail with "(mn)". DebugLevel=1 shows the
        ' window then, level 0 does not, and a successful run at level 1 closes on its own.
        Registry.LocalMachine.DeleteSubKeyTree(IdentificationKey)
        Dim Form = Start()
        Assert.True(Form.Visible)
        Assert.Contains("(mn)", Form.TextBox1.Text)
        Form.Close()
        Reset("DebugLevel=0")
        Registry.LocalMachine.DeleteSubKeyTree(IdentificationKey)
        Assert.True(Start().IsDisposed)
        Assert.True(Run("DebugLevel=1").IsDisposed)
    End Sub

    <Fact>
    Public Sub AnEmptyWorkstationObjectStopsTheRun()
        Run(IdentificationKey & "\Workstation Object=")
        Dim Lines = Log()
        ' The first six log lines are skipped to reach the object block. Nothing after it runs: no
        ' licence check and no directory read.
        Assert.Equal({"Workstation Object:", "   (not found)", ""}, Lines.Skip(6).Take(3))
        Assert.DoesNotContain("License: ", Lines)
        Assert.DoesNotContain("Current eDirectory Values:", Lines)
    End Sub

    <Fact>
    Public Sub WithoutALicenceFileTheRunIsATrial()
        Run()
        Dim Lines = Log()
        Assert.Contains("   <License not found> ", Lines)
        Assert.Contains("   Trial (compatible, no license required)", Lines)
    End Sub

    <Fact>
    Public Sub ALicenceFileThatDoesNotDecryptIsLoggedAndTheRunIsATrial()
        Reset()
        ' The file holds plain text, so decryption fails. The message after "License: " must be
        ' non-empty and must not be file-not-found, which shows the file was found and read.
        File.WriteAllText("license.lic", "QUANTITY=1" & vbCrLf & "TREES=TREE" & vbCrLf)
        Start()
        Dim Lines = Log()
        Dim Message = Lines(Array.IndexOf(Lines, "License: ") + 1)
        Assert.NotEmpty(Message.Trim)
        Assert.DoesNotContain("Could not find file", Message)
        Assert.Contains("   Trial (compatible, no license required)", Lines)
    End Sub
End Class
