' Stand-in for the directory control (NWDirLib.NWDir) and the tree behind it, which this machine
' lacks. CreateObject("NWDirLib.NWDir") finds this class by its ProgId in the DLL beside the program.
' The tree is the file directory.xml in the working directory: the logged-in account, and entries by
' full NDS path with their fields, each with its syntax (a name from NWSyntaxIDs) and, when it has
' one, its value: octet strings as hexadecimal bytes, SYN_TIME as milliseconds since 1970.
<Runtime.InteropServices.ProgId("NWDirLib.NWDir")>
Public Class DirectoryControl
    Implements NWDirLib.NWDir

    Private ReadOnly TreeFile As String = IO.Path.GetFullPath("directory.xml")
    Private ReadOnly Tree As XDocument = XDocument.Load(TreeFile)

    Public ReadOnly Property LoginName As String Implements NWDirLib.NWDir.LoginName
        Get
            Return Tree.Root.@login
        End Get
    End Property

    Public Function FindEntry(Name As String, Optional Key As Object = Nothing, Optional Value As Object = Nothing) As NWDirLib.NWEntry Implements NWDirLib._DNWDir.FindEntry
        Dim Entry = Named(Tree.Root.Elements("entry"), Name)
        Return If(Entry Is Nothing, Nothing, New DirectoryEntry(Entry, Sub() Tree.Save(TreeFile)))
    End Function

    ' Entries and fields by name: the directory's names compare without regard to case.
    Friend Shared Function Named(Elements As IEnumerable(Of XElement), Name As String) As XElement
        Return Elements.FirstOrDefault(Function(E) String.Equals(E.@name, Name, StringComparison.OrdinalIgnoreCase))
    End Function

    Public Function ContextFromFullName(FullName As String) As String Implements NWDirLib._DNWDir.ContextFromFullName
        Throw New NotSupportedException
    End Function

    Public Function FullNameFromTreeAndContext(TreeName As String, ContextName As String) As String Implements NWDirLib._DNWDir.FullNameFromTreeAndContext
        Throw New NotSupportedException
    End Function

    Public Function TreeFromFullName(FullName As String) As String Implements NWDirLib._DNWDir.TreeFromFullName
        Throw New NotSupportedException
    End Function

    Public Sub Search(NameFilter As String, ClassFilter As String, Scope As NWDirLib.NWSearchScope, StartContext As String, Optional SearchMode As NWDirLib.NWSearchMode = 0) Implements NWDirLib._DNWDir.Search
        Throw New NotSupportedException
    End Sub

    Public Sub StopSearch() Implements NWDirLib._DNWDir.StopSearch
        Throw New NotSupportedException
    End Sub

    Public Function FindNextEntry() As NWDirLib.NWEntry Implements NWDirLib._DNWDir.FindNextEntry
        Throw New NotSupportedException
    End Function

    Public Sub SearchLimited(NameFilter As String, ClassFilter As String, Scope As NWDirLib.NWSearchScope, StartContext As String, Optional SearchMode As NWDirLib.NWSearchMode = 0, Optional Limit As Integer = 0) Implements NWDirLib._DNWDir.SearchLimited
        Throw New NotSupportedException
    End Sub

    Public Function FindPrevEntry() As NWDirLib.NWEntry Implements NWDirLib._DNWDir.FindPrevEntry
        Throw New NotSupportedException
    End Function

    Public Sub AboutBox() Implements NWDirLib._DNWDir.AboutBox
        Throw New NotSupportedException
    End Sub
End Class

' An entry of the stand-in's tree. SetFieldValue keeps the new value as text at once; Update writes
' what is pending to the file, Abort drops it.
Public Class DirectoryEntry
    Implements NWDirLib.NWEntry

    Private ReadOnly Entry As XElement
    Private ReadOnly SaveTree As Action
    Private ReadOnly Pending As New Dictionary(Of XElement, String)

    Public Sub New(Entry As XElement, SaveTree As Action)
        Me.Entry = Entry
        Me.SaveTree = SaveTree
    End Sub

    Private Function Field(FieldName As String) As XElement
        Return DirectoryControl.Named(Entry.Elements("field"), FieldName)
    End Function

    Public Function GetFieldValue(FieldName As String, Optional DefaultValue As Object = Nothing, Optional ForceAsArray As Object = Nothing) As Object Implements NWDirLib.INWEntry.GetFieldValue
        Dim F = Field(FieldName)
        Dim Value = If(TypeOf DefaultValue Is Reflection.Missing, Nothing, DefaultValue)
        If F IsNot Nothing AndAlso F.@value IsNot Nothing Then
            Select Case F.@syntax
                Case "SYN_OCTET_STRING"
                    Dim Bytes(F.@value.Length \ 2 - 1) As Byte
                    For i = 0 To Bytes.Length - 1
                        Bytes(i) = Convert.ToByte(F.@value.Substring(2 * i, 2), 16)
                    Next
                    Value = New NWDirLib.NWOctetString With {.Data = Bytes}
                Case "SYN_TIME"
                    Value = CLng(F.@value)
                Case Else
                    Value = F.@value
            End Select
        End If
        If TypeOf ForceAsArray Is Boolean AndAlso ForceAsArray Then Return New Object() {Value}
        Return Value
    End Function

    Public Function SetFieldValue(FieldName As String, Value As Object) As Boolean Implements NWDirLib.INWEntry.SetFieldValue
        Dim F = Field(FieldName)
        If F Is Nothing Then Return False
        Select Case F.@syntax
            Case "SYN_OCTET_STRING"
                If Not TypeOf Value Is NWDirLib.NWOctetString OrElse Not TypeOf Value.Data Is Byte() Then Return False
                Pending(F) = BitConverter.ToString(Value.Data).Replace("-", "")
            Case "SYN_TIME"
                Dim Milliseconds As Long
                If Not Long.TryParse(Convert.ToString(Value), Milliseconds) Then Return False
                Pending(F) = Milliseconds.ToString
            Case Else
                If Not TypeOf Value Is String Then Return False
                Pending(F) = Value
        End Select
        Return True
    End Function

    Public Function Update() As Boolean Implements NWDirLib.INWEntry.Update
        For Each Change In Pending
            Change.Key.SetAttributeValue("value", Change.Value)
        Next
        Pending.Clear()
        SaveTree()
        Return True
    End Function

    Public Sub Abort() Implements NWDirLib.INWEntry.Abort
        Pending.Clear()
    End Sub
End Class
