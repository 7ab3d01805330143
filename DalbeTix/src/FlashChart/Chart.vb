Namespace FlashChart
Public Class Chart

#Region "Properties"
    ''' <summary>
    ''' Path of the template file currently loaded into FC. It is empty until the ChartType setter writes
    ''' one, and it is deleted when the next template replaces it or the control is disposed.
    ''' </summary>
    Private _sTempFilename As String = ""
    Private _Chart As Charts = Charts.Column3D
    Private _DataFilePath As String = ""
    ''' <summary>
    ''' After either data setter runs, only one of _DataFilePath and _DataXML is non-empty. RunChart
    ''' checks the file path first.
    ''' </summary>
    Private _DataXML As String = ""

#End Region

#Region "Enums"
    ''' <summary>
    ''' Chart Template enumeration
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum Charts
        ''' <summary>
        ''' These numbers are never used for lookup. ChartsEnumToString maps each member to its
        ''' resource name.
        ''' </summary>
        Area2D = 1
        Bar2D = 2
        Bubble = 3
        Column2D = 4
        Column3D = 5
        Doughnut2D = 6
        Doughnut3D = 7
        Line = 8
        MSArea = 9
        MSBar2D = 10
        MSBar3D = 11
        MSColumn2D = 12
        MSColumn3D = 13
        MSColumn3DLineDY = 14
        MSColumnLine3D = 15
        MSCombi2D = 16
        MSCombiDY2D = 17
        MSLine = 18
        MSStackedColumn2D = 19
        MSStackedColumn2DLineDY = 20
        Pie2D = 21
        Pie3D = 22
        Scatter = 23
        ScrollArea2D = 24
        ScrollColumn2D = 25
        ScrollCombi2D = 26
        ScrollCombiDY2D = 27
        ScrollLine2D = 28
        ScrollStackedColumn2D = 29
        SSGrid = 30
        StackedArea2D = 31
        StackedBar2D = 32
        StackedBar3D = 33
        StackedColumn2D = 34
        StackedColumn3D = 35
        StackedColumn3DLineDY = 36
    End Enum
#End Region

#Region "Functions"
    ''' <summary>
    ''' Sets the path to the XML data file for the chart
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property DataFilePath() As String
        Get
            Return _DataFilePath
        End Get
        Set(ByVal value As String)
            _DataFilePath = value
            ' Clearing the XML makes the file path the only data source.
            _DataXML = ""
            RunChart()
        End Set
    End Property

    ''' <summary>
    ''' Sets the data to be shown in the chart 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property DataXML() As String
        Get
            Return _DataXML
        End Get
        Set(ByVal value As String)
            _DataXML = value
            ' The path must be cleared, or RunChart would keep loading the file, since it checks
            ' the path before the XML.
            _DataFilePath = ""
            RunChart()
        End Set
    End Property

    ''' <summary>
    ''' Sets the Flash chart template/design
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ChartType() As Charts
        Get
            Return _Chart
        End Get
        Set(ByVal value As Charts)


            ' IgnoreCase lets the names from ChartsEnumToString match resource names whatever
            ' their letter case.
            Dim myResources As Resources.ResourceManager = My.Resources.ChartSWF.ResourceManager
            myResources.IgnoreCase = True

            Dim Data As Byte() = CType(myResources.GetObject(ChartsEnumToString(value)), Byte())
            ' A missing or empty resource leaves the current template and _Chart unchanged.
            If Data Is Nothing Then Exit Property
            If Data.Length = 0 Then Exit Property

            ' Delete old temp file
            Try
                ' A failed delete is ignored so the new template can still load.
                If _sTempFilename <> "" Then Kill(_sTempFilename)
            Catch ex As Exception
            End Try

            ' Write or load failures are swallowed, and _Chart is still updated below.
            Try
                ' Create temp file
                _sTempFilename = System.IO.Path.GetTempFileName

                ' Put the binary data back into an SWF file.
                Dim fs As New IO.FileStream(_sTempFilename, IO.FileMode.Create)
                fs.Write(Data, 0, Data.Length)
                fs.Close()

                ' Playback this media now.
                FC.Movie = _sTempFilename

            Catch ex As Exception
            End Try

            _Chart = value
            ' Sends the current data to the template just loaded.
            RunChart()
        End Set
    End Property

    ''' <summary>
    ''' Runs the chart after all properties are set
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RunChart()
        ' Only element 0 is filled. In VB, (1) is the upper bound, so the array has two elements.
        Dim myData(1) As String
        If _DataFilePath <> "" Then
            ' reference the XML link
            myData(0) = _DataFilePath
            Try
                ' If the player cannot take the call yet, the fallback restarts the movie with the
                ' data passed as variables.
                FC.CallFunction(FlashCall("setDataURL", myData))
            Catch ex As Exception
                ' Do it on the stack if button was pushed before the flash player initialized
                FC.Stop()
                FC.Rewind()
                ' _DataXML is always empty in this branch, so this clears any XML from an earlier
                ' source.
                FC.SetVariable("dataXML", _DataXML)
                FC.SetVariable("dataURL", _DataFilePath)
                FC.TPlay("_root")
            End Try
        ElseIf _DataXML <> "" Then
            ' reference embedded XML 
            myData(0) = _DataXML
            Try
                FC.CallFunction(FlashCall("setDataXML", myData))
            Catch ex As Exception
                ' Do it on the stack if button was pushed before the flash player initialized
                FC.Stop()
                FC.Rewind()
                ' _DataFilePath is always empty in this branch, so this clears any earlier file
                ' path.
                FC.SetVariable("dataURL", _DataFilePath)
                FC.SetVariable("dataXML", _DataXML)
                FC.TPlay("_root")
            End Try
        End If
    End Sub


    ''' <summary>
    ''' The returned names must match the resource names in ChartSWF. A value outside the enum
    ''' returns "".
    ''' </summary>
    Private Function ChartsEnumToString(ByVal e As Charts) As String

        Select Case e
            Case Charts.Area2D : Return "Area2D"
            Case Charts.Bar2D : Return "Bar2D"
            Case Charts.Bubble : Return "Bubble"
            Case Charts.Column2D : Return "Column2D"
            Case Charts.Column3D : Return "Column3D"
            Case Charts.Doughnut2D : Return "Doughnut2D"
            Case Charts.Doughnut3D : Return "Doughnut3D"
            Case Charts.Line : Return "Line"
            Case Charts.MSArea : Return "MSArea"
            Case Charts.MSBar2D : Return "MSBar2D"
            Case Charts.MSBar3D : Return "MSBar3D"
            Case Charts.MSColumn2D : Return "MSColumn2D"
            Case Charts.MSColumn3D : Return "MSColumn3D"
            Case Charts.MSColumn3DLineDY : Return "MSColumn3DLineDY"
            Case Charts.MSColumnLine3D : Return "MSColumnLine3D"
            Case Charts.MSCombi2D : Return "MSCombi2D"
            Case Charts.MSCombiDY2D : Return "MSCombiDY2D"
            Case Charts.MSLine : Return "MSLine"
            Case Charts.MSStackedColumn2D : Return "MSStackedColumn2D"
            Case Charts.MSStackedColumn2DLineDY : Return "MSStackedColumn2DLineDY"
            Case Charts.Pie2D : Return "Pie2D"
            Case Charts.Pie3D : Return "Pie3D"
            Case Charts.Scatter : Return "Scatter"
            Case Charts.ScrollArea2D : Return "ScrollArea2D"
            Case Charts.ScrollColumn2D : Return "ScrollColumn2D"
            Case Charts.ScrollCombi2D : Return "ScrollCombi2D"
            Case Charts.ScrollCombiDY2D : Return "ScrollCombiDY2D"
            Case Charts.ScrollLine2D : Return "ScrollLine2D"
            Case Charts.ScrollStackedColumn2D : Return "ScrollStackedColumn2D"
            Case Charts.SSGrid : Return "SSGrid"
            Case Charts.StackedArea2D : Return "StackedArea2D"
            Case Charts.StackedBar2D : Return "StackedBar2D"
            Case Charts.StackedBar3D : Return "StackedBar3D"
            Case Charts.StackedColumn2D : Return "StackedColumn2D"
            Case Charts.StackedColumn3D : Return "StackedColumn3D"
            Case Charts.StackedColumn3DLineDY : Return "StackedColumn3DLineDY"
        End Select

        Return ""

    End Function

#End Region

#Region "Form events"
    ''' <summary>
    ''' Verifies that the Flash ActiveX control is installed on the user's machine.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Chart_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' When the player cannot be created, FC stays hidden and only the install panel shows.
        If IsFlashInstalled() = False Then
            FC.Visible = False
            GroupBox1.Visible = True
            Exit Sub
        End If

        FC.Visible = True
        GroupBox1.Visible = False

        ' This is set only once the player is known to be present.
        FC.SetVariable("registerWithJS", "1")
    End Sub

    ''' <summary>
    ''' Runs the Flash ActiveX control install
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cbInstallFlashActiveX_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbInstallFlashActiveX.Click
        Dim myResources As Resources.ResourceManager = My.Resources.FlashActiveX.ResourceManager
        myResources.IgnoreCase = True

        Dim Data As Byte() = CType(myResources.GetObject("FlashActiveXInstall"), Byte())
        If Data Is Nothing Then Exit Sub
        ' A missing or empty installer resource makes the click do nothing.
        If Data.Length = 0 Then Exit Sub

        ' Shell waits for the installer to exit, so the file is deleted only afterwards. A failure
        ' is shown.
        Dim myFilename As String = ""
        Try
            myFilename = System.IO.Path.GetTempFileName
            ' Shell needs an executable extension, so the empty file GetTempFileName created is
            ' deleted and the installer written under the new path.
            Kill(myFilename)
            myFilename = myFilename.Replace(".tmp", ".exe")

            ' Put the binary data back into an exe file.
            Using fs As New IO.FileStream(myFilename, IO.FileMode.Create)
                fs.Write(Data, 0, Data.Length)
            End Using

            ' Execute the ActiveX Install and wait for it to finish
            Shell(Chr(34) & myFilename & Chr(34), AppWinStyle.NormalFocus, True)
        Catch ex As Exception
            MsgBox("The Flash player could not be installed." & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Exclamation)
        Finally
            ' Delete the file; a failed delete is ignored.
            Try
                Kill(myFilename)
            Catch ex As Exception
            End Try
        End Try

    End Sub

    ''' <summary>
    ''' The created object is discarded. The test is only whether this ProgID can be instantiated.
    ''' </summary>
    Private Function IsFlashInstalled() As Boolean
        Try
            Dim o As Object = CreateObject("ShockwaveFlash.ShockwaveFlash.8")
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function


    ''' <summary>
    ''' Sets the width and height of the Flash Chart to the UserControl's ClientRectangle
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Chart_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Every resize also re-sends the data through RunChart.
        FC.Width = Me.ClientRectangle.Width
        FC.Height = Me.ClientRectangle.Height

        'Run Chart
        RunChart()
    End Sub

    Private Sub Chart_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' A failed delete is ignored, as when a template is replaced.
        Try
            If _sTempFilename <> "" Then Kill(_sTempFilename)
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region "New()"

    ''' <summary>
    ''' Sets the default XML data
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        InitializeComponent()
        ' The field is set directly rather than through DataXML, so RunChart is not called before
        ' the control has loaded.
        _DataXML = "<chart caption='Flash Chart'> " & _
                        "<set value='40' label='Column 1'/> " & _
                        "<set value='30' label='Column 2' /> " & _
                        "<set value='15' label='Column 3'/> " & _
                        "</chart>"

    End Sub
#End Region

#Region "Methods Helper"

    ''' <summary>
    ''' The request string that the player's CallFunction takes: an external-interface invoke of
    ''' functionName with each argument as an escaped string. Arguments that are Nothing are left
    ''' out.
    ''' </summary>
    Private Function FlashCall(ByVal functionName As String, ByVal arguments As String()) As String
        Dim sRequest As String = "<invoke name=""" & functionName & """ returntype=""xml""><arguments>"
        For Each argument As String In arguments
            If argument IsNot Nothing Then sRequest &= "<string>" & System.Security.SecurityElement.Escape(argument) & "</string>"
        Next
        Return sRequest & "</arguments></invoke>"
    End Function

    Public Function ConvertFileToString(ByVal Path As String) As String
        ' FileMode.Open throws if the file does not exist.
        Dim stream As New System.IO.FileStream(Path, IO.FileMode.Open)
        Dim bin As System.IO.BinaryReader

        Using stream
            bin = New IO.BinaryReader(stream)
            ' CInt limits this to files under 2,147,483,647 bytes, and larger lengths throw.
            ' Base64 turns every 3 bytes into 4 characters.
            Dim bytes As Byte() = bin.ReadBytes(CInt(stream.Length))
            bin.Close()
            Return Convert.ToBase64String(bytes)
        End Using
    End Function

#End Region

#Region "PictureBox1"

    Private Sub PictureBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.Click
        Try
            ' Failures to open the page are ignored.
            System.Diagnostics.Process.Start("http://get.adobe.com/flashplayer/")
        Catch ex As Exception
        End Try
    End Sub
#End Region

End Class
End Namespace
