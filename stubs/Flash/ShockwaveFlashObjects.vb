' Stand-in for the Flash player's type library (ShockwaveFlashObjects): the interfaces that
' ShockwaveFlashClass implements, with exactly its members. The player itself is not to be had
' here; AxShockwaveFlash in this folder stands in for its control.
Namespace ShockwaveFlashObjects

    ''' <summary>
    ''' The type library's version of this interface carries COM interop attributes; this plain .NET
    ''' interface has none, so no COM object can be reached through it.
    ''' </summary>
    Public Interface IShockwaveFlash
        ReadOnly Property ReadyState() As Integer
        ReadOnly Property TotalFrames() As Integer
        Property Playing() As Boolean
        Property Quality() As Integer
        Property ScaleMode() As Integer
        Property AlignMode() As Integer
        Property BackgroundColor() As Integer
        Property [Loop]() As Boolean
        Property Movie() As String
        Property FrameNum() As Integer
        Sub SetZoomRect(ByVal left As Integer, ByVal top As Integer, ByVal right As Integer, ByVal bottom As Integer)
        Sub Zoom(ByVal factor As Integer)
        Sub Pan(ByVal x As Integer, ByVal y As Integer, ByVal mode As Integer)
        Sub Play()
        Sub [Stop]()
        Sub Back()
        Sub Forward()
        Sub Rewind()
        Sub StopPlay()
        Sub GotoFrame(ByVal FrameNum As Integer)
        Function CurrentFrame() As Integer
        Function IsPlaying() As Boolean
        Function PercentLoaded() As Integer
        Function FrameLoaded(ByVal FrameNum As Integer) As Boolean
        Function FlashVersion() As Integer
        Property WMode() As String
        Property SAlign() As String
        Property Menu() As Boolean
        Property Base() As String
        Property Scale() As String
        Property DeviceFont() As Boolean
        Property EmbedMovie() As Boolean
        Property BGColor() As String
        Property Quality2() As String
        Sub LoadMovie(ByVal layer As Integer, ByVal url As String)
        Sub TGotoFrame(ByVal target As String, ByVal FrameNum As Integer)
        Sub TGotoLabel(ByVal target As String, ByVal label As String)
        Function TCurrentFrame(ByVal target As String) As Integer
        Function TCurrentLabel(ByVal target As String) As String
        Sub TPlay(ByVal target As String)
        Sub TStopPlay(ByVal target As String)
        Sub SetVariable(ByVal name As String, ByVal value As String)
        Function GetVariable(ByVal name As String) As String
        Sub TSetProperty(ByVal target As String, ByVal [property] As Integer, ByVal value As String)
        Function TGetProperty(ByVal target As String, ByVal [property] As Integer) As String
        Sub TCallFrame(ByVal target As String, ByVal FrameNum As Integer)
        Sub TCallLabel(ByVal target As String, ByVal label As String)
        Sub TSetPropertyNum(ByVal target As String, ByVal [property] As Integer, ByVal value As Double)
        Function TGetPropertyNum(ByVal target As String, ByVal [property] As Integer) As Double
        Function TGetPropertyAsNumber(ByVal target As String, ByVal [property] As Integer) As Double
        Property SWRemote() As String
        Property FlashVars() As String
        Property AllowScriptAccess() As String
        Property MovieData() As String
        Property InlineData() As Object
        Property SeamlessTabbing() As Boolean
        Sub EnforceLocalSecurity()
        Property Profile() As Boolean
        Property ProfileAddress() As String
        Property ProfilePort() As Integer
        Function CallFunction(ByVal request As String) As String
        Sub SetReturnValue(ByVal returnValue As String)
        Sub DisableLocalSecurity()
        Property AllowNetworking() As String
        Property AllowFullScreen() As String
    End Interface

    ''' <summary>
    ''' In the imported library this interface carries a CoClass attribute, which lets New
    ''' ShockwaveFlash create the player; this one has none, so it cannot be instantiated with New.
    ''' </summary>
    Public Interface ShockwaveFlash
        Inherits IShockwaveFlash
    End Interface

    ''' <summary>The player's events; ShockwaveFlashClass declares none.</summary>
    Public Interface _IShockwaveFlashEvents_Event
    End Interface

End Namespace
