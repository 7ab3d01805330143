' Stand-in for the Flash player's ActiveX control (AxShockwaveFlashObjects.AxShockwaveFlash),
' which is not to be had here. It draws nothing: it shows as text the chart data it was last
' given (the caption, and each series with its values), so that a person can read on screen
' what the chart was asked to draw. Its ProgId lets CreateObject find "the player".
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Xml

Namespace AxShockwaveFlashObjects

    <ProgId("ShockwaveFlash.ShockwaveFlash.8")> _
    Public Class AxShockwaveFlash
        Inherits TextBox
        Implements ISupportInitialize

        Private ReadOnly _variables As New Dictionary(Of String, String)

        Public Sub New()
            Multiline = True
            [ReadOnly] = True
            ScrollBars = Windows.Forms.ScrollBars.Vertical
        End Sub

        Public Property OcxState As AxHost.State
        Public Property Movie As String = ""

        ''' <summary>
        ''' Takes an external-interface request, &lt;invoke name="setDataXML"&gt; or
        ''' &lt;invoke name="setDataURL"&gt; with the data in its first string argument.
        ''' </summary>
        Public Function CallFunction(ByVal request As String) As String
            Dim doc As New XmlDocument
            doc.LoadXml(request)
            Dim argument As XmlNode = doc.SelectSingleNode("/invoke/arguments/string")
            Dim sData As String = If(argument Is Nothing, "", argument.InnerText)
            Select Case doc.DocumentElement.GetAttribute("name")
                Case "setDataXML"
                    ShowChart(sData)
                Case "setDataURL"
                    ShowChart(IO.File.ReadAllText(sData))
            End Select
            Return "<undefined/>"
        End Function

        Public Sub SetVariable(ByVal name As String, ByVal value As String)
            _variables(name) = value
        End Sub

        Public Sub [Stop]()
        End Sub

        Public Sub Rewind()
        End Sub

        ''' <summary>
        ''' Plays from the variables: dataURL names a file, else dataXML holds the data.
        ''' </summary>
        Public Sub TPlay(ByVal target As String)
            Dim sValue As String = Nothing
            If _variables.TryGetValue("dataURL", sValue) AndAlso sValue <> "" Then
                ShowChart(IO.File.ReadAllText(sValue))
            ElseIf _variables.TryGetValue("dataXML", sValue) Then
                ShowChart(sValue)
            End If
        End Sub

        Private Sub ShowChart(ByVal sChartXML As String)
            If sChartXML.Trim() = "" Then
                Text = ""
                Return
            End If
            Dim doc As New XmlDocument
            doc.LoadXml(sChartXML)
            Dim lines As New List(Of String)
            lines.Add(doc.DocumentElement.GetAttribute("caption"))
            Dim labels As New List(Of String)
            For Each category As XmlElement In doc.SelectNodes("/chart/categories/category")
                labels.Add(category.GetAttribute("label"))
            Next
            If labels.Count > 0 Then lines.Add("Categories: " & String.Join(", ", labels.ToArray()))
            For Each dataset As XmlElement In doc.SelectNodes("/chart/dataset")
                Dim values As New List(Of String)
                For Each point As XmlElement In dataset.SelectNodes("set")
                    values.Add(point.GetAttribute("value"))
                Next
                lines.Add(dataset.GetAttribute("seriesName") & ": " & String.Join(", ", values.ToArray()))
            Next
            For Each point As XmlElement In doc.SelectNodes("/chart/set")
                lines.Add(point.GetAttribute("label") & ": " & point.GetAttribute("value"))
            Next
            Text = String.Join(vbCrLf, lines.ToArray())
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
