' Wraps a registered COM class as a managed type, so .NET code can create the object, read and set
' its properties and invoke its methods. Every member has an empty body marked InternalCall, so
' the runtime forwards each call to the COM object through the implemented interfaces, and all
' results come from that object. Each member's DispId pins it to the dispatch number the COM
' interface uses. Strings are marshaled as BSTR and the one object-typed property as IUnknown. No
' managed fields exist, so all state lives inside the COM instance created with the class.
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices

Namespace ShockwaveFlashObjects
#Region "Shockwave Flash Object"

    ''' <summary>
    ''' Because of ComImport and the Guid, New on this class asks COM to create the object
    ''' registered under that class ID; if nothing is registered under it, construction fails with a
    ''' COMException. The event-interface name in ComSourceInterfaces ends in vbNullChar because the
    ''' string form of that attribute takes a null-delimited list of names. ClassInterfaceType.None
    ''' stops the runtime from generating a class interface, so COM clients reach the members only
    ''' through the implemented interfaces. FCanCreate marks the type as creatable.
    ''' </summary>
    <ComImport(), System.Runtime.InteropServices.Guid("d27cdb6e-ae6d-11cf-96b8-444553540000"), System.Runtime.InteropServices.ComSourceInterfaces("ShockwaveFlashObjects._IShockwaveFlashEvents" & vbNullChar), System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None), System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FCanCreate)> Public Class ShockwaveFlashClass
        Implements IShockwaveFlash, ShockwaveFlash, _IShockwaveFlashEvents_Event

#Region "IShockwaveFlash Members"

        ''' <summary>
        ''' This is the only negative DispId in the class; negative values fall in the range COM
        ''' reserves for standard properties rather than ones a control defines. The property is
        ''' read-only, so there is no Set to forward.
        ''' </summary>
        <System.Runtime.InteropServices.DispId(-525)> Public Overridable ReadOnly Property ReadyState() As Integer Implements ShockwaveFlashObjects.IShockwaveFlash.ReadyState
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(-525)> Get
            End Get
        End Property

        ''' <summary>
        ''' The Integer is a 32-bit signed value returned by the COM object; it is never computed in
        ''' managed code.
        ''' </summary>
        <System.Runtime.InteropServices.DispId(124)> Public Overridable ReadOnly Property TotalFrames() As Integer Implements ShockwaveFlashObjects.IShockwaveFlash.TotalFrames
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(124)> Get
            End Get
        End Property

        ''' <summary>
        ''' The property and each accessor all carry DispId 125, and they must stay equal, because a
        ''' late-bound caller going through IDispatch uses the number, not the name. A Boolean
        ''' crosses COM as VARIANT_BOOL by default, so True arrives as -1 and False as 0.
        ''' </summary>
        <System.Runtime.InteropServices.DispId(125)> Public Overridable Property Playing() As Boolean Implements ShockwaveFlashObjects.IShockwaveFlash.Playing
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(125)> Get
            End Get
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(125)> Set(<[In]()> ByVal Value As Boolean)
            End Set
        End Property

        ''' <summary>
        ''' Get and Set are separate COM calls, and the managed side keeps no copy of the value, so
        ''' each read asks the COM object again.
        ''' </summary>
        <System.Runtime.InteropServices.DispId(105)> Public Overridable Property Quality() As Integer Implements ShockwaveFlashObjects.IShockwaveFlash.Quality
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(105)> Get
            End Get
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(105)> Set(<[In]()> ByVal Value As Integer)
            End Set
        End Property

        ''' <summary>
        ''' The setter's Integer is marked [In], so it is copied one way into the call and nothing
        ''' flows back through the parameter.
        ''' </summary>
        <System.Runtime.InteropServices.DispId(120)> Public Overridable Property ScaleMode() As Integer Implements ShockwaveFlashObjects.IShockwaveFlash.ScaleMode
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(120)> Get
            End Get
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(120)> Set(<[In]()> ByVal Value As Integer)
            End Set
        End Property

        ''' <summary>
        ''' DispId 121 sits between ScaleMode at 120 and BackgroundColor at 123, with 122 unused;
        ''' the numbers are not contiguous, so a new member must take the number the interface
        ''' defines, not the next free-looking one.
        ''' </summary>
        <System.Runtime.InteropServices.DispId(121)> Public Overridable Property AlignMode() As Integer Implements ShockwaveFlashObjects.IShockwaveFlash.AlignMode
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(121)> Get
            End Get
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(121)> Set(<[In]()> ByVal Value As Integer)
            End Set
        End Property

        ''' <summary>
        ''' No range check happens here, so any value from -2,147,483,648 to 2,147,483,647 reaches
        ''' the COM setter unchanged.
        ''' </summary>
        <System.Runtime.InteropServices.DispId(123)> Public Overridable Property BackgroundColor() As Integer Implements ShockwaveFlashObjects.IShockwaveFlash.BackgroundColor
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(123)> Get
            End Get
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(123)> Set(<[In]()> ByVal Value As Integer)
            End Set
        End Property

        ''' <summary>
        ''' The name is bracketed because Loop is a Visual Basic keyword; the brackets only escape
        ''' it and do not change the member name.
        ''' </summary>
        <System.Runtime.InteropServices.DispId(106)> Public Overridable Property [Loop]() As Boolean Implements ShockwaveFlashObjects.IShockwaveFlash.[Loop]
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(106)> Get
            End Get
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(106)> Set(<[In]()> ByVal Value As Boolean)
            End Set
        End Property

        ''' <summary>
        ''' MarshalAs BStr makes the runtime allocate a COM BSTR for an outgoing string and convert,
        ''' then free, a returned one; passing Nothing sends a null BSTR pointer.
        ''' </summary>
        <System.Runtime.InteropServices.DispId(102)> Public Overridable Property Movie() As <MarshalAs(UnmanagedType.BStr)> String Implements ShockwaveFlashObjects.IShockwaveFlash.Movie
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(102)> Get
            End Get
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(102)> Set(<[In](), MarshalAs(UnmanagedType.BStr)> ByVal Value As String)
            End Set
        End Property

        ''' <summary>
        ''' Setting this goes straight to the COM object, with no managed validation of the frame
        ''' number.
        ''' </summary>
        <System.Runtime.InteropServices.DispId(107)> Public Overridable Property FrameNum() As Integer Implements ShockwaveFlashObjects.IShockwaveFlash.FrameNum
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(107)> Get
            End Get
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(107)> Set(<[In]()> ByVal Value As Integer)
            End Set
        End Property

        ''' <summary>
        ''' The four Integers are passed by value in the order left, top, right, bottom; because all
        ''' four share one type, swapped arguments at a call site are not caught at compile time.
        ''' </summary>
        <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(109)> Public Overridable Sub SetZoomRect(<[In]()> ByVal left As Integer, <[In]()> ByVal top As Integer, <[In]()> ByVal right As Integer, <[In]()> ByVal bottom As Integer) Implements ShockwaveFlashObjects.IShockwaveFlash.SetZoomRect
        End Sub

        ''' <summary>
        ''' A failure HRESULT from the COM object surfaces in .NET as an exception, typically
        ''' COMException, rather than as a return code.
        ''' </summary>
        <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(118)> Public Overridable Sub Zoom(<[In]()> ByVal factor As Integer) Implements ShockwaveFlashObjects.IShockwaveFlash.Zoom
        End Sub

        ''' <summary>
        ''' All three Integers pass through untouched; what each mode value selects is decided by
        ''' the COM object, not by this declaration.
        ''' </summary>
        <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(119)> Public Overridable Sub Pan(<[In]()> ByVal x As Integer, <[In]()> ByVal y As Integer, <[In]()> ByVal mode As Integer) Implements ShockwaveFlashObjects.IShockwaveFlash.Pan
        End Sub

        ''' <summary>
        ''' The method takes no arguments and returns nothing, so its only effect is on the COM
        ''' object's state.
        ''' </summary>
        <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(112)> Public Overridable Sub Play() Implements ShockwaveFlashObjects.IShockwaveFlash.Play
        End Sub

        ''' <summary>
        ''' Stop is bracketed because it is a Visual Basic statement keyword; a call written as
        ''' obj.Stop() still compiles, because a name after a member-access dot is not read as a
        ''' keyword.
        ''' </summary>
        <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(113)> Public Overridable Sub [Stop]() Implements ShockwaveFlashObjects.IShockwaveFlash.[Stop]
        End Sub

        ''' <summary>
        ''' Play, Stop, Back, Forward and Rewind hold DispIds 112 to 116 in that order.
        ''' </summary>
        <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(114)> Public Overridable Sub Back() Implements ShockwaveFlashObjects.IShockwaveFlash.Back
        End Sub

        ''' <summary>
        ''' The empty body never executes; InternalCall hands the call to the runtime's COM stub
        ''' instead.
        ''' </summary>
        <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(115)> Public Overridable Sub Forward() Implements ShockwaveFlashObjects.IShockwaveFlash.Forward
        End Sub

        ''' <summary>
        ''' Rewind's 116 is followed by Zoom's 118, and no member of this class uses 117.
        ''' </summary>
        <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(116)> Public Overridable Sub Rewind() Implements ShockwaveFlashObjects.IShockwaveFlash.Rewind
        End Sub

        ''' <summary>
        ''' StopPlay at 126 and Stop at 113 are distinct members; although both take no arguments,
        ''' the interop layer treats them as separate calls.
        ''' </summary>
        <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(126)> Public Overridable Sub StopPlay() Implements ShockwaveFlashObjects.IShockwaveFlash.StopPlay
        End Sub

        ''' <summary>
        ''' The parameter name FrameNum matches the FrameNum property and would shadow it inside the
        ''' body, but that body never runs.
        ''' </summary>
        <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(127)> Public Overridable Sub GotoFrame(<[In]()> ByVal FrameNum As Integer) Implements ShockwaveFlashObjects.IShockwaveFlash.GotoFrame
        End Sub

        ''' <summary>
        ''' Under InternalCall, the return value comes from the COM call's result, not from Visual
        ''' Basic's default of zero for an Integer function with an empty body.
        ''' </summary>
        <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(128)> Public Overridable Function CurrentFrame() As Integer Implements ShockwaveFlashObjects.IShockwaveFlash.CurrentFrame
        End Function

        ''' <summary>
        ''' The Boolean result is marshaled from VARIANT_BOOL, so any non-zero value from COM reads
        ''' as True.
        ''' </summary>
        <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(129)> Public Overridable Function IsPlaying() As Boolean Implements ShockwaveFlashObjects.IShockwaveFlash.IsPlaying
        End Function

        ''' <summary>
        ''' The 32-bit Integer is returned as is; no clamping to any range happens on the managed
        ''' side.
        ''' </summary>
        <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(130)> Public Overridable Function PercentLoaded() As Integer Implements ShockwaveFlashObjects.IShockwaveFlash.PercentLoaded
        End Function

        ''' <summary>
        ''' An out-of-range frame number is passed through; it is handled, or rejected with an
        ''' exception, on the COM side.
        ''' </summary>
        <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(131)> Public Overridable Function FrameLoaded(<[In]()> ByVal FrameNum As Integer) As Boolean Implements ShockwaveFlashObjects.IShockwaveFlash.FrameLoaded
        End Function

        ''' <summary>
        ''' The Integer comes back unchanged from COM; managed code does not split or interpret it.
        ''' </summary>
        <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(132)> Public Overridable Function FlashVersion() As Integer Implements ShockwaveFlashObjects.IShockwaveFlash.FlashVersion
        End Function

        ''' <summary>
        ''' The COM object, not this class, decides which strings this BSTR property accepts.
        ''' </summary>
        <System.Runtime.InteropServices.DispId(133)> Public Overridable Property WMode() As <MarshalAs(UnmanagedType.BStr)> String Implements ShockwaveFlashObjects.IShockwaveFlash.WMode
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(133)> Get
            End Get
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(133)> Set(<[In](), MarshalAs(UnmanagedType.BStr)> ByVal Value As String)
            End Set
        End Property

        ''' <summary>
        ''' DispIds 133 to 137 are consecutive String and Boolean properties, and each Get and each
        ''' Set is its own dispatch.
        ''' </summary>
        <System.Runtime.InteropServices.DispId(134)> Public Overridable Property SAlign() As <MarshalAs(UnmanagedType.BStr)> String Implements ShockwaveFlashObjects.IShockwaveFlash.SAlign
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(134)> Get
            End Get
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(134)> Set(<[In](), MarshalAs(UnmanagedType.BStr)> ByVal Value As String)
            End Set
        End Property

        ''' <summary>
        ''' Because the setter's parameter is [In], the COM object cannot hand a changed value back
        ''' through it.
        ''' </summary>
        <System.Runtime.InteropServices.DispId(135)> Public Overridable Property Menu() As Boolean Implements ShockwaveFlashObjects.IShockwaveFlash.Menu
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(135)> Get
            End Get
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(135)> Set(<[In]()> ByVal Value As Boolean)
            End Set
        End Property

        ''' <summary>
        ''' Each read builds a new managed String from the returned BSTR, so repeated reads give
        ''' equal but separate string objects.
        ''' </summary>
        <System.Runtime.InteropServices.DispId(136)> Public Overridable Property Base() As <MarshalAs(UnmanagedType.BStr)> String Implements ShockwaveFlashObjects.IShockwaveFlash.Base
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(136)> Get
            End Get
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(136)> Set(<[In](), MarshalAs(UnmanagedType.BStr)> ByVal Value As String)
            End Set
        End Property

        ''' <summary>
        ''' Scale is a String at 137, while ScaleMode is an Integer at 120; they are separate COM
        ''' properties, and writing one through this class does not touch the other in managed code.
        ''' </summary>
        <System.Runtime.InteropServices.DispId(137)> Public Overridable Property Scale() As <MarshalAs(UnmanagedType.BStr)> String Implements ShockwaveFlashObjects.IShockwaveFlash.Scale
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(137)> Get
            End Get
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(137)> Set(<[In](), MarshalAs(UnmanagedType.BStr)> ByVal Value As String)
            End Set
        End Property

        ''' <summary>
        ''' The setter's argument goes straight to COM, with no managed buffering.
        ''' </summary>
        <System.Runtime.InteropServices.DispId(138)> Public Overridable Property DeviceFont() As Boolean Implements ShockwaveFlashObjects.IShockwaveFlash.DeviceFont
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(138)> Get
            End Get
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(138)> Set(<[In]()> ByVal Value As Boolean)
            End Set
        End Property

        ''' <summary>
        ''' Because the class holds no fields, a new instance starts with whatever defaults the COM
        ''' object provides.
        ''' </summary>
        <System.Runtime.InteropServices.DispId(139)> Public Overridable Property EmbedMovie() As Boolean Implements ShockwaveFlashObjects.IShockwaveFlash.EmbedMovie
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(139)> Get
            End Get
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(139)> Set(<[In]()> ByVal Value As Boolean)
            End Set
        End Property

        ''' <summary>
        ''' BGColor is a String at 140, while BackgroundColor is an Integer at 123; this class does
        ''' no conversion between the two.
        ''' </summary>
        <System.Runtime.InteropServices.DispId(140)> Public Overridable Property BGColor() As <MarshalAs(UnmanagedType.BStr)> String Implements ShockwaveFlashObjects.IShockwaveFlash.BGColor
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(140)> Get
            End Get
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(140)> Set(<[In](), MarshalAs(UnmanagedType.BStr)> ByVal Value As String)
            End Set
        End Property

        ''' <summary>
        ''' Quality2 is a String at 141, separate from the Integer Quality at 105, and no managed
        ''' link joins them.
        ''' </summary>
        <System.Runtime.InteropServices.DispId(141)> Public Overridable Property Quality2() As <MarshalAs(UnmanagedType.BStr)> String Implements ShockwaveFlashObjects.IShockwaveFlash.Quality2
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(141)> Get
            End Get
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(141)> Set(<[In](), MarshalAs(UnmanagedType.BStr)> ByVal Value As String)
            End Set
        End Property

        ''' <summary>
        ''' The Integer layer comes first, then the url, which is copied into a new BSTR for the
        ''' duration of the call.
        ''' </summary>
        <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(142)> Public Overridable Sub LoadMovie(<[In]()> ByVal layer As Integer, <[In](), MarshalAs(UnmanagedType.BStr)> ByVal url As String) Implements ShockwaveFlashObjects.IShockwaveFlash.LoadMovie
        End Sub

        ''' <summary>
        ''' Every method whose name starts with T takes a target string as its first argument,
        ''' marshaled as BSTR; here a frame number follows it.
        ''' </summary>
        <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(143)> Public Overridable Sub TGotoFrame(<[In](), MarshalAs(UnmanagedType.BStr)> ByVal target As String, <[In]()> ByVal FrameNum As Integer) Implements ShockwaveFlashObjects.IShockwaveFlash.TGotoFrame
        End Sub

        ''' <summary>
        ''' The target and the label are both BSTR and are converted on the way in only.
        ''' </summary>
        <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(144)> Public Overridable Sub TGotoLabel(<[In](), MarshalAs(UnmanagedType.BStr)> ByVal target As String, <[In](), MarshalAs(UnmanagedType.BStr)> ByVal label As String) Implements ShockwaveFlashObjects.IShockwaveFlash.TGotoLabel
        End Sub

        ''' <summary>
        ''' The Integer is entirely what COM returns for the given target.
        ''' </summary>
        <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(145)> Public Overridable Function TCurrentFrame(<[In](), MarshalAs(UnmanagedType.BStr)> ByVal target As String) As Integer Implements ShockwaveFlashObjects.IShockwaveFlash.TCurrentFrame
        End Function

        ''' <summary>
        ''' The marshaler converts the BSTR result to a managed String and frees the native copy; a
        ''' null BSTR comes back as Nothing.
        ''' </summary>
        <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(146)> Public Overridable Function TCurrentLabel(<[In](), MarshalAs(UnmanagedType.BStr)> ByVal target As String) As <MarshalAs(UnmanagedType.BStr)> String Implements ShockwaveFlashObjects.IShockwaveFlash.TCurrentLabel
        End Function

        ''' <summary>
        ''' TPlay takes only a target; it is at 147 and TStopPlay at 148, and no member of this
        ''' class uses 149 or 150.
        ''' </summary>
        <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(147)> Public Overridable Sub TPlay(<[In](), MarshalAs(UnmanagedType.BStr)> ByVal target As String) Implements ShockwaveFlashObjects.IShockwaveFlash.TPlay
        End Sub

        ''' <summary>
        ''' TStopPlay has the same single-string signature as TPlay and differs only by DispId, so
        ''' swapping those numbers would swap which COM method runs.
        ''' </summary>
        <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(148)> Public Overridable Sub TStopPlay(<[In](), MarshalAs(UnmanagedType.BStr)> ByVal target As String) Implements ShockwaveFlashObjects.IShockwaveFlash.TStopPlay
        End Sub

        ''' <summary>
        ''' Both name and value are BSTR, so a caller must turn a number into text before passing
        ''' it.
        ''' </summary>
        <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(151)> Public Overridable Sub SetVariable(<[In](), MarshalAs(UnmanagedType.BStr)> ByVal name As String, <[In](), MarshalAs(UnmanagedType.BStr)> ByVal value As String) Implements ShockwaveFlashObjects.IShockwaveFlash.SetVariable
        End Sub

        ''' <summary>
        ''' No managed lookup happens here; the returned BSTR is whatever the COM object produces
        ''' for that name.
        ''' </summary>
        <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(152)> Public Overridable Function GetVariable(<[In](), MarshalAs(UnmanagedType.BStr)> ByVal name As String) As <MarshalAs(UnmanagedType.BStr)> String Implements ShockwaveFlashObjects.IShockwaveFlash.GetVariable
        End Function

        ''' <summary>
        ''' The property id is a plain Integer, bracketed as [property] because Property is a
        ''' keyword; the value is sent as a BSTR.
        ''' </summary>
        <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(153)> Public Overridable Sub TSetProperty(<[In](), MarshalAs(UnmanagedType.BStr)> ByVal target As String, <[In]()> ByVal [property] As Integer, <[In](), MarshalAs(UnmanagedType.BStr)> ByVal value As String) Implements ShockwaveFlashObjects.IShockwaveFlash.TSetProperty
        End Sub

        ''' <summary>
        ''' TGetProperty returns a String for the same arguments for which TGetPropertyNum, at 158,
        ''' returns a Double.
        ''' </summary>
        <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(154)> Public Overridable Function TGetProperty(<[In](), MarshalAs(UnmanagedType.BStr)> ByVal target As String, <[In]()> ByVal [property] As Integer) As <MarshalAs(UnmanagedType.BStr)> String Implements ShockwaveFlashObjects.IShockwaveFlash.TGetProperty
        End Function

        ''' <summary>
        ''' TCallFrame has the same argument shape as TGotoFrame but DispId 155, so the two reach
        ''' different COM entry points.
        ''' </summary>
        <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(155)> Public Overridable Sub TCallFrame(<[In](), MarshalAs(UnmanagedType.BStr)> ByVal target As String, <[In]()> ByVal FrameNum As Integer) Implements ShockwaveFlashObjects.IShockwaveFlash.TCallFrame
        End Sub

        ''' <summary>
        ''' TCallLabel has the same two-BSTR shape as TGotoLabel but its own DispId, 156.
        ''' </summary>
        <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(156)> Public Overridable Sub TCallLabel(<[In](), MarshalAs(UnmanagedType.BStr)> ByVal target As String, <[In](), MarshalAs(UnmanagedType.BStr)> ByVal label As String) Implements ShockwaveFlashObjects.IShockwaveFlash.TCallLabel
        End Sub

        ''' <summary>
        ''' The value is a Double, passed as an 8-byte floating-point number, so unlike TSetProperty
        ''' no string conversion happens.
        ''' </summary>
        <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(157)> Public Overridable Sub TSetPropertyNum(<[In](), MarshalAs(UnmanagedType.BStr)> ByVal target As String, <[In]()> ByVal [property] As Integer, <[In]()> ByVal value As Double) Implements ShockwaveFlashObjects.IShockwaveFlash.TSetPropertyNum
        End Sub

        ''' <summary>
        ''' Both the target and the Integer id go in by value, and the Double result comes straight
        ''' from COM.
        ''' </summary>
        <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(158)> Public Overridable Function TGetPropertyNum(<[In](), MarshalAs(UnmanagedType.BStr)> ByVal target As String, <[In]()> ByVal [property] As Integer) As Double Implements ShockwaveFlashObjects.IShockwaveFlash.TGetPropertyNum
        End Function

        ''' <summary>
        ''' TGetPropertyAsNumber has the same parameters and Double result as TGetPropertyNum, but
        ''' DispId 172 makes it a separate COM method, so the two cannot be merged.
        ''' </summary>
        <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(172)> Public Overridable Function TGetPropertyAsNumber(<[In](), MarshalAs(UnmanagedType.BStr)> ByVal target As String, <[In]()> ByVal [property] As Integer) As Double Implements ShockwaveFlashObjects.IShockwaveFlash.TGetPropertyAsNumber
        End Function

        ''' <summary>
        ''' This BSTR property is at 159; after it the numbering jumps to 170 for FlashVars.
        ''' </summary>
        <System.Runtime.InteropServices.DispId(159)> Public Overridable Property SWRemote() As <MarshalAs(UnmanagedType.BStr)> String Implements ShockwaveFlashObjects.IShockwaveFlash.SWRemote
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(159)> Get
            End Get
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(159)> Set(<[In](), MarshalAs(UnmanagedType.BStr)> ByVal Value As String)
            End Set
        End Property

        ''' <summary>
        ''' The class neither parses nor escapes the string, so the caller must build whatever
        ''' format the COM object expects.
        ''' </summary>
        <System.Runtime.InteropServices.DispId(170)> Public Overridable Property FlashVars() As <MarshalAs(UnmanagedType.BStr)> String Implements ShockwaveFlashObjects.IShockwaveFlash.FlashVars
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(170)> Get
            End Get
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(170)> Set(<[In](), MarshalAs(UnmanagedType.BStr)> ByVal Value As String)
            End Set
        End Property

        ''' <summary>
        ''' This String property at 171 is marshaled as BSTR both ways, with no managed checks.
        ''' </summary>
        <System.Runtime.InteropServices.DispId(171)> Public Overridable Property AllowScriptAccess() As <MarshalAs(UnmanagedType.BStr)> String Implements ShockwaveFlashObjects.IShockwaveFlash.AllowScriptAccess
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(171)> Get
            End Get
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(171)> Set(<[In](), MarshalAs(UnmanagedType.BStr)> ByVal Value As String)
            End Set
        End Property

        ''' <summary>
        ''' DispIds 190 to 196 begin here; MovieData is a String, while InlineData next to it is an
        ''' object reference.
        ''' </summary>
        <System.Runtime.InteropServices.DispId(190)> Public Overridable Property MovieData() As <MarshalAs(UnmanagedType.BStr)> String Implements ShockwaveFlashObjects.IShockwaveFlash.MovieData
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(190)> Get
            End Get
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(190)> Set(<[In](), MarshalAs(UnmanagedType.BStr)> ByVal Value As String)
            End Set
        End Property

        ''' <summary>
        ''' MarshalAs IUnknown passes a raw COM interface pointer: a managed object is exposed
        ''' through its IUnknown, a returned pointer is wrapped in a runtime callable wrapper, and
        ''' Nothing crosses as a null pointer.
        ''' </summary>
        <System.Runtime.InteropServices.DispId(191)> Public Overridable Property InlineData() As <MarshalAs(UnmanagedType.IUnknown)> Object Implements ShockwaveFlashObjects.IShockwaveFlash.InlineData
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(191)> Get
            End Get
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(191)> Set(<[In](), MarshalAs(UnmanagedType.IUnknown)> ByVal Value As Object)
            End Set
        End Property

        ''' <summary>
        ''' SeamlessTabbing is a Boolean at DispId 192, marshaled as VARIANT_BOOL in both
        ''' directions.
        ''' </summary>
        <System.Runtime.InteropServices.DispId(192)> Public Overridable Property SeamlessTabbing() As Boolean Implements ShockwaveFlashObjects.IShockwaveFlash.SeamlessTabbing
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(192)> Get
            End Get
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(192)> Set(<[In]()> ByVal Value As Boolean)
            End Set
        End Property

        ''' <summary>
        ''' The method takes no arguments and returns no result; its effect is inside the COM
        ''' object, and a failure comes back as an exception.
        ''' </summary>
        <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(193)> Public Overridable Sub EnforceLocalSecurity() Implements ShockwaveFlashObjects.IShockwaveFlash.EnforceLocalSecurity
        End Sub

        ''' <summary>
        ''' Profile is a Boolean at 194; it is followed by a String at 195 and an Integer at 196.
        ''' </summary>
        <System.Runtime.InteropServices.DispId(194)> Public Overridable Property Profile() As Boolean Implements ShockwaveFlashObjects.IShockwaveFlash.Profile
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(194)> Get
            End Get
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(194)> Set(<[In]()> ByVal Value As Boolean)
            End Set
        End Property

        ''' <summary>
        ''' The string goes to COM unvalidated and comes back as a new managed String.
        ''' </summary>
        <System.Runtime.InteropServices.DispId(195)> Public Overridable Property ProfileAddress() As <MarshalAs(UnmanagedType.BStr)> String Implements ShockwaveFlashObjects.IShockwaveFlash.ProfileAddress
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(195)> Get
            End Get
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(195)> Set(<[In](), MarshalAs(UnmanagedType.BStr)> ByVal Value As String)
            End Set
        End Property

        ''' <summary>
        ''' The setter passes any 32-bit value unchanged; any range check happens in the COM object.
        ''' </summary>
        <System.Runtime.InteropServices.DispId(196)> Public Overridable Property ProfilePort() As Integer Implements ShockwaveFlashObjects.IShockwaveFlash.ProfilePort
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(196)> Get
            End Get
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(196)> Set(<[In]()> ByVal Value As Integer)
            End Set
        End Property

        ''' <summary>
        ''' CallFunction takes one request string and returns one string, both BSTR; the request's
        ''' format is not checked here, and a COM failure surfaces as an exception instead of a
        ''' return value.
        ''' </summary>
        <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(198)> Public Overridable Function CallFunction(<[In](), MarshalAs(UnmanagedType.BStr)> ByVal request As String) As <MarshalAs(UnmanagedType.BStr)> String Implements ShockwaveFlashObjects.IShockwaveFlash.CallFunction
        End Function

        ''' <summary>
        ''' SetReturnValue sends a single BSTR to the COM object and returns nothing; its DispId 199
        ''' directly follows CallFunction's 198.
        ''' </summary>
        <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(199)> Public Overridable Sub SetReturnValue(<[In](), MarshalAs(UnmanagedType.BStr)> ByVal returnValue As String) Implements ShockwaveFlashObjects.IShockwaveFlash.SetReturnValue
        End Sub

        ''' <summary>
        ''' This method takes no arguments and is at 200, a separate dispatch member from
        ''' EnforceLocalSecurity at 193.
        ''' </summary>
        <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(200)> Public Overridable Sub DisableLocalSecurity() Implements ShockwaveFlashObjects.IShockwaveFlash.DisableLocalSecurity
        End Sub

        ''' <summary>
        ''' This String property at 201 is marshaled as BSTR on both Get and Set.
        ''' </summary>
        <System.Runtime.InteropServices.DispId(201)> Public Overridable Property AllowNetworking() As <MarshalAs(UnmanagedType.BStr)> String Implements ShockwaveFlashObjects.IShockwaveFlash.AllowNetworking
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(201)> Get
            End Get
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(201)> Set(<[In](), MarshalAs(UnmanagedType.BStr)> ByVal Value As String)
            End Set
        End Property

        ''' <summary>
        ''' This is the last member, at 202; any member added after it needs the DispId the COM
        ''' interface defines for it, not simply the next number.
        ''' </summary>
        <System.Runtime.InteropServices.DispId(202)> Public Overridable Property AllowFullScreen() As <MarshalAs(UnmanagedType.BStr)> String Implements ShockwaveFlashObjects.IShockwaveFlash.AllowFullScreen
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(202)> Get
            End Get
            <MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(202)> Set(<[In](), MarshalAs(UnmanagedType.BStr)> ByVal Value As String)
            End Set
        End Property

#End Region

    End Class

#End Region

End Namespace
