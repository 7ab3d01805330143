Namespace DalbeTix
''' <summary>
''' Line builders for the ToString(tabLevel) functions: one line each, indented by one tab per
''' level.
''' </summary>
Public Module ToStringLines
    Public Function AddToStringLine(ByVal tabLevel As Long, ByVal text As String) As String
        Return New String(ControlChars.Tab, CInt(Math.Max(tabLevel, 0))) & text & vbCrLf
    End Function

    Public Function AddToStringKVLine(ByVal tabLevel As Long, ByVal key As String, ByVal value As Object) As String
        Return AddToStringLine(tabLevel, key & ": " & value)
    End Function
End Module
End Namespace
