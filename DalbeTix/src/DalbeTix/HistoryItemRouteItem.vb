Imports System.Xml.Serialization
Namespace DalbeTix
<Serializable()> _
Public Class HistoryItemRouteItem
    'Very important to keep this class as simple as possible, as well as entirely backwards compatible with future versions
    'If this class changes in future versions, need to be able to properly decode the ScheduledReport XML field 

    Public MachineName As String = ""
    ''' <summary>
    ''' Fields default to empty strings, so a serialized item never carries Nothing.
    ''' </summary>
    Public AppVersion As String = ""
End Class
End Namespace
