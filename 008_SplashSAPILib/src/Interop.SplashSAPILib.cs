/*
 * Managed declarations for a COM speech library with two engine interfaces, ISAPI4 and ISAPI5,
 * each creatable through a coclass and an interface marked with CoClass. Calls on these types go
 * straight to the COM server through the DispId-tagged members. Events reach managed code through
 * ISAPI4Events_Event: the ComEventInterface attribute makes the runtime route OnTTSDone
 * subscriptions to ISAPI4Events_EventProvider. That provider looks up the connection point when
 * the first handler is added and advises one sink helper per handler; the helper forwards each
 * OnTTSDone callback to its delegate. Removing the last handler, or calling Dispose, unadvises the
 * sinks and releases the connection point.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace SplashSAPILib;

/// <summary>
/// COM object handed to the connection point through Advise; the provider creates one per
/// subscribed handler, and each holds that handler and the cookie that identifies its advise.
/// </summary>
[ClassInterface(ClassInterfaceType.None)]
[System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FHidden)]
public sealed class ISAPI4Events_SinkHelper : ISAPI4Events
{
    /// <summary>
    /// Handler invoked on OnTTSDone; the provider assigns it only after Advise has returned.
    /// </summary>
    public ISAPI4Events_OnTTSDoneEventHandler m_OnTTSDoneDelegate;
    
    /// <summary>
    /// Cookie returned by Advise; the provider passes it back to Unadvise when the handler is
    /// removed or the provider is disposed.
    /// </summary>
    public int m_dwCookie;
    
    /// <summary>
    /// Called by the COM source through IDispatch with DispId 1; a callback that arrives before the
    /// delegate is assigned does nothing.
    /// </summary>
    public void OnTTSDone()
    {
        if (m_OnTTSDoneDelegate != null)
        {
            m_OnTTSDoneDelegate();
            return;
        }
    }
    
    /// <summary>
    /// Internal, so only code in this assembly can create helpers; each starts with cookie zero and
    /// no handler.
    /// </summary>
    internal ISAPI4Events_SinkHelper()
    {
        m_dwCookie = 0;
        m_OnTTSDoneDelegate = null;
    }
}

/// <summary>
/// Provides the implementation of the connection point for ISAPI4Events events.
/// </summary>
internal sealed class ISAPI4Events_EventProvider : ISAPI4Events_Event, IDisposable
{
    /// <summary>
    /// Cast from the constructor argument; used only by Init to look up the connection point.
    /// </summary>
    private System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;
    /// <summary>
    /// Live sink helpers in subscription order; null before the first Init and again after the last
    /// handler is removed or Finalize runs.
    /// </summary>
    private System.Collections.ArrayList m_aEventSinkHelpers;
    /// <summary>
    /// Null means the connection point is not set up or has been torn down; the add accessor treats
    /// null as the cue to call Init.
    /// </summary>
    private System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;
    
    /// <summary>
    /// Asks the container for the connection point whose interface id is built from the byte array,
    /// then starts an empty helper list, so both fields become non-null together.
    /// </summary>
    private void Init()
    {
        System.Runtime.InteropServices.ComTypes.IConnectionPoint pCPOut;
        // The Guid constructor used here requires exactly 16 bytes.
        System.Guid tmp = new(new byte[] { 0x45, 0x85, 0xb6, 0xa1, 0x6a, 0x23, 0xcd, 0x4b, 0x82, 0x88, 0x1f, 0x5c, 0xc6, 0x6f, 0x58, 0xd4 });
        m_ConnectionPointContainer.FindConnectionPoint(ref tmp, out pCPOut);
        m_ConnectionPoint = pCPOut;
        m_aEventSinkHelpers = new System.Collections.ArrayList();
    }
    
    public event ISAPI4Events_OnTTSDoneEventHandler OnTTSDone
    {
        add
        {
            // Locking on the provider makes add, remove and Finalize take turns, so the helper
            // list and the connection point always change together.
            lock (this)
            {
                // Lazy set-up on the first subscription, and again after the last removal released
                // everything, so subscribing after unsubscribing all handlers works.
                if (m_ConnectionPoint == null)
                    Init();
                var esh = new ISAPI4Events_SinkHelper();
                int dwCookie = 0;
                // Advise runs before the helper is stored; if it throws, the helper never enters
                // the list and nothing is left to undo.
                m_ConnectionPoint.Advise(esh, out dwCookie);
                esh.m_dwCookie = dwCookie;
                esh.m_OnTTSDoneDelegate = value;
                // Adding the same delegate twice creates two helpers with two cookies; each remove
                // then takes out only one of them.
                m_aEventSinkHelpers.Add(esh);
            }
        }
        remove
        {
            lock (this)
            {
                // Removing when nothing was ever added, or after teardown, returns without effect.
                if (m_aEventSinkHelpers is null)
                    return;
                // Count is read before any removal; it bounds the loop and also tells whether the
                // matched helper was the only one.
                int cnt = m_aEventSinkHelpers.Count;
                int index = 0;
                if (0 >= cnt)
                    return;
                do
                {
                    var helper = (ISAPI4Events_SinkHelper)m_aEventSinkHelpers[index];
                    // Delegate Equals compares target and method, so a new delegate to the same
                    // method matches; only the first matching helper is removed.
                    if (helper.m_OnTTSDoneDelegate is not null && helper.m_OnTTSDoneDelegate.Equals(value))
                    {
                        // RemoveAt shifts later entries down, which is harmless because both
                        // branches below leave the loop at once.
                        m_aEventSinkHelpers.RemoveAt(index);
                        m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        // With two helpers, cnt is 2: one is removed and unadvised, and the
                        // connection point stays for the other. With one helper, cnt is 1: the
                        // list is now empty, so the connection point is released and both fields
                        // are nulled, and the next add calls Init again.
                        if (cnt > 1)
                            break;
                        System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                        m_ConnectionPoint = null;
                        m_aEventSinkHelpers = null;
                        break;
                    }
                    // If no helper matches, all cnt entries are checked and nothing changes.
                    index++;
                }
                while (index < cnt);
            }
        }
    }

    /// <summary>
    /// The argument must implement IConnectionPointContainer or the cast throws
    /// InvalidCastException; no connection point is looked up until the first handler is added.
    /// </summary>
    public ISAPI4Events_EventProvider(object cpc)
    {
        m_ConnectionPointContainer = (System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)cpc;
    }
    
    /// <summary>
    /// Detaches every sink still advised and releases the connection point.
    /// </summary>
    private void Finalize()
    {
        lock (this)
        {
            // Nothing is advised, so a second Dispose, or one after the last handler was removed,
            // returns here.
            if (m_ConnectionPoint is null)
                return;
            // Each remaining cookie is unadvised before the connection point is released.
            foreach (ISAPI4Events_SinkHelper helper in m_aEventSinkHelpers)
                m_ConnectionPoint.Unadvise(helper.m_dwCookie);
            System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
            m_ConnectionPoint = null;
            m_aEventSinkHelpers = null;
        }
    }

    /// <summary>
    /// Runs the same teardown as removing the last handler, then tells the garbage collector not to
    /// finalize this object.
    /// </summary>
    public void Dispose()
    {
        Finalize();
        GC.SuppressFinalize(this);
    }
}

/// <summary>
/// Sink for the newer engine's outgoing interface, which declares no methods, so the helper carries
/// only its advise cookie.
/// </summary>
[System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FHidden)]
[ClassInterface(ClassInterfaceType.None)]
public sealed class _ISAPI5Events_SinkHelper : _ISAPI5Events
{
    public int m_dwCookie;
    
    internal _ISAPI5Events_SinkHelper()
    {
        m_dwCookie = 0;
    }
}

/// <summary>
/// Provides the implementation of the connection point for _ISAPI5Events events.
/// </summary>
internal sealed class _ISAPI5Events_EventProvider : _ISAPI5Events_Event, IDisposable
{
    private System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;
    private System.Collections.ArrayList m_aEventSinkHelpers;
    /// <summary>
    /// Same roles as in the ISAPI4Events provider: null until Init runs, and nulled again by
    /// Finalize.
    /// </summary>
    private System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;
    
    private void Init()
    {
        System.Runtime.InteropServices.ComTypes.IConnectionPoint pCPOut;
        System.Guid tmp = new(new byte[] { 0x45, 0x85, 0xb6, 0xa1, 0x6a, 0x23, 0xcd, 0x4b, 0x82, 0x88, 0x1f, 0x5c, 0xc6, 0x6f, 0x58, 0xd7 });
        m_ConnectionPointContainer.FindConnectionPoint(ref tmp, out pCPOut);
        m_ConnectionPoint = pCPOut;
        m_aEventSinkHelpers = new System.Collections.ArrayList();
    }

    public _ISAPI5Events_EventProvider(object cpc)
    {
        m_ConnectionPointContainer = (System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)cpc;
    }
    
    /// <summary>
    /// Detaches every sink still advised and releases the connection point.
    /// </summary>
    private void Finalize()
    {
        lock (this)
        {
            if (m_ConnectionPoint is null)
                return;
            foreach (_ISAPI5Events_SinkHelper helper in m_aEventSinkHelpers)
                m_ConnectionPoint.Unadvise(helper.m_dwCookie);
            System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
            m_ConnectionPoint = null;
            m_aEventSinkHelpers = null;
        }
    }

    public void Dispose()
    {
        Finalize();
        GC.SuppressFinalize(this);
    }
}

/// <summary>
/// Dual interface of the older engine; each DispId must match the server's dispatch id, and the ids
/// here are not contiguous (2, 3, 9, 11).
/// </summary>
[ComImport]
[TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
[System.Runtime.InteropServices.Guid("A1B68545-236A-4BCD-8288-1F5CC66F58D3")]
public interface ISAPI4
{
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(2)]
    void SelectEngine([In] int ID);
    
    /// <summary>
    /// The text is marshaled as a BSTR.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(3)]
    void Speak([In] [MarshalAs(UnmanagedType.BStr)] string bstrSpeech);
    
    /// <summary>
    /// Takes an engine number plus a path, both passed in to the server.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(9)]
    void SelectEngineForFile([In] int ID, [In] [MarshalAs(UnmanagedType.BStr)] string FilePath);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(11)]
    void Stop();
}

/// <summary>
/// Dispatch-only, so the server calls OnTTSDone through IDispatch::Invoke with DispId 1;
/// ISAPI4Events_SinkHelper implements it.
/// </summary>
[ComImport]
[System.Runtime.InteropServices.Guid("A1B68545-236A-4BCD-8288-1F5CC66F58D4")]
[TypeLibType(TypeLibTypeFlags.FDispatchable)]
[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
public interface ISAPI4Events
{
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(1)]
    void OnTTSDone();
}
        
/// <summary>
/// Wrapper for: SplashSAPILib.ISAPI4Events.OnTTSDone Event
/// </summary>
[ComVisible(false)]
public delegate void ISAPI4Events_OnTTSDoneEventHandler();

/// <summary>
/// Dual interface of the newer engine; methods that return text receive a BSTR that interop turns
/// into a managed string.
/// </summary>
[ComImport]
[System.Runtime.InteropServices.Guid("A1B68545-236A-4BCD-8288-1F5CC66F58D5")]
[TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
public interface ISAPI5
{
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(1)]
    int VoiceCount();
    
    /// <summary>
    /// Takes an index into the voices the server reports; VoiceCount gives how many there are.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(2)]
    [return: MarshalAs(UnmanagedType.BStr)]
    string VoiceName([In] int nIndex);
    
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(3)]
    void SetVolume(int nVolume);
    
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(4)]
    void SetPitch(int nPitch);
    
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(5)]
    void SetSpeed(int nSpeed);
    
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(6)]
    void Stop();
    
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(7)]
    void Speak([In] [MarshalAs(UnmanagedType.BStr)] string strText);
    
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(8)]
    void SelectVoice(int nIndex);
    
    /// <summary>
    /// Both the text and the target file path are marshaled as BSTRs.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(11)]
    void SpeakToFile([MarshalAs(UnmanagedType.BStr)] string strText, [MarshalAs(UnmanagedType.BStr)] string strFile);
    
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(12)]
    [return: MarshalAs(UnmanagedType.BStr)]
    string Voice409(int nIndex);
    
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(13)]
    void SpeakBlocking([MarshalAs(UnmanagedType.BStr)] string strText);
    
    /// <summary>
    /// Takes an index and three BSTR strings, passed to the server unchanged.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(14)]
    void SelectCepstral(int nIndex, [MarshalAs(UnmanagedType.BStr)] string szA, [MarshalAs(UnmanagedType.BStr)] string szB, [MarshalAs(UnmanagedType.BStr)] string szC);
    
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(15)]
    void ResetList();
    
    /// <summary>
    /// Returns a string for the given index and key, marshaled back from a BSTR.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(16)]
    [return: MarshalAs(UnmanagedType.BStr)]
    string GetStringInfo(int nIndex, [MarshalAs(UnmanagedType.BStr)] string pKey);
}

/// <summary>
/// Creatable coclass of the older engine; the ComSourceInterfaces string names its event
/// interfaces, separated and ended by null characters.
/// </summary>
[ComImport]
[ComSourceInterfaces("SplashSAPILib.ISAPI4Events\0\0")]
[System.Runtime.InteropServices.Guid("A1B68545-236A-4BCD-8288-1F5CC66F58D6")]
[TypeLibType(TypeLibTypeFlags.FCanCreate)]
[ClassInterface(ClassInterfaceType.None)]
public class SAPI4Class : ISAPI4, SAPI4, ISAPI4Events_Event
{
    /// <summary>
    /// Extern event; the runtime routes add and remove through ISAPI4Events_EventProvider as named
    /// on ISAPI4Events_Event.
    /// </summary>
    public virtual extern event ISAPI4Events_OnTTSDoneEventHandler OnTTSDone;

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(2)]
    public virtual extern void SelectEngine([In] int ID);
    
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(3)]
    public virtual extern void Speak([In] [MarshalAs(UnmanagedType.BStr)] string bstrSpeech);
    
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(9)]
    public virtual extern void SelectEngineForFile([In] int ID, [In] [MarshalAs(UnmanagedType.BStr)] string FilePath);
    
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(11)]
    public virtual extern void Stop();
}

/// <summary>
/// Creatable coclass of the newer engine; its source interface _ISAPI5Events declares no events.
/// </summary>
[ComImport]
[ComSourceInterfaces("SplashSAPILib._ISAPI5Events\0\0")]
[System.Runtime.InteropServices.Guid("A1B68545-236A-4BCD-8288-1F5CC66F58D8")]
[TypeLibType(TypeLibTypeFlags.FCanCreate)]
[ClassInterface(ClassInterfaceType.None)]
public class SAPI5Class : ISAPI5, SAPI5, _ISAPI5Events_Event
{
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(1)]
    public virtual extern int VoiceCount();
    
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(2)]
    [return: MarshalAs(UnmanagedType.BStr)]
    public virtual extern string VoiceName([In] int nIndex);
    
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(3)]
    public virtual extern void SetVolume(int nVolume);
    
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(4)]
    public virtual extern void SetPitch(int nPitch);
    
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(5)]
    public virtual extern void SetSpeed(int nSpeed);
    
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(6)]
    public virtual extern void Stop();
    
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(7)]
    public virtual extern void Speak([In] [MarshalAs(UnmanagedType.BStr)] string strText);
    
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(8)]
    public virtual extern void SelectVoice(int nIndex);
    
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(11)]
    public virtual extern void SpeakToFile([MarshalAs(UnmanagedType.BStr)] string strText, [MarshalAs(UnmanagedType.BStr)] string strFile);
    
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(12)]
    [return: MarshalAs(UnmanagedType.BStr)]
    public virtual extern string Voice409(int nIndex);
    
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(13)]
    public virtual extern void SpeakBlocking([MarshalAs(UnmanagedType.BStr)] string strText);
    
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(14)]
    public virtual extern void SelectCepstral(int nIndex, [MarshalAs(UnmanagedType.BStr)] string szA, [MarshalAs(UnmanagedType.BStr)] string szB, [MarshalAs(UnmanagedType.BStr)] string szC);
    
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(15)]
    public virtual extern void ResetList();
    
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(16)]
    [return: MarshalAs(UnmanagedType.BStr)]
    public virtual extern string GetStringInfo(int nIndex, [MarshalAs(UnmanagedType.BStr)] string pKey);
}

/// <summary>
/// Coclass interface of the older engine; shares ISAPI4's id and creates SAPI4Class.
/// </summary>
[ComImport]
[System.Runtime.InteropServices.Guid("A1B68545-236A-4BCD-8288-1F5CC66F58D3")]
[CoClass(typeof(SAPI4Class))]
public interface SAPI4 : ISAPI4, ISAPI4Events_Event
{
}

/// <summary>
/// Coclass interface of the newer engine; shares ISAPI5's id and creates SAPI5Class.
/// </summary>
[ComImport]
[System.Runtime.InteropServices.Guid("A1B68545-236A-4BCD-8288-1F5CC66F58D5")]
[CoClass(typeof(SAPI5Class))]
public interface SAPI5 : ISAPI5, _ISAPI5Events_Event
{
}

/// <summary>
/// Managed view of the ISAPI4Events connection point.
/// </summary>
[ComEventInterface(typeof(ISAPI4Events), typeof(ISAPI4Events_EventProvider))]
[TypeLibType(TypeLibTypeFlags.FHidden)]
public interface ISAPI4Events_Event
{
    /// <summary>
    /// Subscribing here advises a new sink helper on the COM connection point, and unsubscribing
    /// unadvises it.
    /// </summary>
    event ISAPI4Events_OnTTSDoneEventHandler OnTTSDone;
}

/// <summary>
/// Dispatch-only outgoing interface of the newer engine; it declares no event methods.
/// </summary>
[ComImport]
[System.Runtime.InteropServices.Guid("A1B68545-236A-4BCD-8288-1F5CC66F58D7")]
[TypeLibType(TypeLibTypeFlags.FDispatchable)]
[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
public interface _ISAPI5Events
{
}

/// <summary>
/// Managed view of the _ISAPI5Events connection point.
/// </summary>
[ComEventInterface(typeof(_ISAPI5Events), typeof(_ISAPI5Events_EventProvider))]
[TypeLibType(TypeLibTypeFlags.FHidden)]
public interface _ISAPI5Events_Event
{
}
