Imports System.Runtime.Serialization
Imports System.Reflection

Namespace DalbeTix
Public NotInheritable Class DeserializationBinder
    Inherits SerializationBinder

    Public Overrides Function BindToType(ByVal assemblyName As String, _
     ByVal typeName As String) As Type
        Dim typeToDeserialize As Type = Nothing

        ' Every type resolves against the running assembly, whatever assembly the stream recorded,
        ' so saves from other versions still load.
        Dim currentAssembly As String = Assembly.GetExecutingAssembly().FullName

        ' In this case we are always using the current assembly
        assemblyName = currentAssembly

        ' Get the type using the typeName and assemblyName
        Dim typeToGet As String = String.Format("{0}, {1}", typeName, assemblyName)

        Try
            ' With throwOnError False, a type that cannot be found gives Nothing instead of
            ' throwing.
            typeToDeserialize = Type.GetType(typeToGet, False, False)
        Catch ex As Exception
        End Try

        Return typeToDeserialize
    End Function

End Class
End Namespace
