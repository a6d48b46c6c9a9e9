' Runs Form1 as the program does, in a copy of the sample workstation (stubs/workstation): the copy
' is the working directory, and its registry folder Mono's registry.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module Workstation
    Public Const OptionsKey = "SOFTWARE\Elberio\ZFD Mini Inventory"
    Public Const IdentificationKey = "SOFTWARE\Novell\Workstation Manager\Identification"
    Public ReadOnly Sample As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "workstation")
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "zfd-tests-" & Process.GetCurrentProcess.Id)

    Sub New()
        Directory.CreateDirectory(Folder)
        Environment.CurrentDirectory = Folder
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Folder, "registry"))
    End Sub

    ' Lays the sample's files and registry values anew, then sets each "Name=Value" option (or
    ' "Key\Name=Value").
    Public Sub Reset(ParamArray Options() As String)
        For Each Name In {"wmi.ini", "directory.xml"}
            File.Copy(Path.Combine(Sample, Name), Name, True)
        Next
        File.Delete("license.lic")
        Dim Root = Path.Combine(Sample, "registry", "LocalMachine")
        For Each Values In Directory.GetFiles(Root, "values.xml", SearchOption.AllDirectories)
            Dim Key = Registry.LocalMachine.CreateSubKey(Path.GetDirectoryName(Values).Substring(Root.Length + 1).Replace("/", "\"))
            For Each Value In XDocument.Load(Values).Root.Elements("value")
                Key.SetValue(Value.@name, Value.Value)
            Next
        Next
        For Each [Option] In Options
            Dim Name = [Option].Substring(0, [Option].IndexOf("="))
            Dim Value = [Option].Substring(Name.Length + 1)
            Dim Split = Name.LastIndexOf("\")
            Dim Key = Registry.LocalMachine.CreateSubKey(If(Split < 0, OptionsKey, Name.Substring(0, Split)))
            Name = Name.Substring(Split + 1)
            Key.SetValue(Name, Value)
        Next
    End Sub

    ' Runs the program in the folder as it stands; Form1's Load does the whole run.
    Public Function Start() As Form1
        Dim Form As New Form1
        Form.Show()
        Return Form
    End Function

    Public Function Run(ParamArray Options() As String) As Form1
        Reset(Options)
        Return Start()
    End Function

    ' The log file's lines without their time stamps.
    Public Function Log() As String()
        Return File.ReadAllLines("ZFDMiniInventory.log").Select(Function(Line) Line.Substring(Line.IndexOf(": ") + 2)).ToArray
    End Function
End Module
