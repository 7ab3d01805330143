' Stand-in for WMI (System.Management), which is part of Windows: under Mono every query throws
' NotImplementedException. This replacement answers "SELECT * FROM <Class>" from a repository
' folder named by the environment variable WMI_REPOSITORY: one file <Class>.txt per class, one
' block of Property=Value lines per instance, blocks separated by a blank line. A value written
' as {1,2,3} is a Byte array. A class with no file, or no variable, gives no instances; a property
' an instance lacks gives Nothing. The scope is not used.
Imports System.IO

Namespace System.Management

    Public Class EnumerationOptions
        Public Timeout As TimeSpan = TimeSpan.MaxValue
        Public ReturnImmediately As Boolean = True
    End Class

    Public Class ManagementObject
        Private ReadOnly _properties As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Default Public ReadOnly Property Item(ByVal propertyName As String) As Object
            Get
                Dim value As Object = Nothing
                _properties.TryGetValue(propertyName, value)
                Return value
            End Get
        End Property

        Friend Sub SetProperty(ByVal line As String)
            Dim pos As Integer = line.IndexOf("="c)
            If pos < 1 Then Return
            Dim value As String = line.Substring(pos + 1).Trim()
            If value.StartsWith("{") AndAlso value.EndsWith("}") Then
                Dim parts() As String = value.Substring(1, value.Length - 2).Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
                Dim bytes(parts.Length - 1) As Byte
                For i As Integer = 0 To parts.Length - 1
                    bytes(i) = Byte.Parse(parts(i).Trim())
                Next
                _properties(line.Substring(0, pos).Trim()) = bytes
            Else
                _properties(line.Substring(0, pos).Trim()) = value
            End If
        End Sub
    End Class

    Public Class ManagementObjectCollection
        Implements IEnumerable

        Friend ReadOnly Items As New List(Of ManagementObject)

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.GetEnumerator()
        End Function
    End Class

    Public Class ManagementObjectSearcher
        Private ReadOnly _query As String
        Public Options As New EnumerationOptions

        Public Sub New(ByVal scope As String, ByVal queryString As String)
            _query = queryString
        End Sub

        Public Function [Get]() As ManagementObjectCollection
            Const prefix As String = "SELECT * FROM "
            If Not _query.StartsWith(prefix, StringComparison.OrdinalIgnoreCase) Then
                Throw New NotSupportedException("Only SELECT * FROM <Class> is answered: " & _query)
            End If
            Dim result As New ManagementObjectCollection
            Dim repository As String = Environment.GetEnvironmentVariable("WMI_REPOSITORY")
            If String.IsNullOrEmpty(repository) Then Return result
            Dim file As String = Path.Combine(repository, _query.Substring(prefix.Length).Trim() & ".txt")
            If Not IO.File.Exists(file) Then Return result
            Dim current As ManagementObject = Nothing
            For Each line As String In IO.File.ReadAllLines(file)
                If line.Trim() = "" Then
                    current = Nothing
                Else
                    If current Is Nothing Then
                        current = New ManagementObject
                        result.Items.Add(current)
                    End If
                    current.SetProperty(line)
                End If
            Next
            Return result
        End Function
    End Class

End Namespace
