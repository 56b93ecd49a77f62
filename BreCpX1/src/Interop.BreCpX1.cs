/*
 * Connects .NET handlers to the component's outgoing events and exposes the component class
 * itself. IBreCpXEvents_EventProvider wraps the component's connection point container. The first
 * add_ call finds the IBreCpXEvents connection point. Every add_ creates an
 * IBreCpXEvents_SinkHelper holding one delegate, advises it, and keeps it with its cookie in a
 * shared list. When the component raises an event, it calls that method on the advised sinks, and
 * a sink forwards it only if the matching delegate field is set. A remove_ call unadvises one
 * matching sink, and after the last one it releases the connection point. BreCpXClass is the COM
 * class whose extern members the runtime routes to the component.
 */
namespace BreCpX1
{
    /// <summary>
    /// The provider creates one sink per subscribed delegate and sets exactly one of its ten
    /// delegate fields, so the sink ignores the other nine callbacks. ClassInterfaceType.None means
    /// COM sees the sink only through IBreCpXEvents, the interface the connection point calls.
    /// </summary>
    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
    public sealed class IBreCpXEvents_SinkHelper : IBreCpXEvents
    {
        #region Event Delegate Variables
        
        /// <summary>
        /// Holds the key-press handler; add_OnKeyPress sets it, and remove_OnKeyPress compares
        /// against it to find this sink again. The nine fields below follow the same rule for their
        /// own events.
        /// </summary>
        public IBreCpXEvents_OnKeyPressEventHandler m_OnKeyPressDelegate;
        
        public IBreCpXEvents_OnClickEventHandler m_OnClickDelegate;
        
        public IBreCpXEvents_OnAuthorizedEventHandler m_OnAuthorizedDelegate;
        
        public IBreCpXEvents_OnLicenseCheckEventHandler m_OnLicenseCheckDelegate;
        
        public IBreCpXEvents_OnAccessDeniedEventHandler m_OnAccessDeniedDelegate;
        
        public IBreCpXEvents_OnInvalidatedEventHandler m_OnInvalidatedDelegate;
        
        public IBreCpXEvents_OnValidatedEventHandler m_OnValidatedDelegate;
        
        public IBreCpXEvents_OnCaveatEventHandler m_OnCaveatDelegate;
        
        public IBreCpXEvents_OnWarningEventHandler m_OnWarningDelegate;
        
        /// <summary>
        /// A sink whose field for some event is null simply drops that event.
        /// </summary>
        public IBreCpXEvents_OnErrorEventHandler m_OnErrorDelegate;
        #endregion
        #region Event Cookie Variables
        // Simply holds the cookie value returned from
        // UCOMIConnectionPoint.Advise()
        public int m_dwCookie;
        #endregion
        #region IBreCpXEvents Members
        /// <summary>
        /// Passes the key on by reference, so a handler that assigns to a changes what the
        /// component reads back. For example, if the handler sets a to 0, the component sees 0.
        /// </summary>
        public void OnKeyPress(ref short a)
        {
            // Sinks added for other events also receive OnKeyPress from the component; their null
            // field makes this call a no-op.
            if(m_OnKeyPressDelegate != null)
            {
                m_OnKeyPressDelegate(ref a);
            }
        }
        /// <summary>
        /// There are no arguments to pass on; the null check plays the same role as in OnKeyPress.
        /// </summary>
        public void OnClick()
        {
            if(m_OnClickDelegate != null)
            {
                m_OnClickDelegate();
            }
        }
        public void OnAuthorized()
        {
            if(m_OnAuthorizedDelegate != null)
            {
                m_OnAuthorizedDelegate();
            }
        }
        public void OnLicenseCheck()
        {
            if(m_OnLicenseCheckDelegate != null)
            {
                m_OnLicenseCheckDelegate();
            }
        }
        public void OnAccessDenied()
        {
            if(m_OnAccessDeniedDelegate != null)
            {
                m_OnAccessDeniedDelegate();
            }
        }
        /// <summary>
        /// A sink added for OnValidated never forwards OnInvalidated, and a sink added for
        /// OnInvalidated never forwards OnValidated.
        /// </summary>
        public void OnInvalidated()
        {
            if(m_OnInvalidatedDelegate != null)
            {
                m_OnInvalidatedDelegate();
            }
        }
        public void OnValidated()
        {
            if(m_OnValidatedDelegate != null)
            {
                m_OnValidatedDelegate();
            }
        }
        public void OnCaveat()
        {
            if(m_OnCaveatDelegate != null)
            {
                m_OnCaveatDelegate();
            }
        }
        public void OnWarning()
        {
            if(m_OnWarningDelegate != null)
            {
                m_OnWarningDelegate();
            }
        }
        /// <summary>
        /// Like the other forwarders, this returns nothing to the component.
        /// </summary>
        public void OnError()
        {
            if(m_OnErrorDelegate != null)
            {
                m_OnErrorDelegate();
            }
        }
        #endregion
        /// <summary>
        /// Internal, so only this assembly creates sinks, in practice the provider's add_ methods.
        /// The cookie stays 0 until Advise supplies the real one.
        /// </summary>
        internal IBreCpXEvents_SinkHelper()
        {
            m_dwCookie = 0;
            m_OnKeyPressDelegate = null;
            m_OnClickDelegate = null;
            m_OnAuthorizedDelegate = null;
            m_OnLicenseCheckDelegate = null;
            m_OnAccessDeniedDelegate = null;
            m_OnInvalidatedDelegate = null;
            m_OnValidatedDelegate = null;
            m_OnCaveatDelegate = null;
            m_OnWarningDelegate = null;
            m_OnErrorDelegate = null;
        }
    }
    internal sealed partial class IBreCpXEvents_EventProvider : IBreCpXEvents_Event, System.IDisposable
    {
        #region Member Variables
        /// <summary>
        /// Cast from the object passed to the constructor; only Init uses it, to look up the
        /// connection point.
        /// </summary>
        private System.Runtime.InteropServices.UCOMIConnectionPointContainer m_ConnectionPointContainer;
        /// <summary>
        /// Holds every live sink for every event, in the order added. It is null before the first
        /// add_ and again after the last remove_ releases the connection point.
        /// </summary>
        private System.Collections.ArrayList m_aEventSinkHelpers;
        
        /// <summary>
        /// Null means not yet initialised or fully released; every add_ tests it to decide whether
        /// to call Init.
        /// </summary>
        private System.Runtime.InteropServices.UCOMIConnectionPoint m_ConnectionPoint;
        #endregion
        
        /// <summary>
        /// Looks up the IBreCpXEvents connection point and starts a new, empty sink list. Only the
        /// add_ methods call it, while holding the lock and when m_ConnectionPoint is null.
        /// </summary>
        private void Init()
        {
            System.Runtime.InteropServices.UCOMIConnectionPoint tmp = null;
            // Must equal the GuidAttribute on IBreCpXEvents; a different value would request a
            // different connection point from the container.
            System.Guid tmpGUID = new System.Guid("{0B952CA9-5F1B-441E-85BA-95FB03B88B64}");
            // If this throws, m_ConnectionPoint stays null, so a later add_ runs Init again.
            m_ConnectionPointContainer.FindConnectionPoint(ref tmpGUID, out tmp);
            m_ConnectionPoint = tmp;
            // A new list each time; the previous list, if any, was set to null when the last sink
            // was removed.
            m_aEventSinkHelpers = new System.Collections.ArrayList();
        }
        #region IBreCpXEvents_Event Members
        /// <summary>
        /// Subscribes one key-press handler. Each call makes and advises its own sink, even for a
        /// delegate already added. So a delegate added twice runs twice per event and must be
        /// removed twice.
        /// </summary>
        public void add_OnKeyPress(IBreCpXEvents_OnKeyPressEventHandler NewDelegate)
        {
            // All add_ and remove_ methods lock this same object because they share the sink list
            // and the connection point.
            lock(this)
            {
                // This is true on the very first subscription and again after the last sink was
                // removed.
                if(m_ConnectionPoint == null)
                {
                    Init();
                }
                IBreCpXEvents_SinkHelper aEventSinkHelper = new IBreCpXEvents_SinkHelper();
                int tmp = 0;
                // Hands the component a reference to the sink, which it can call from here on; the
                // returned cookie identifies this particular advise.
                m_ConnectionPoint.Advise(aEventSinkHelper, out tmp);
                // Stored on the sink itself so remove_ can later unadvise exactly this sink.
                aEventSinkHelper.m_dwCookie = tmp;
                aEventSinkHelper.m_OnKeyPressDelegate = NewDelegate;
                // Keeps the sink reachable from managed code and searchable by remove_.
                m_aEventSinkHelpers.Add(aEventSinkHelper);
            }
        }
        
        /// <summary>
        /// Unsubscribes one key-press handler by finding the first sink whose m_OnKeyPressDelegate
        /// equals OldDelegate. Delegate equality compares target and method, so a new delegate
        /// built from the same method and object also matches. A delegate that was never added
        /// matches nothing, and nothing changes.
        /// </summary>
        public void remove_OnKeyPress(IBreCpXEvents_OnKeyPressEventHandler OldDelegate)
        {
            lock(this)
            {
                // Read once before the loop; it counts sinks for all ten events, not just
                // key-press ones.
                int Count = m_aEventSinkHelpers.Count;
                for(int index = 0; index < Count; index++)
                {
                    IBreCpXEvents_SinkHelper aEventSinkHelper = 
                        ((IBreCpXEvents_SinkHelper)(m_aEventSinkHelpers[index]));
                    // Sinks added for other events have a null field here and are skipped.
                    if((aEventSinkHelper.m_OnKeyPressDelegate != null)
                        && aEventSinkHelper.m_OnKeyPressDelegate.Equals(OldDelegate))
                    {
                        // The sink leaves the list before Unadvise runs.
                        m_aEventSinkHelpers.RemoveAt(index);
                        // Uses the cookie Advise returned for this sink, so other sinks stay
                        // advised, even ones holding an equal delegate.
                        m_ConnectionPoint.Unadvise(aEventSinkHelper.m_dwCookie);
                        // Count is the size before RemoveAt, so 1 means the list is now empty.
                        // Example: adding OnClick then OnError gives 2 entries. Removing OnClick
                        // sees Count 2 and keeps the connection point; removing OnError then sees
                        // Count 1 and releases it.
                        if(Count == 1)
                        {
                            // Releases this provider's runtime callable wrapper reference to the
                            // connection point.
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            // With both fields null, the next add_ for any event runs Init again
                            // and gets a new list.
                            m_aEventSinkHelpers = null;
                        }
                        // Stops after one match. RemoveAt has shifted later entries down and Count
                        // is stale, so continuing would skip an entry or index past the end.
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Follows add_OnKeyPress step for step but stores the handler in m_OnClickDelegate; click
        /// and key-press sinks share one list and one connection point.
        /// </summary>
        public void add_OnClick(IBreCpXEvents_OnClickEventHandler NewDelegate)
        {
            lock(this)
            {
                if(m_ConnectionPoint == null)
                {
                    Init();
                }
                IBreCpXEvents_SinkHelper aEventSinkHelper = new IBreCpXEvents_SinkHelper();
                int tmp = 0;
                m_ConnectionPoint.Advise(aEventSinkHelper, out tmp);
                aEventSinkHelper.m_dwCookie = tmp;
                aEventSinkHelper.m_OnClickDelegate = NewDelegate;
                m_aEventSinkHelpers.Add(aEventSinkHelper);
            }
        }
        
        /// <summary>
        /// Searches as remove_OnKeyPress does but matches on m_OnClickDelegate; the Count test
        /// still counts sinks of every event.
        /// </summary>
        public void remove_OnClick(IBreCpXEvents_OnClickEventHandler OldDelegate)
        {
            lock(this)
            {
                int Count = m_aEventSinkHelpers.Count;
                for(int index = 0; index < Count; index++)
                {
                    IBreCpXEvents_SinkHelper aEventSinkHelper = 
                        ((IBreCpXEvents_SinkHelper)(m_aEventSinkHelpers[index]));
                    if((aEventSinkHelper.m_OnClickDelegate != null)
                        && aEventSinkHelper.m_OnClickDelegate.Equals(OldDelegate))
                    {
                        m_aEventSinkHelpers.RemoveAt(index);
                        m_ConnectionPoint.Unadvise(aEventSinkHelper.m_dwCookie);
                        if(Count == 1)
                        {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Follows the same subscription steps, storing the handler in m_OnAuthorizedDelegate.
        /// </summary>
        public void add_OnAuthorized(IBreCpXEvents_OnAuthorizedEventHandler NewDelegate)
        {
            lock(this)
            {
                if(m_ConnectionPoint == null)
                {
                    Init();
                }
                IBreCpXEvents_SinkHelper aEventSinkHelper = new IBreCpXEvents_SinkHelper();
                int tmp = 0;
                m_ConnectionPoint.Advise(aEventSinkHelper, out tmp);
                aEventSinkHelper.m_dwCookie = tmp;
                aEventSinkHelper.m_OnAuthorizedDelegate = NewDelegate;
                m_aEventSinkHelpers.Add(aEventSinkHelper);
            }
        }
        
        /// <summary>
        /// Matches on m_OnAuthorizedDelegate; if this is the only sink left of any kind, the
        /// connection point is released here.
        /// </summary>
        public void remove_OnAuthorized(IBreCpXEvents_OnAuthorizedEventHandler OldDelegate)
        {
            lock(this)
            {
                int Count = m_aEventSinkHelpers.Count;
                for(int index = 0; index < Count; index++)
                {
                    IBreCpXEvents_SinkHelper aEventSinkHelper = 
                        ((IBreCpXEvents_SinkHelper)(m_aEventSinkHelpers[index]));
                    if((aEventSinkHelper.m_OnAuthorizedDelegate != null)
                        && aEventSinkHelper.m_OnAuthorizedDelegate.Equals(OldDelegate))
                    {
                        m_aEventSinkHelpers.RemoveAt(index);
                        m_ConnectionPoint.Unadvise(aEventSinkHelper.m_dwCookie);
                        if(Count == 1)
                        {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Advises a new sink that carries only m_OnLicenseCheckDelegate.
        /// </summary>
        public void add_OnLicenseCheck(IBreCpXEvents_OnLicenseCheckEventHandler NewDelegate)
        {
            lock(this)
            {
                if(m_ConnectionPoint == null)
                {
                    Init();
                }
                IBreCpXEvents_SinkHelper aEventSinkHelper = new IBreCpXEvents_SinkHelper();
                int tmp = 0;
                m_ConnectionPoint.Advise(aEventSinkHelper, out tmp);
                aEventSinkHelper.m_dwCookie = tmp;
                aEventSinkHelper.m_OnLicenseCheckDelegate = NewDelegate;
                m_aEventSinkHelpers.Add(aEventSinkHelper);
            }
        }
        
        /// <summary>
        /// Removes the first sink whose m_OnLicenseCheckDelegate equals OldDelegate and unadvises
        /// it by its cookie.
        /// </summary>
        public void remove_OnLicenseCheck(IBreCpXEvents_OnLicenseCheckEventHandler OldDelegate)
        {
            lock(this)
            {
                int Count = m_aEventSinkHelpers.Count;
                for(int index = 0; index < Count; index++)
                {
                    IBreCpXEvents_SinkHelper aEventSinkHelper = 
                        ((IBreCpXEvents_SinkHelper)(m_aEventSinkHelpers[index]));
                    if((aEventSinkHelper.m_OnLicenseCheckDelegate != null)
                        && aEventSinkHelper.m_OnLicenseCheckDelegate.Equals(OldDelegate))
                    {
                        m_aEventSinkHelpers.RemoveAt(index);
                        m_ConnectionPoint.Unadvise(aEventSinkHelper.m_dwCookie);
                        if(Count == 1)
                        {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Subscribes an OnAccessDenied handler with its own sink and cookie.
        /// </summary>
        public void add_OnAccessDenied(IBreCpXEvents_OnAccessDeniedEventHandler NewDelegate)
        {
            lock(this)
            {
                if(m_ConnectionPoint == null)
                {
                    Init();
                }
                IBreCpXEvents_SinkHelper aEventSinkHelper = new IBreCpXEvents_SinkHelper();
                int tmp = 0;
                m_ConnectionPoint.Advise(aEventSinkHelper, out tmp);
                aEventSinkHelper.m_dwCookie = tmp;
                aEventSinkHelper.m_OnAccessDeniedDelegate = NewDelegate;
                m_aEventSinkHelpers.Add(aEventSinkHelper);
            }
        }
        
        /// <summary>
        /// Matches on m_OnAccessDeniedDelegate; sinks for other events are passed over because
        /// their field here is null.
        /// </summary>
        public void remove_OnAccessDenied(IBreCpXEvents_OnAccessDeniedEventHandler OldDelegate)
        {
            lock(this)
            {
                int Count = m_aEventSinkHelpers.Count;
                for(int index = 0; index < Count; index++)
                {
                    IBreCpXEvents_SinkHelper aEventSinkHelper = 
                        ((IBreCpXEvents_SinkHelper)(m_aEventSinkHelpers[index]));
                    if((aEventSinkHelper.m_OnAccessDeniedDelegate != null)
                        && aEventSinkHelper.m_OnAccessDeniedDelegate.Equals(OldDelegate))
                    {
                        m_aEventSinkHelpers.RemoveAt(index);
                        m_ConnectionPoint.Unadvise(aEventSinkHelper.m_dwCookie);
                        if(Count == 1)
                        {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Advises a new sink carrying only m_OnInvalidatedDelegate; it may run Init if no sinks
        /// exist yet.
        /// </summary>
        public void add_OnInvalidated(IBreCpXEvents_OnInvalidatedEventHandler NewDelegate)
        {
            lock(this)
            {
                if(m_ConnectionPoint == null)
                {
                    Init();
                }
                IBreCpXEvents_SinkHelper aEventSinkHelper = new IBreCpXEvents_SinkHelper();
                int tmp = 0;
                m_ConnectionPoint.Advise(aEventSinkHelper, out tmp);
                aEventSinkHelper.m_dwCookie = tmp;
                aEventSinkHelper.m_OnInvalidatedDelegate = NewDelegate;
                m_aEventSinkHelpers.Add(aEventSinkHelper);
            }
        }
        
        /// <summary>
        /// Removes one OnInvalidated subscription; a second, equal delegate added separately stays
        /// advised.
        /// </summary>
        public void remove_OnInvalidated(IBreCpXEvents_OnInvalidatedEventHandler OldDelegate)
        {
            lock(this)
            {
                int Count = m_aEventSinkHelpers.Count;
                for(int index = 0; index < Count; index++)
                {
                    IBreCpXEvents_SinkHelper aEventSinkHelper = 
                        ((IBreCpXEvents_SinkHelper)(m_aEventSinkHelpers[index]));
                    if((aEventSinkHelper.m_OnInvalidatedDelegate != null)
                        && aEventSinkHelper.m_OnInvalidatedDelegate.Equals(OldDelegate))
                    {
                        m_aEventSinkHelpers.RemoveAt(index);
                        m_ConnectionPoint.Unadvise(aEventSinkHelper.m_dwCookie);
                        if(Count == 1)
                        {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Advises a new sink carrying only m_OnValidatedDelegate.
        /// </summary>
        public void add_OnValidated(IBreCpXEvents_OnValidatedEventHandler NewDelegate)
        {
            lock(this)
            {
                if(m_ConnectionPoint == null)
                {
                    Init();
                }
                IBreCpXEvents_SinkHelper aEventSinkHelper = new IBreCpXEvents_SinkHelper();
                int tmp = 0;
                m_ConnectionPoint.Advise(aEventSinkHelper, out tmp);
                aEventSinkHelper.m_dwCookie = tmp;
                aEventSinkHelper.m_OnValidatedDelegate = NewDelegate;
                m_aEventSinkHelpers.Add(aEventSinkHelper);
            }
        }
        
        /// <summary>
        /// Matches on m_OnValidatedDelegate; a single match is removed per call.
        /// </summary>
        public void remove_OnValidated(IBreCpXEvents_OnValidatedEventHandler OldDelegate)
        {
            lock(this)
            {
                int Count = m_aEventSinkHelpers.Count;
                for(int index = 0; index < Count; index++)
                {
                    IBreCpXEvents_SinkHelper aEventSinkHelper = 
                        ((IBreCpXEvents_SinkHelper)(m_aEventSinkHelpers[index]));
                    if((aEventSinkHelper.m_OnValidatedDelegate != null)
                        && aEventSinkHelper.m_OnValidatedDelegate.Equals(OldDelegate))
                    {
                        m_aEventSinkHelpers.RemoveAt(index);
                        m_ConnectionPoint.Unadvise(aEventSinkHelper.m_dwCookie);
                        if(Count == 1)
                        {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Advises a new sink carrying only m_OnCaveatDelegate.
        /// </summary>
        public void add_OnCaveat(IBreCpXEvents_OnCaveatEventHandler NewDelegate)
        {
            lock(this)
            {
                if(m_ConnectionPoint == null)
                {
                    Init();
                }
                IBreCpXEvents_SinkHelper aEventSinkHelper = new IBreCpXEvents_SinkHelper();
                int tmp = 0;
                m_ConnectionPoint.Advise(aEventSinkHelper, out tmp);
                aEventSinkHelper.m_dwCookie = tmp;
                aEventSinkHelper.m_OnCaveatDelegate = NewDelegate;
                m_aEventSinkHelpers.Add(aEventSinkHelper);
            }
        }
        
        /// <summary>
        /// Removes the first matching OnCaveat sink and may release the connection point when it
        /// was the last entry.
        /// </summary>
        public void remove_OnCaveat(IBreCpXEvents_OnCaveatEventHandler OldDelegate)
        {
            lock(this)
            {
                int Count = m_aEventSinkHelpers.Count;
                for(int index = 0; index < Count; index++)
                {
                    IBreCpXEvents_SinkHelper aEventSinkHelper = 
                        ((IBreCpXEvents_SinkHelper)(m_aEventSinkHelpers[index]));
                    if((aEventSinkHelper.m_OnCaveatDelegate != null)
                        && aEventSinkHelper.m_OnCaveatDelegate.Equals(OldDelegate))
                    {
                        m_aEventSinkHelpers.RemoveAt(index);
                        m_ConnectionPoint.Unadvise(aEventSinkHelper.m_dwCookie);
                        if(Count == 1)
                        {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Advises a new sink carrying only m_OnWarningDelegate.
        /// </summary>
        public void add_OnWarning(IBreCpXEvents_OnWarningEventHandler NewDelegate)
        {
            lock(this)
            {
                if(m_ConnectionPoint == null)
                {
                    Init();
                }
                IBreCpXEvents_SinkHelper aEventSinkHelper = new IBreCpXEvents_SinkHelper();
                int tmp = 0;
                m_ConnectionPoint.Advise(aEventSinkHelper, out tmp);
                aEventSinkHelper.m_dwCookie = tmp;
                aEventSinkHelper.m_OnWarningDelegate = NewDelegate;
                m_aEventSinkHelpers.Add(aEventSinkHelper);
            }
        }
        
        /// <summary>
        /// Matches on m_OnWarningDelegate, with the same Count-before-removal rule for releasing
        /// the connection point.
        /// </summary>
        public void remove_OnWarning(IBreCpXEvents_OnWarningEventHandler OldDelegate)
        {
            lock(this)
            {
                int Count = m_aEventSinkHelpers.Count;
                for(int index = 0; index < Count; index++)
                {
                    IBreCpXEvents_SinkHelper aEventSinkHelper = 
                        ((IBreCpXEvents_SinkHelper)(m_aEventSinkHelpers[index]));
                    if((aEventSinkHelper.m_OnWarningDelegate != null)
                        && aEventSinkHelper.m_OnWarningDelegate.Equals(OldDelegate))
                    {
                        m_aEventSinkHelpers.RemoveAt(index);
                        m_ConnectionPoint.Unadvise(aEventSinkHelper.m_dwCookie);
                        if(Count == 1)
                        {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Advises a new sink carrying only m_OnErrorDelegate.
        /// </summary>
        public void add_OnError(IBreCpXEvents_OnErrorEventHandler NewDelegate)
        {
            lock(this)
            {
                if(m_ConnectionPoint == null)
                {
                    Init();
                }
                IBreCpXEvents_SinkHelper aEventSinkHelper = new IBreCpXEvents_SinkHelper();
                int tmp = 0;
                m_ConnectionPoint.Advise(aEventSinkHelper, out tmp);
                aEventSinkHelper.m_dwCookie = tmp;
                aEventSinkHelper.m_OnErrorDelegate = NewDelegate;
                m_aEventSinkHelpers.Add(aEventSinkHelper);
            }
        }
        
        /// <summary>
        /// Matches on m_OnErrorDelegate; this is the last of the ten remove_ methods, all built on
        /// the same loop.
        /// </summary>
        public void remove_OnError(IBreCpXEvents_OnErrorEventHandler OldDelegate)
        {
            lock(this)
            {
                int Count = m_aEventSinkHelpers.Count;
                for(int index = 0; index < Count; index++)
                {
                    IBreCpXEvents_SinkHelper aEventSinkHelper = 
                        ((IBreCpXEvents_SinkHelper)(m_aEventSinkHelpers[index]));
                    if((aEventSinkHelper.m_OnErrorDelegate != null)
                        && aEventSinkHelper.m_OnErrorDelegate.Equals(OldDelegate))
                    {
                        m_aEventSinkHelpers.RemoveAt(index);
                        m_ConnectionPoint.Unadvise(aEventSinkHelper.m_dwCookie);
                        if(Count == 1)
                        {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        #endregion
        
        #region Constructor
        /// <summary>
        /// Stores only the container; no connection point is looked up until the first add_. The
        /// cast throws InvalidCastException if the object does not support
        /// UCOMIConnectionPointContainer.
        /// </summary>
        public IBreCpXEvents_EventProvider(object container)
        {
            m_ConnectionPointContainer = ((System.Runtime.InteropServices.UCOMIConnectionPointContainer)(container));
        }
        #endregion
        
        #region IDisposable Members
        /// <summary>
        /// Calls GC.SuppressFinalize and nothing more here; sinks are unadvised only through the
        /// remove_ methods.
        /// </summary>
        public void Dispose()
        {
            System.GC.SuppressFinalize(this);
        }
        #endregion
    }

    /// <summary>
    /// ComImport class: new BreCpXClass() has the runtime create the COM object registered under
    /// this GuidAttribute, and the runtime routes calls on its extern members to that object.
    /// ComSourceInterfaces names IBreCpXEvents as the event source, and the TypeLibType flags mark
    /// the class as creatable and as a control.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FCanCreate | System.Runtime.InteropServices.TypeLibTypeFlags.FControl)]
    [System.Runtime.InteropServices.ComSourceInterfacesAttribute("BreCpX1.IBreCpXEvents\0\0")]
    [System.Runtime.InteropServices.GuidAttribute("BA15EDD4-6786-4B38-92C1-70404B44CBF4")]
    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
    public class BreCpXClass : IBreCpX, BreCpX, IBreCpXEvents_Event
    {   
        /// <summary>
        /// extern with InternalCall means there is no managed body and the runtime dispatches the
        /// call to the COM object. These DispIds repeat those on IBreCpX and must stay in step with
        /// them.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1)]
        public virtual extern int ErrorCount();
        
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        public virtual extern int WarningCount();
        
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(3)]
        public virtual extern int CaveatCount();

        /// <summary>
        /// Passes n in by value and copies the BSTR result into a managed string, as on IBreCpX.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(4)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        public virtual extern string ErrorString(
            [System.Runtime.InteropServices.In()] int n);
        
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(5)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        public virtual extern string WarningString(
            [System.Runtime.InteropServices.In()] int n);
        
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(6)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        public virtual extern string CaveatString(
            [System.Runtime.InteropServices.In()] int n);

        /// <summary>
        /// Failures in parameterless void calls like this one surface as exceptions, since
        /// PreserveSig is not set.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(7)]
        public virtual extern void showLicense();

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(8)]
        public virtual extern bool Authorize();
        
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(38)]
        public virtual extern void Click();
        
        /// <summary>
        /// The Font accessors again share DispId -512 and SpecialName, forming one property on the
        /// class.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName]
        [System.Runtime.InteropServices.DispIdAttribute(-512)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        [return: System.Runtime.InteropServices.ComAliasNameAttribute("stdole.IFontDisp")]
        public virtual extern stdole.IFontDisp get_Font();
        
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName]
        [System.Runtime.InteropServices.DispIdAttribute(-512)]
        public virtual extern void let_Font(
            [System.Runtime.InteropServices.In(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface), System.Runtime.InteropServices.ComAliasNameAttribute("stdole.IFontDisp")] stdole.IFontDisp Value);

        /// <summary>
        /// Passes the font by reference but marshals it inbound only, matching set_Font on IBreCpX.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName]
        [System.Runtime.InteropServices.DispIdAttribute(-512)]
        public virtual extern void set_Font(
            [System.Runtime.InteropServices.In(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface), System.Runtime.InteropServices.ComAliasNameAttribute("stdole.IFontDisp")] ref stdole.IFontDisp Value);

        /// <summary>
        /// These extern members keep IBreCpX's DispIds 47 to 53 so late-bound calls resolve the
        /// same way on the class and the interface.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(47)]
        public virtual extern int DrawTextBiDiModeFlagsReadingOnly();
        
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(48)]
        public virtual extern void InitiateAction();
        
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(49)]
        public virtual extern bool IsRightToLeft();
        
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(52)]
        public virtual extern bool UseRightToLeftReading();
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(53)]
        public virtual extern bool UseRightToLeftScrollBar();
        /// <summary>
        /// Returns the component's int as is.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(46)]
        public virtual extern int getDeveloperKey();
        /// <summary>
        /// Marshals the string inbound as a BSTR, as declared on IBreCpX.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(51)]
        public virtual extern void setDeveloperPassword(
            [System.Runtime.InteropServices.In(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string password);
    }
}
