' Stand-in for WMI, which this machine lacks. Form1 calls GetObject("winmgmts:") unqualified: this
' module, in the global namespace, comes before the Visual Basic run time's GetObject, which does
' not reach WMI here; any other moniker is handed on to the run time's.
Public Module Wmi
    Public Function GetObject(Optional PathName As String = Nothing, Optional [Class] As String = Nothing) As Object
        If PathName = "winmgmts:" Then Return New WmiService
        Return Interaction.GetObject(PathName, [Class])
    End Function
End Module

' The WMI service: InstancesOf lists the instances of a class from the repository file wmi.ini in
' the working directory. Each [ClassName] line opens one instance of that class, each Name=Value line
' sets one of its properties, and a value {a,b} is an array.
Public Class WmiService
    Public Function InstancesOf(ClassName As String) As List(Of Object)
        Dim Instances As New List(Of Object)
        Dim Instance As IDictionary(Of String, Object) = Nothing
        For Each Line In IO.File.ReadAllLines("wmi.ini")
            If Line.StartsWith("[") Then
                Instance = If(String.Equals(Line.Trim.Trim("["c, "]"c), ClassName, StringComparison.OrdinalIgnoreCase), New Dynamic.ExpandoObject, Nothing)
                If Instance IsNot Nothing Then Instances.Add(Instance)
            ElseIf Instance IsNot Nothing AndAlso Line.Contains("=") Then
                Dim Value = Line.Substring(Line.IndexOf("=") + 1)
                Instance(Line.Substring(0, Line.IndexOf("=")).Trim) = If(Value.StartsWith("{") AndAlso Value.EndsWith("}"), Value.Trim("{"c, "}"c).Split(","c), CObj(Value))
            End If
        Next
        Return Instances
    End Function
End Class
