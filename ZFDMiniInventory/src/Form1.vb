Imports System.Text, System.Security.Cryptography, NWDirLib, Microsoft.Win32, System.Security.Principal

Public Class Form1

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    'VB.net version of the zeninv compliant Mini Inv Scanner

    Public WithEvents NWDir As New NWDirLib.NWDir
    ''' <summary>
    ''' The directory entry that UpdateNDSInfo looks up for this workstation; it is reused for every
    ''' attribute read and for every SetFieldValue/Update/Abort write.
    ''' </summary>
    Private NWEntry As NWDirLib.NWEntry
    ''' <summary>
    ''' One octet-string container is reused for every octet write; its Data is replaced with fresh
    ''' bytes just before each SetFieldValue call.
    ''' </summary>
    Private OctetString As New NWDirLib.NWOctetString
    ''' <summary>
    ''' Scratch byte buffer shared by the octet read path and the octet write path in UpdateNDSInfo.
    ''' </summary>
    Private Bytes() As Byte
    ''' <summary>
    ''' Shared by ReadOptions, WKSTree, WksObject, OS, OSVersion, C32Version and ZFDVersion; each
    ''' reopens it, so every call replaces the key the previous one left here.
    ''' </summary>
    Private MyRegKey As Microsoft.Win32.RegistryKey
    Private WinAccount As WindowsIdentity
    Private CurrentTZ As System.TimeZone
    ''' <summary>
    ''' Computed once from the local offset at startup. It is added when directory millisecond
    ''' timestamps are turned into local dates and subtracted on the way back, so at UTC+1 it is
    ''' 01:00.
    ''' </summary>
    Private TZOffset = System.TimeZone.CurrentTimeZone.GetUtcOffset(Now) 'Offsets the inventory DateTime to UTC

    ''' <summary>
    ''' The values below are defaults; ReadOptions overwrites each one whose registry value can be
    ''' read. DebugLevel above 1 shows the form at startup, above 0 shows it after a main-path
    ''' error, and 0 keeps it hidden so it closes itself.
    ''' </summary>
    Private DebugLevel = 0
    Private AssetTagOnly = False
    Private GenerateLicense = False
    Private Enhanced = False
    Private Licensed = False
    ''' <summary>
    ''' "Overwrite" makes Form1_Load delete the log before this run's first line; any other value,
    ''' including Nothing, keeps appending.
    ''' </summary>
    Private LogMode = "Overwrite"
    Private CreateLicenseFileFrom = "licensegenerator.txt"
    ''' <summary>
    ''' Both file names are relative, so they resolve against the process's current working
    ''' directory.
    ''' </summary>
    Private LicenseFile = "license.lic"
    Private LogFile = "ZFDMiniInventory.log"

    Private Const UNICODE_GEN As Boolean = True
    Shared fileEncoding As Encoding = New UTF8Encoding

    ''' <summary>
    ''' Form1_Load takes the first 8 characters of each of these strings as DES key and IV bytes, so
    ''' each must be at least 8 characters long and those characters must be in the range 0 to 255.
    ''' </summary>
    Private Const LicensePassword As String = "<LICENSE_PASSWORD>"
    Private Const LicenseInitVector As String = "<LICENSE_IV>"
    ''' <summary>
    ''' When the run is unlicensed, UpdateNDSInfo writes these two texts into two different,
    ''' randomly chosen attributes in place of their scanned values.
    ''' </summary>
    Private Const TrialText1 As String = "+++ Inventory Data collected and updated by ZFD Mini Inventory +++"
    Private Const TrialText2 As String = "+++ Unlicensed Trial Mode, see www.elberio.com/inventory +++"


    ''' <summary>
    ''' Registry key under HKEY_LOCAL_MACHINE from which ReadOptions takes its settings.
    ''' </summary>
    Private Const cBaseRegKey = "SOFTWARE\Elberio\ZFD Mini Inventory"
    ''' <summary>
    ''' Attribute table: one row per attribute index from 0 to cAttrCount, and columns addressed by
    ''' the cAttr constants below. Form1_Load resizes it before it is filled.
    ''' </summary>
    Private Attr(1, 1) As String
    ''' <summary>
    ''' Untyped loop counters shared by several methods. A loop that runs on them must not call
    ''' another method that also loops on them.
    ''' </summary>
    Dim i, j
    Const cAttrName As Integer = 0
    Const cAttrType As Integer = 1
    Const cAttrLength As Integer = 3
    Const cAttrScanValue As Integer = 4
    Const cAttrNDSValue As Integer = 5
    ''' <summary>
    ''' These type codes are stored as text in the String table and converted back when Select Case
    ''' compares them.
    ''' </summary>
    Const cString As Integer = 0
    Const cOctetString As Integer = 1
    Const cDateTime As Integer = 2
    ''' <summary>
    ''' These are row indices into Attr; their order is the order in which rows are printed and
    ''' written.
    ''' </summary>
    Const cVideoType As Integer = 0
    Const cBiosType As Integer = 1
    Const cComputerModel As Integer = 2
    Const cComputerType As Integer = 3
    Const cNicType As Integer = 4
    Const cMemorySize As Integer = 5
    Const cNovellClientVersion As Integer = 6
    Const cOsRevision As Integer = 7
    Const cOsType As Integer = 8
    Const cProcessorType As Integer = 9
    Const cSerialNumber As Integer = 10
    Const cModelNumber As Integer = 11
    Const cMACAddress As Integer = 12
    Const cIPAddress As Integer = 13
    Const cIPXAddress As Integer = 14
    Const cSubNetAddress As Integer = 15
    Const cDiskInfo As Integer = 16
    Const cAssetTag As Integer = 17
    Const cLastScanDate As Integer = 18
    ''' <summary>
    ''' This is the highest row index, not the row count. Every loop runs 0 To cAttrCount inclusive,
    ''' which covers 19 rows.
    ''' </summary>
    Const cAttrCount As Integer = 18

    ''' <summary>
    ''' Key/value pairs parsed from the decrypted license. SortedList.Add throws on a duplicate key,
    ''' and that exception is caught inside License.
    ''' </summary>
    Shared Inputs As New SortedList

    ''' <summary>
    ''' Drives the whole run in order: read options, reset the log, build the attribute table, log
    ''' identities, check the license, scan the machine, write changed values, then close unless the
    ''' form is visible.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Read options from, registry
        Try
            ReadOptions()

            ' The delete happens before any DebugOut call, because DebugOut only appends and the
            ' old log would otherwise grow.
            If LogMode = "Overwrite" And System.IO.File.Exists(LogFile) Then
                Try
                    System.IO.File.Delete(LogFile)
                Catch ex As System.Exception
                    DebugOut("     -> Error: " & ex.Message & " (ro)")
                End Try
            End If

            ' The form is shown only for verbose debugging. Otherwise it stays hidden, and the end
            ' of this method closes it.
            If DebugLevel > 1 Then
                Me.Show()
                TextBox1.Focus()
                Me.BringToFront()
                Me.Update()
            Else
                Me.Hide()
            End If
        Catch ex As System.Exception
            DebugOut("     -> Error: " & ex.Message & " (ro)")
        End Try

        'Set up Attr array which contains the Attributes with Name, DataType and ZENworks and Scan-Values
        Try
            ' ReDim without Preserve clears any earlier contents and gives 19 rows by 6 columns.
            ReDim Attr(cAttrCount, cAttrNDSValue)

            Attr(cAssetTag, cAttrLength) = 128 'Length
            ' Names must match directory attribute names exactly, because UpdateNDSInfo passes
            ' them straight to GetFieldValue and SetFieldValue.
            Attr(cAssetTag, cAttrName) = "ZEN:INV Asset Tag" 'Name
            Attr(cAssetTag, cAttrType) = cString 'Type String

            Attr(cBiosType, cAttrLength) = 128 'Length
            Attr(cBiosType, cAttrName) = "ZEN:INV BIOS Type"
            Attr(cBiosType, cAttrType) = cString 'Type String

            Attr(cComputerModel, cAttrLength) = 128 'Length
            Attr(cComputerModel, cAttrName) = "ZEN:INV Computer Model"
            Attr(cComputerModel, cAttrType) = cString 'Type String

            Attr(cComputerType, cAttrLength) = 128 'Length
            Attr(cComputerType, cAttrName) = "ZEN:INV Computer Type"
            Attr(cComputerType, cAttrType) = cString 'Type String

            Attr(cDiskInfo, cAttrLength) = 128 'Length
            ' Octet-string rows are written as raw bytes, one byte per character of the scanned
            ' text.
            Attr(cDiskInfo, cAttrName) = "ZEN:INV Disk Info"
            Attr(cDiskInfo, cAttrType) = cOctetString 'Type OctetString

            Attr(cIPAddress, cAttrLength) = 128 'Length
            Attr(cIPAddress, cAttrName) = "ZEN:INV IP Address"
            Attr(cIPAddress, cAttrType) = cString 'Type String

            Attr(cIPXAddress, cAttrLength) = 128 'Length
            Attr(cIPXAddress, cAttrName) = "ZEN:INV IPX Address"
            Attr(cIPXAddress, cAttrType) = cString 'Type String

            Attr(cLastScanDate, cAttrLength) = 128 'Length
            Attr(cLastScanDate, cAttrName) = "ZEN:INV Last Scan Date"
            ' The DateTime row is converted between local dates and milliseconds since 1970 in
            ' UpdateNDSInfo.
            Attr(cLastScanDate, cAttrType) = cDateTime 'Type DateTime

            Attr(cMACAddress, cAttrLength) = 128 'Length
            Attr(cMACAddress, cAttrName) = "ZEN:INV MAC Address"
            Attr(cMACAddress, cAttrType) = cString 'Type String

            Attr(cMemorySize, cAttrLength) = 128 'Length
            Attr(cMemorySize, cAttrName) = "ZEN:INV Memory Size"
            Attr(cMemorySize, cAttrType) = cString 'Type String

            Attr(cModelNumber, cAttrLength) = 128 'Length
            Attr(cModelNumber, cAttrName) = "ZEN:INV Model Number"
            Attr(cModelNumber, cAttrType) = cString 'Type String

            Attr(cNicType, cAttrLength) = 128 'Length
            Attr(cNicType, cAttrName) = "ZEN:INV NIC Type"
            Attr(cNicType, cAttrType) = cOctetString 'Type OctetString

            Attr(cNovellClientVersion, cAttrLength) = 128 'Length
            Attr(cNovellClientVersion, cAttrName) = "ZEN:INV Novell Client Version"
            Attr(cNovellClientVersion, cAttrType) = cString 'Type String

            Attr(cOsRevision, cAttrLength) = 128 'Length
            Attr(cOsRevision, cAttrName) = "ZEN:INV OS Revision"
            Attr(cOsRevision, cAttrType) = cString 'Type String

            Attr(cOsType, cAttrLength) = 128 'Length
            Attr(cOsType, cAttrName) = "ZEN:INV OS Type"
            Attr(cOsType, cAttrType) = cString 'Type String

            Attr(cProcessorType, cAttrLength) = 128 'Length
            Attr(cProcessorType, cAttrName) = "ZEN:INV Processor Type"
            Attr(cProcessorType, cAttrType) = cString 'Type String

            Attr(cSerialNumber, cAttrLength) = 128 'Length
            Attr(cSerialNumber, cAttrName) = "ZEN:INV Serial Number"
            Attr(cSerialNumber, cAttrType) = cString 'Type String

            Attr(cSubNetAddress, cAttrLength) = 128 'Length
            Attr(cSubNetAddress, cAttrName) = "ZEN:INV SubNet Address"
            Attr(cSubNetAddress, cAttrType) = cString 'Type String

            Attr(cVideoType, cAttrLength) = 128 'Length
            Attr(cVideoType, cAttrName) = "ZEN:INV Video Type"
            Attr(cVideoType, cAttrType) = cOctetString 'Type OctetString

            'Output Usernames
            DebugOut("Windows Account Name:")
            DebugOut("   " + WindowsIdentity.GetCurrent.Name)
            DebugOut("")
            DebugOut("eDirectory Account Name:")
            DebugOut("   " + NWDir.LoginName)
            DebugOut("")

            'Error out if WKS object is not found any eDirectory login account
            DebugOut("Workstation Object:")
            ' Each WksObject call rereads the registry and returns "(not found)" when the
            ' workstation value is empty, which skips licensing, scanning and writing.
            If WksObject() <> "(not found)" Then
                DebugOut("   " & NDSPath(WksObject))
                DebugOut("")

                ' Each array has 8 elements (0 to 7), matching DES's 64-bit key and IV.
                Dim DESKey(7), DESIV(7) As Byte
                For j = 0 To 7
                    ' AscW returns a UTF-16 code, and storing a code above 255 in a Byte throws,
                    ' which lands in this block's Catch.
                    DESKey(j) = AscW(LicensePassword.Chars(j))
                    DESIV(j) = AscW(LicenseInitVector.Chars(j))
                Next j

                ' The result is kept in Licensed, which UpdateNDSInfo reads to decide whether
                ' trial texts are injected.
                Licensed = License(LicenseFile, DESIV, DESKey)

                DebugOut("Operation Mode:")
                ' Asset-tag-only mode does not depend on the license; UpdateNDSInfo then writes
                ' only the asset tag.
                If AssetTagOnly Then
                    DebugOut("   Asset Tag Only (no license required)")
                Else
                    Dim ScanMode
                    If Enhanced Then ScanMode = "enhanced" Else ScanMode = "compatible"
                    If Licensed Then
                        DebugOut("   Licensed (" & ScanMode & ")")
                    Else
                        DebugOut("   Trial (" & ScanMode & ", no license required)")
                    End If
                End If
                DebugOut("")

                ' This must run before UpdateNDSInfo, which compares the scan column filled here
                ' against the directory values.
                GatherInvData()

                'Main function call to update NDS Object
                UpdateNDSInfo(NDSPath(WksObject))
            Else
                DebugOut("   (not found)")
                DebugOut("")
            End If
        Catch ex As System.Exception
            DebugOut("     -> Error: " & ex.ToString & ", " & ex.Message & " (mn)")
            ' On an error the form is shown so the log can be read; it then stays visible and is
            ' not closed below.
            If DebugLevel > 0 Then
                Me.Show()
                TextBox1.Focus()
                Me.BringToFront()
                Beep()
            End If

        End Try

        ' A hidden form closes itself here; a visible one waits for Button1.
        If Me.Visible = False Then
            DebugOut("________________________________________________________________")
            DebugOut("")
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Decrypts the license file with DES, parses KEY=VALUE lines into Inputs, then grants a
    ''' license when the workstation tree is listed (or the first tree entry is &lt;any&gt;) and the
    ''' expiry date has not passed. A missing or unreadable file is logged and leaves the defaults.
    ''' </summary>
    Public Function License(ByVal inName As String, ByVal desKey As Byte(), ByVal desIV As Byte()) As Boolean
        ' QUANTITY limits how many listed trees count; it defaults to "1" when the file cannot be
        ' read.
        Dim Output As String = "1"
        Dim ExpiryDate As String = "9999/12/31"
        Dim Trees As String
        DebugOut("License: ")
        Try
            ' A missing file throws here, and the Catch below logs it, leaving Trees as Nothing.
            Dim fs As New System.IO.FileStream(inName, System.IO.FileMode.Open, System.IO.FileAccess.Read)

            Dim ms As New System.IO.MemoryStream()

            'clear the MemoryStream
            ms.SetLength(0)

            'set the bytes array
            Dim bytes(4096) As Byte
            Dim read As Integer
            Dim totalout As Long = 0
            Dim totlen As Long = fs.Length

            Dim DES As New DESCryptoServiceProvider
            Dim cs As New CryptoStream(ms, DES.CreateDecryptor(desKey, desIV), CryptoStreamMode.Write)

            ' Each pass reads up to 4096 bytes. Since / is floating division, the block-size term
            ' works out to the bytes read, so an 8200-byte file takes reads of 4096, 4096 and 8.
            While (totalout < totlen)
                read = fs.Read(bytes, 0, 4096)
                cs.Write(bytes, 0, read)
                totalout += ((read / DES.BlockSize) * DES.BlockSize)
                Console.WriteLine("Processed {0} bytes, {1} bytes total", read, totalout)
            End While
            ' Closing flushes the final block and strips padding; a wrong key or corrupt file
            ' throws here and is caught below.
            cs.Close()
            Dim Lines = ms.ToArray
            Dim Line As String
            Dim Licstring As String = Nothing
            ' Each decrypted byte becomes one character through Chr, which uses the system ANSI
            ' code page.
            For j = LBound(Lines) To UBound(Lines)
                Licstring = Licstring + Chr(Lines(j))
            Next
            ' The ADDITIONAL1 and ADDITIONAL2 keys are renamed so that either spelling is read as
            ' TREES or EXPIRY.
            Licstring = Licstring.Replace("ADDITIONAL1", "TREES").Replace("ADDITIONAL2", "EXPIRY")
            Inputs.Clear()
            ' Rows are split on CR+LF only, so a file with bare LF line ends parses as one row.
            Dim Rows = Split(Licstring, vbCrLf)
            For Each Line In Rows
                ' i > 0 requires at least one character before "=", so rows without "=" or
                ' starting with "=" are skipped. "QUANTITY=3" gives i = 8, key "QUANTITY" and
                ' value "3".
                Dim i As Integer = Line.Trim.IndexOf("=")
                If i > 0 Then
                    Dim Key As String = Line.Remove(i, Line.Length - i)
                    Dim Value As String = Line.Substring(i + 1)
                    ' Empty values are not stored, so lookups for them return Nothing rather than
                    ' "".
                    If Value.Length > 0 Then Inputs.Add(Key, Value)
                End If
            Next
            ' SortedList.Item returns Nothing for an absent key instead of throwing.
            Output = Inputs.Item("QUANTITY")
            Trees = Inputs.Item("TREES")
            ExpiryDate = Inputs.Item("EXPIRY")

            ' A license without an expiry never expires.
            If ExpiryDate Is Nothing Then
                ExpiryDate = "9999/12/31"
            End If
            ' In VB, Nothing = "" is True, so absent keys also trigger this message.
            If Output = "" Or Trees = "" Then
                DebugOut("    Error: License file invalid.")
            End If

        Catch ex As Exception
            DebugOut("    " + ex.Message)
            DebugOut("")
        End Try
        ' Spaces are removed before splitting on commas. When no tree list was read, Split yields
        ' one empty element, which the check further down reports as license not found.
        Dim Trees2 = Split(Replace(Trees, " ", ""), ",")
        ' QUANTITY resizes the list: with TREES "A,B,C,D" and QUANTITY 2, only A and B remain, and
        ' a larger quantity pads the list with Nothing. A non-numeric quantity throws here,
        ' outside the Try, and reaches Form1_Load's handler.
        If CDbl(Output) > 1 Then
            ReDim Preserve Trees2(CDbl(Output) - 1)
        End If
        ' Join uses a space separator, so the tree test below is a substring search over all kept
        ' names.
        Dim TreeString As String = Join(Trees2)
        ' InStr returns a position, and any nonzero value counts as found. CDate parses the expiry
        ' with the current culture.
        If (InStr(TreeString, WKSTree) Or InStr(Trees2(0), "<any>")) And Now <= CDate(ExpiryDate) Then
            License = True
        Else
            License = False
        End If

        ' An empty first entry means no tree list was read, which is reported as license not
        ' found.
        If Trees2(0) <> "" Then
            DebugOut("   Expiration: " & CDate(ExpiryDate))
            DebugOut("   Workstation Tree(s): " & Join(Trees2, ", "))

            If License = True Then
                DebugOut("   License valid.")
            ElseIf Now > CDate(ExpiryDate) Then
                DebugOut("   License expired. ")
            Else
                DebugOut("   License not valid for current Workstation Tree. ")
            End If
        Else
            DebugOut("   <License not found> ")
        End If
        DebugOut("")
    End Function

    ''' <summary>
    ''' On Error Resume Next skips only the failing statement. A missing value keeps its default,
    ''' and a missing base key leaves MyRegKey Nothing, so every read fails and all defaults stay.
    ''' </summary>
    Public Sub ReadOptions()

        On Error Resume Next
        MyRegKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(cBaseRegKey)

        CreateLicenseFileFrom = MyRegKey.GetValue("CreateLicenseFileFrom").ToString
        LicenseFile = MyRegKey.GetValue("LicenseFile").ToString
        ' Multiplying by 1 turns the stored value into a number; a missing value gives Nothing * 1
        ' = 0.
        DebugLevel = MyRegKey.GetValue("DebugLevel") * 1
        ' No ToString is applied here, so a missing value sets LogMode to Nothing instead of
        ' throwing.
        LogMode = MyRegKey.GetValue("LogMode")
        ' Each flag is True only when its value's text is exactly "1".
        GenerateLicense = (MyRegKey.GetValue("GenerateLicense").ToString = "1")
        Enhanced = (MyRegKey.GetValue("Enhanced").ToString = "1")
        AssetTagOnly = (MyRegKey.GetValue("AssetTagOnly").ToString = "1")
        LogFile = MyRegKey.GetValue("LogFile").ToString

        MyRegKey.Close()

    End Sub

    ''' <summary>
    ''' Appends to the on-screen box and to the log file, opening and closing the file on each call.
    ''' File errors are swallowed so that logging can never stop the run.
    ''' </summary>
    Public Sub DebugOut(Optional ByVal DebugText As String = "")
        Dim LogFileStream As System.IO.StreamWriter
        ' The box gets the bare text; only the file line carries a timestamp.
        TextBox1.AppendText(DebugText & vbCrLf)
        Try
            LogFileStream = System.IO.File.AppendText(LogFile)
            LogFileStream.WriteLine(Now & ": " & DebugText)
            LogFileStream.Close()
        Catch
        End Try

    End Sub

    ' The UpdateNDSInfo called by Form1.Load
    Public Sub UpdateNDSInfo(ByVal EntryNDSPath As String)
        Dim FieldValues

        Try
            DebugOut("")

            DebugOut("Current eDirectory Values:")

            ' Each attribute read and write below goes through this entry; if the lookup fails,
            ' the per-attribute handlers log each failure.
            NWEntry = NWDir.FindEntry(EntryNDSPath)

            For i = 0 To cAttrCount

                Try

                    ' Only the first element of the returned values is used.
                    FieldValues = NWEntry.GetFieldValue(Attr(i, cAttrName), "", True)
                    Select Case Attr(i, cAttrType)
                        Case cDateTime
                            ' The directory value is milliseconds since 1970, so 86,400,000 gives
                            ' 1970-01-02 00:00, and the local offset is then added before the date
                            ' is stored as text.
                            Attr(i, cAttrNDSValue) = CDate("1/1/1970").AddMilliseconds(CDbl(FieldValues(0))).Add(TZOffset)
                        Case cOctetString
                            ' Each byte becomes one character with the same code (0 to 255), which
                            ' mirrors the AscW conversion used for writes.
                            Bytes = NWEntry.GetFieldValue(Attr(i, cAttrName)).Data
                            Attr(i, cAttrNDSValue) = ""
                            For j = LBound(Bytes) To UBound(Bytes)
                                Attr(i, cAttrNDSValue) = Attr(i, cAttrNDSValue) + ChrW(Bytes(j))
                            Next
                        Case Else
                            Attr(i, cAttrNDSValue) = FieldValues(0).ToString()
                    End Select
                Catch ex As System.Exception
                    ' On a read error the row keeps its previous directory value, which the next
                    ' line still prints.
                    DebugOut("   " & Attr(i, cAttrName) & ": Error: " & ex.Message & " (ra)")
                End Try

                DebugOut("   " & Attr(i, cAttrName) & ": " & Attr(i, cAttrNDSValue))
            Next

            DebugOut("")

            'Alter Asset Tag Only if applicable, output success/failure/unchanged to debug
            If AssetTagOnly Then
                DebugOut("Updating Asset Tag:")
                ' Values are compared as strings, so Nothing and "" count as equal.
                If Attr(cAssetTag, cAttrScanValue) = Attr(cAssetTag, cAttrNDSValue) Then
                    DebugOut("     -> (Unchanged)")
                Else
                    DebugOut("   " & Attr(cAssetTag, cAttrNDSValue) & " -> " & Attr(cAssetTag, cAttrScanValue))
                    Try
                        If NWEntry.SetFieldValue(Attr(cAssetTag, cAttrName), Attr(cAssetTag, cAttrScanValue)) Then
                            NWEntry.Update()
                            DebugOut("     -> Success")
                        Else
                            NWEntry.Abort()
                            DebugOut("     -> Failure")
                        End If
                    Catch ex As System.Exception
                        DebugOut("     -> Error: " & ex.Message & " (ao)")
                    End Try
                End If
                ' Asset-tag-only mode returns here, so no other attribute is written.
                Exit Sub
            End If

            If Not Licensed Then
                'At this point ScanValues contain scan data
                Dim rndm As New Random
                ' rndm1 is 0 to 15, and rndm2 adds 1 to 15 modulo 18, so the two always differ and
                ' row 18 is never chosen. For example, 10 + 12 = 22 gives 4.
                Dim rndm1 = rndm.Next(0, 16)
                Dim rndm2 = (rndm1 + rndm.Next(1, 16)) Mod 18
                Attr(rndm1, cAttrScanValue) = TrialText1
                Attr(rndm2, cAttrScanValue) = TrialText2
            End If

            DebugOut("Updating changed eDirectory Values:")


            For i = 0 To cAttrCount
                ' Blank scan values become a single space, so a directory value that is already
                ' one space counts as unchanged.
                If Attr(i, cAttrScanValue) = "" Then Attr(i, cAttrScanValue) = " "
                Try
                    ' Only rows whose scan text differs from the directory text are written.
                    If Attr(i, cAttrScanValue) <> Attr(i, cAttrNDSValue) Then
                        DebugOut("   " & Attr(i, cAttrName) & ": " & Attr(i, cAttrNDSValue) & " -> " & Attr(i, cAttrScanValue))

                        Select Case Attr(i, cAttrType)
                            Case cDateTime
                                ' This replaces the scan text with milliseconds since 1970;
                                ' DateDiff counts whole seconds, so sub-second parts are lost. At
                                ' offset zero, 1970-01-02 00:00 gives 86,400 × 1000.
                                Attr(i, cAttrScanValue) = DateDiff("s", CDate("1/1/1970"), CDate(Attr(i, cAttrScanValue)).Subtract(TZOffset)) * 1000
                        End Select

                        Select Case Attr(i, cAttrType)
                            Case cOctetString
                                ' One byte per character; a character above 255 throws during the
                                ' copy, and the (fm) handler catches it.
                                ReDim Bytes(Attr(i, cAttrScanValue).Length - 1)

                                For j = 0 To Attr(i, cAttrScanValue).Length - 1
                                    Bytes(j) = AscW(Attr(i, cAttrScanValue).Chars(j))
                                Next
                                OctetString.Data = Bytes

                                Try
                                    ' A True result is committed with Update and a False one
                                    ' discarded with Abort, so each attribute is committed on its
                                    ' own and earlier successes persist.
                                    If NWEntry.SetFieldValue(Attr(i, cAttrName), OctetString) Then
                                        NWEntry.Update()
                                        DebugOut("     -> Success")
                                    Else
                                        NWEntry.Abort()
                                        DebugOut("     -> Failure ")
                                    End If
                                Catch ex As System.Exception
                                    DebugOut("     -> Error: " & ex.Message & " (os)")
                                End Try

                            Case Else
                                Try
                                    If NWEntry.SetFieldValue(Attr(i, cAttrName), Attr(i, cAttrScanValue)) Then
                                        NWEntry.Update()
                                        DebugOut("     -> Success")
                                    Else
                                        NWEntry.Abort()
                                        DebugOut("     -> Failure")
                                    End If
                                Catch ex As System.Exception
                                    DebugOut("     -> Error: " & ex.Message & " (sd)")
                                End Try
                        End Select
                    End If
                Catch ex As System.Exception
                    DebugOut("     -> Error: " & ex.Message & " (fm)")
                End Try
            Next
        Catch ex As System.Exception
            DebugOut("     -> Error: " & ex.Message & " (un)")

        End Try

    End Sub

    ' Function to determine Workstation Tree at login
    Public Function WKSTree()
        ' When the key or value cannot be read, the error is logged and the function returns
        ' Nothing.
        Try
            MyRegKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Novell\Workstation Manager\Identification")
            WKSTree = MyRegKey.GetValue("Tree")
        Catch ex As System.Exception
            DebugOut("     -> Error: " & ex.Message & " (wt)")
        End Try

    End Function

    ' Function to determine Workstation Object at login
    Public Function WksObject()
        Try
            MyRegKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Novell\Workstation Manager\Identification")
            Dim wksString = MyRegKey.GetValue("Workstation Object")
            MyRegKey.Close()
            ' A missing value is Nothing, which compares equal to "" and so gives "(not found)".
            If wksString <> "" Then
                ' The name prefixes are stripped case-insensitively and the tree is appended, so
                ' "CN=WS1.OU=Lab.O=Org" with tree T becomes "WS1.Lab.Org.T".
                WksObject = ReplaceText(wksString, "CN=|OU=|O=", "", True) & "." & WKSTree()
            Else
                WksObject = "(not found)"
            End If
        Catch ex As System.Exception
            DebugOut("     -> Error: " & ex.Message & " (wo)")
        End Try
    End Function

    ' Function to convert dotted eDirectory names to NDS paths
    Public Function NDSPath(ByVal WsObjString As String)
        ' Components are prepended in reverse order, so "WS1.Lab.Org.T" becomes "\T\Org\Lab\WS1",
        ' and the prefix then gives "NDS:\\T\Org\Lab\WS1".
        Dim NDSSplit() As Object = WsObjString.Split(".")
        Dim Element
        For Each Element In NDSSplit
            NDSPath = "\" & Element & NDSPath
        Next
        NDSPath = "NDS:\" & NDSPath
    End Function

    ' The GatherInvData called by Form1.Load
    Public Sub GatherInvData()

        Dim WMI
        Dim WMI2

        ' WMI is queried through late binding, and one Try covers every class, so a failure skips
        ' all the queries after it.
        Try
            ' Inventory Classes Query
            For Each WMI In GetObject("winmgmts:").InstancesOf("Win32_ComputerSystem")
                Attr(cComputerType, cAttrScanValue) = WMI.Manufacturer.ToString
                Attr(cComputerModel, cAttrScanValue) = WMI.Model.ToString
                ' Bytes are converted to MB and rounded, so 8,589,934,592 becomes "8192 MB".
                Attr(cMemorySize, cAttrScanValue) = System.Math.Round(WMI.TotalPhysicalMemory / 1024 / 1024) & " MB"
            Next

            For Each WMI In GetObject("winmgmts:").InstancesOf("Win32_BIOS")
                Attr(cSerialNumber, cAttrScanValue) = WMI.SerialNumber.ToString
                Attr(cBiosType, cAttrScanValue) = WMI.SMBIOSBIOSVersion.ToString
                ' In enhanced mode the BIOS release date is appended, converted by
                ' WMIDateStringToDate.
                If Enhanced Then Attr(cBiosType, cAttrScanValue) = _
                  Attr(cBiosType, cAttrScanValue) & " (" & WMIDateStringToDate(WMI.ReleaseDate) & ")"
            Next

            For Each WMI In GetObject("winmgmts:").InstancesOf("Win32_Processor")
                ' "(R)" is removed and leading whitespace is stripped.
                Attr(cProcessorType, cAttrScanValue) = ReplaceText(WMI.Name.ToString.Replace("(R)", ""), "^\s*", "", True)
            Next

            For Each WMI In GetObject("winmgmts:").InstancesOf("Win32_DisplayControllerConfiguration")
                Attr(cVideoType, cAttrScanValue) = WMI.VideoMode.ToString & " (" & WMI.Description.ToString & ")"
            Next

            For Each WMI In GetObject("winmgmts:").InstancesOf("Win32_LogicalDisk")
                ' DriveType 3 is a local fixed disk; each such disk appends a bracketed entry such
                ' as "[C: 95367 MB] ".
                If WMI.DriveType = 3 Then
                    Attr(cDiskInfo, cAttrScanValue) = Attr(cDiskInfo, cAttrScanValue) & "[" & WMI.Name.ToString & " " & System.Math.Round(CDbl(WMI.Size.ToString) / 1024 / 1024) & " MB"
                    If Enhanced Then
                        Attr(cDiskInfo, cAttrScanValue) = Attr(cDiskInfo, cAttrScanValue) & ", " & System.Math.Round(WMI.FreeSpace / 1024 / 1024) & " MB free, " & WMI.FileSystem.ToString & "] "
                    Else
                        Attr(cDiskInfo, cAttrScanValue) = Attr(cDiskInfo, cAttrScanValue) & "] "
                    End If

                End If
            Next

            For Each WMI In GetObject("winmgmts:").InstancesOf("Win32_SystemEnclosure")
                Attr(cAssetTag, cAttrScanValue) = WMI.SMBIOSAssetTag.ToString
                Attr(cModelNumber, cAttrScanValue) = WMI.Model.ToString
            Next

            For Each WMI In GetObject("winmgmts:").InstancesOf("Win32_NetworkAdapter")
                ' Only Ethernet adapters are kept, excluding the two manufacturer names listed
                ' here.
                If WMI.AdapterType.ToString.StartsWith("Ethernet") And _
                  WMI.Manufacturer.ToString <> "Microsoft" And _
                  WMI.Manufacturer.ToString <> "Novell" Then

                    Attr(cMACAddress, cAttrScanValue) = Attr(cMACAddress, cAttrScanValue) & "[" & WMI.MACAddress.ToString & "] "
                    If Not Enhanced Then
                        ' In compatible mode the colons are removed from the whole accumulated
                        ' string, so "00:11:22:33:44:55" becomes "001122334455".
                        Attr(cMACAddress, cAttrScanValue) = Replace(Attr(cMACAddress, cAttrScanValue), ":", "")
                    End If

                    Attr(cNicType, cAttrScanValue) = Attr(cNicType, cAttrScanValue) & "[" & WMI.Description.ToString & "] "

                    ' The configuration class is queried again for each kept adapter and matched
                    ' by Index.
                    For Each WMI2 In GetObject("winmgmts:").InstancesOf("Win32_NetworkAdapterConfiguration")
                        If WMI.Index = WMI2.Index Then
                            If WMI2.IPAddress.ToString <> "" Then

                                ' Every address of the adapter is joined with commas inside a
                                ' single bracket.
                                Attr(cIPAddress, cAttrScanValue) = Attr(cIPAddress, cAttrScanValue) & "[" & _
                                Join(WMI2.IPAddress, ",") & "] "

                                Attr(cSubNetAddress, cAttrScanValue) = Attr(cSubNetAddress, cAttrScanValue) & "[" & _
                                Join(WMI2.IPSubNet, ",") & "] "

                            End If
                            If WMI2.IPXAddress.ToString <> "" Then
                                Attr(cIPXAddress, cAttrScanValue) = Attr(cIPXAddress, cAttrScanValue) & "[" & WMI2.IPXAddress.ToString & "] "
                            End If
                        End If
                    Next WMI2
                End If
            Next

            ' A missing registry key in these helpers throws, and GatherInvData's Catch handles
            ' it.
            Attr(cOsType, cAttrScanValue) = "Microsoft " & OS()
            Attr(cOsRevision, cAttrScanValue) = OSVersion()

            Attr(cNovellClientVersion, cAttrScanValue) = C32Version()

            ' The date is formatted in the current culture and parsed back with CDate in
            ' UpdateNDSInfo.
            Attr(cLastScanDate, cAttrScanValue) = CStr(Now)

            DebugOut("Current Workstation Values:")

            For i = 0 To cAttrCount
                DebugOut("   " & Attr(i, cAttrName) & ": " & Attr(i, cAttrScanValue))
            Next
        Catch ex As System.Exception
            DebugOut("     -> Error: " & ex.Message & " (sc)")
        End Try
    End Sub

    ' Function to determine  Operating System at Update
    Public Function OS() As String
        Dim VersionKey
        Dim VersionNumber
        Dim CurrentBuildNumber
        Dim ProductType

        MyRegKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion")
        VersionNumber = MyRegKey.GetValue("VersionNumber")
        MyRegKey.Close()
        MyRegKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion")
        CurrentBuildNumber = MyRegKey.GetValue("CurrentBuildNumber")
        MyRegKey.Close()
        MyRegKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Control\ProductOptions")
        ProductType = MyRegKey.GetValue("ProductType")
        MyRegKey.Close()

        ' The key joins three values that may each be missing. For example, build "2600" with
        ' product type "WinNT" gives "2600WinNT", while a bare "4.10.2222" matches the first
        ' branch.
        VersionKey = VersionNumber & CurrentBuildNumber & ProductType

        If VersionKey = "4.00.950" Then
            OS = "Windows 95" 'Release
        ElseIf VersionKey = "4.00.1111" Then
            OS = "Windows 95 OSR2" 'Release
        ElseIf VersionKey = "4.03.1212" Then
            OS = "Windows 95 OSR2.1" 'Release
        ElseIf VersionKey = "4.03.1214" Then
            OS = "Windows 95 OSR2.5" 'Release
        ElseIf VersionKey = "4.10.1998" Then
            OS = "Windows 98" 'Release
        ElseIf VersionKey = "4.10.2000" Then
            OS = "Windows 98 SP1" 'Release
        ElseIf VersionKey = "4.10.2222" Then
            OS = "Windows 98 Second Edition" 'Release
        ElseIf VersionKey = "4.90.3000" Then
            OS = "Windows Me" 'Release
        Else

            If VersionKey = "1381WinNT" Then
                OS = "Windows NT Workstation" 'Release
            ElseIf VersionKey = "1381ServerNT" Then
                OS = "Windows NT Server"
            ElseIf VersionKey = "1381LanmanNT" Then
                OS = "Windows NT Server"
            ElseIf VersionKey = "2195WinNT" Then
                OS = "Windows 2000 Professional"
            ElseIf VersionKey = "2195ServerNT" Then
                OS = "Windows 2000 Server"
            ElseIf VersionKey = "2195LanmanNT" Then
                OS = "Windows 2000 Server"
            ElseIf VersionKey = "2600WinNT" Then
                OS = "Windows XP Professional" 'Release 
            ElseIf VersionKey = "3790ServerNT" Then
                OS = "Windows 2003 Server"
            ElseIf VersionKey = "3790LanmanNT" Then
                ' Any unmatched combination is shown with the raw joined key.
                OS = "Windows 2003 Server"
            Else

                'fallback for all Windows versions, even those unknown to NWDInventory at time of compilation
                OS = "Unknown Operating System (" & VersionKey & ")"
            End If

        End If

    End Function

    ' Function to determine OS Revision at Update
    Public Function OSVersion()
        Dim CurrentVersion
        Dim CsdName

        MyRegKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion")
        CsdName = MyRegKey.GetValue("CSDVersion", "")
        CurrentVersion = MyRegKey.GetValue("Currentversion")
        MyRegKey.Close()

        ' With version "5.1" and "Service Pack 2" the result is "5.1 SP2"; a missing CSD value
        ' leaves a trailing space.
        OSVersion = CurrentVersion & " " & CsdName.Replace("Service Pack ", "SP")
    End Function

    ' Function to determine ZenWorks Client Version at Blind Update Mode
    Public Function C32Version()
        Dim MajorVersion
        Dim MinorVersion
        Dim MajorInternalVersion
        Dim MinorInternalVersion
        Dim ServicePack

        MyRegKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Novell\NetWareWorkstation\CurrentVersion")
        ' A missing key returns an empty version, which the blank-row rule in UpdateNDSInfo turns
        ' into a single space.
        If MyRegKey Is Nothing Then Return ""
        MajorVersion = MyRegKey.GetValue("MajorVersion", "").ToString
        MinorVersion = MyRegKey.GetValue("MinorVersion", "").ToString
        MajorInternalVersion = MyRegKey.GetValue("MajorInternalVersion", "").ToString
        MinorInternalVersion = MyRegKey.GetValue("MinorInternalVersion", "").ToString
        ServicePack = MyRegKey.GetValue("Service Pack", "").ToString
        MyRegKey.Close()

        If MajorVersion = "" Then
            C32Version = ""
        Else
            ' Each optional part gets its separator only when present, so 4, 91, 2, "" and 1 give
            ' "4.91.2 SP1".
            If MinorVersion <> "" Then MinorVersion = "." & MinorVersion
            If MajorInternalVersion <> "" Then MajorInternalVersion = "." & MajorInternalVersion
            If MinorInternalVersion <> "" Then MinorInternalVersion = "." & MinorInternalVersion
            If ServicePack <> "" Then ServicePack = " SP" & ServicePack
            C32Version = MajorVersion & MinorVersion & MajorInternalVersion & MinorInternalVersion & ServicePack 'Value
            ' Enhanced mode wraps the client version and appends ZFDVersion's text.
            If Enhanced Then C32Version = "[C32: " & C32Version & "] " & ZFDVersion()
        End If

    End Function

    ' Function to determine ZFD Agent Version at Blind Update Mode
    Public Function ZFDVersion()
        Dim Version

        ' A missing key leaves MyRegKey Nothing, and the GetValue call then throws, which reaches
        ' GatherInvData's Catch.
        MyRegKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Novell\ZENworks")
        Version = MyRegKey.GetValue("Version")
        MyRegKey.Close()

        MyRegKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Novell\ZENworks\ZfD\Agent")
        Dim SPNum = MyRegKey.GetValue("Support Pack")

        MyRegKey.Close()

        ' A missing value is Nothing, and Nothing <> "" is False, so no suffix is added.
        If SPNum <> "" Then SPNum = " SP" & SPNum

        If Version = "" Then
            ZFDVersion = ""
        Else
            ZFDVersion = "[ZFD: " & Version & SPNum & "] "
        End If

    End Function

    ' helper functions

    ' General regex replace function for use inside Script
    Function ReplaceText(ByVal str1, _
                         ByVal patrn, _
                         ByVal replStr, _
                         ByVal [global])

        ' Create variables.
        Dim regEx As System.Text.RegularExpressions.Regex ' Create regular expression object.
        ' The match ignores case, and Regex.Replace replaces every match.
        regEx = New System.Text.RegularExpressions.Regex(patrn, System.Text.RegularExpressions.RegexOptions.IgnoreCase) ' Create a regular expression.
        ReplaceText = regEx.Replace(str1, replStr)

    End Function

    ' Function to convert OS Install Dates to VBScript Dates
    Public Function WMIDateStringToDate(ByVal dtmDate)
        ' The first eight characters of a WMI date hold the year, month and day, so "20040315…"
        ' becomes "2004/03/15" before CDate parses it.
        WMIDateStringToDate = CDate(Mid(dtmDate, 1, 4) & "/" & _
                       Mid(dtmDate, 5, 2) & "/" & Mid(dtmDate, 7, 2))
    End Function

    ''' <summary>
    ''' A closing separator is written to the log before the form closes.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        DebugOut("________________________________________________________________")
        DebugOut("")
        Me.Close()
    End Sub

End Class
