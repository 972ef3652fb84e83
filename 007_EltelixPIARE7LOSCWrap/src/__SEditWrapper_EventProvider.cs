/*
 * Turns .NET event subscriptions into COM connection-point registrations on an event source given
 * to the constructor. Each add_ method takes the lock on this instance and, on first use, looks up
 * the connection point through Init. It then advises a new __SEditWrapper_SinkHelper that holds
 * just that handler and stores the sink in one list shared by all event kinds. Each remove_ method
 * unadvises the first sink whose matching delegate equals the handler. When that sink was the last
 * one of any kind, it releases the connection point so the next add_ looks it up again. All
 * thirteen event pairs follow this one pattern.
 */
namespace Eltelix.PIA.RE7.LO_SCWrap {
    using System.Collections;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.ComTypes;
    
    internal sealed class __SEditWrapper_EventProvider : __SEditWrapper_Event, System.IDisposable {
        
        /// <summary>
        /// Source object viewed as a connection-point container. It is set once by the constructor
        /// and read by Init each time the connection has to be looked up again.
        /// </summary>
        private IConnectionPointContainer m_ConnectionPointContainer;
        
        /// <summary>
        /// Sinks currently advised, for all event kinds together, so Count is the total across
        /// kinds. Null before the first add and again after the last sink is removed, which is why
        /// every remove_ method tests it for null first.
        /// </summary>
        private ArrayList m_aEventSinkHelpers;
        
        /// <summary>
        /// Connection point for the source's outgoing interface. Null means not connected, and each
        /// add_ method treats that as the signal to call Init.
        /// </summary>
        private IConnectionPoint m_ConnectionPoint;
        
        /// <summary>
        /// Looks up the connection point for one fixed interface ID and starts an empty sink list.
        /// It is reached only from add_ methods, under the lock, while m_ConnectionPoint is null.
        /// </summary>
        private void Init() {
            IConnectionPoint pCP = default(IConnectionPoint);
            System.Guid g = default(System.Guid);
            unchecked {
                // Interface ID of the outgoing interface to connect to, built from its 16 raw
                // bytes.
                g = new System.Guid(new byte[] { 192, 5, 3, 114, 146, 49, 159, 66, 164, 181, 68, 71, 222, 58, 143, 167 });
            }
            // With the platform's ComTypes signature, a failing HRESULT surfaces as an exception.
            // In that case both m_ConnectionPoint and the list stay as they were, so a later add_
            // tries again.
            m_ConnectionPointContainer.FindConnectionPoint(ref g, out pCP);
            m_ConnectionPoint = ((IConnectionPoint)(pCP));
            m_aEventSinkHelpers = new System.Collections.ArrayList();
        }
        
        /// <summary>
        /// Subscribes a ButtonClick handler by advising a separate sink that holds only this
        /// delegate. Any other event delivered to that sink finds a null delegate field and is
        /// ignored.
        /// </summary>
        public void add_ButtonClick(__SEditWrapper_ButtonClickEventHandler handler) {
            // The monitor on this instance serializes every add_ and remove_ method, so the shared
            // list, the connection point and the lazy Init are changed by one thread at a time.
            // The finally block releases the lock even when Init or Advise throws.
            System.Threading.Monitor.Enter(this);
            try {
                // Lazy connect: this runs on first use, and again after the last sink was removed
                // and the connection point released.
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                // One sink per subscription, even when the same handler is added twice; each gets
                // its own cookie and its own list entry.
                __SEditWrapper_SinkHelper wrapper = new __SEditWrapper_SinkHelper();
                int cookie = 0;
                // Advise registers the sink with the source and returns the cookie that Unadvise
                // needs later. If it throws, the sink never reaches the list.
                m_ConnectionPoint.Advise(wrapper, out cookie);
                // The cookie is kept on the sink itself, so the remove_ method can unadvise
                // exactly this registration.
                wrapper.m_dwCookie = cookie;
                wrapper.m_ButtonClickDelegate = handler;
                // Added last, so the list holds only sinks whose Advise succeeded.
                m_aEventSinkHelpers.Add(wrapper);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Unsubscribes one ButtonClick handler. It scans the shared list in order and removes only
        /// the first sink whose ButtonClick delegate equals the handler, so a handler added twice
        /// needs two removes. Sinks for other events are skipped because their ButtonClick field is
        /// null. A handler that was never added, or a call while the list is null, does nothing.
        /// </summary>
        public void remove_ButtonClick(__SEditWrapper_ButtonClickEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_aEventSinkHelpers != null)) {
                    // Count before removal. After a match it is compared with 1 to tell whether
                    // the matched sink was the only one left.
                    int len = m_aEventSinkHelpers.Count;
                    int i = 0;
                    if ((0 < len)) {
                        do {
                            __SEditWrapper_SinkHelper wrapper = ((__SEditWrapper_SinkHelper)(m_aEventSinkHelpers[i]));
                            // Delegate equality compares target and method, so an equal delegate
                            // created later still matches the one that was subscribed.
                            if ((((wrapper.m_ButtonClickDelegate != null) 
                                        && wrapper.m_ButtonClickDelegate.Equals(handler)) 
                                        == true)) {
                                // Taken out of the list before Unadvise, so if Unadvise throws,
                                // the sink is already gone from the list.
                                m_aEventSinkHelpers.RemoveAt(i);
                                m_ConnectionPoint.Unadvise(wrapper.m_dwCookie);
                                // Example: with one ButtonClick sink and one Change sink, len is
                                // 2, so removing the ButtonClick sink breaks here and keeps the
                                // connection for Change. With len 1 the list is now empty, and the
                                // code below disconnects.
                                if ((len > 1)) {
                                    break;
                                }
                                // Drops the runtime wrapper's reference to the connection point.
                                // Setting the field to null next makes the following add_ call
                                // Init again.
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                // Null rather than empty, the same state as before the first add;
                                // Init creates a new list next time.
                                m_aEventSinkHelpers = null;
                                break;
                            }
                            i = (i + 1);
                        }
                        while ((i < len));
                    }
                }
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Same steps as add_ButtonClick. The new sink carries only the Change delegate, which
        /// takes no arguments.
        /// </summary>
        public void add_Change(__SEditWrapper_ChangeEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                __SEditWrapper_SinkHelper wrapper = new __SEditWrapper_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise(wrapper, out cookie);
                wrapper.m_dwCookie = cookie;
                // Only this field is set on the sink. Its Change method calls it, and the sink's
                // other event methods find their own fields null and return.
                wrapper.m_ChangeDelegate = handler;
                m_aEventSinkHelpers.Add(wrapper);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Mirror of remove_ButtonClick, keyed on the Change delegate. Sinks of all kinds share one
        /// list, so a Change sink can sit after sinks for other events and is found by the linear
        /// scan.
        /// </summary>
        public void remove_Change(__SEditWrapper_ChangeEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_aEventSinkHelpers != null)) {
                    int len = m_aEventSinkHelpers.Count;
                    int i = 0;
                    if ((0 < len)) {
                        do {
                            __SEditWrapper_SinkHelper wrapper = ((__SEditWrapper_SinkHelper)(m_aEventSinkHelpers[i]));
                            if ((((wrapper.m_ChangeDelegate != null) 
                                        && wrapper.m_ChangeDelegate.Equals(handler)) 
                                        == true)) {
                                m_aEventSinkHelpers.RemoveAt(i);
                                m_ConnectionPoint.Unadvise(wrapper.m_dwCookie);
                                // len counts sinks of every kind, so the connection stays open
                                // while any subscription to any event remains.
                                if ((len > 1)) {
                                    break;
                                }
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                                break;
                            }
                            i = (i + 1);
                        }
                        while ((i < len));
                    }
                }
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Subscribes a KeyDown handler with the same lock, lazy connect and advise steps as the
        /// other add_ methods.
        /// </summary>
        public void add_KeyDown(__SEditWrapper_KeyDownEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                __SEditWrapper_SinkHelper wrapper = new __SEditWrapper_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise(wrapper, out cookie);
                wrapper.m_dwCookie = cookie;
                // The stored delegate takes key code and shift by reference; the sink passes its
                // ref arguments straight through to it.
                wrapper.m_KeyDownDelegate = handler;
                m_aEventSinkHelpers.Add(wrapper);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Removes the first sink holding an equal KeyDown delegate and disconnects when that sink
        /// was the only one left.
        /// </summary>
        public void remove_KeyDown(__SEditWrapper_KeyDownEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_aEventSinkHelpers != null)) {
                    int len = m_aEventSinkHelpers.Count;
                    int i = 0;
                    if ((0 < len)) {
                        do {
                            __SEditWrapper_SinkHelper wrapper = ((__SEditWrapper_SinkHelper)(m_aEventSinkHelpers[i]));
                            // A null handler never matches: the stored delegate must be non-null,
                            // and its Equals returns false for null.
                            if ((((wrapper.m_KeyDownDelegate != null) 
                                        && wrapper.m_KeyDownDelegate.Equals(handler)) 
                                        == true)) {
                                m_aEventSinkHelpers.RemoveAt(i);
                                m_ConnectionPoint.Unadvise(wrapper.m_dwCookie);
                                if ((len > 1)) {
                                    break;
                                }
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                                break;
                            }
                            i = (i + 1);
                        }
                        while ((i < len));
                    }
                }
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Adding the same KeyPress handler twice advises two sinks, so two sinks forward to it
        /// until both are removed.
        /// </summary>
        public void add_KeyPress(__SEditWrapper_KeyPressEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                __SEditWrapper_SinkHelper wrapper = new __SEditWrapper_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise(wrapper, out cookie);
                wrapper.m_dwCookie = cookie;
                wrapper.m_KeyPressDelegate = handler;
                m_aEventSinkHelpers.Add(wrapper);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Stops after the first match, so each call drops at most one sink.
        /// </summary>
        public void remove_KeyPress(__SEditWrapper_KeyPressEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_aEventSinkHelpers != null)) {
                    int len = m_aEventSinkHelpers.Count;
                    int i = 0;
                    if ((0 < len)) {
                        do {
                            __SEditWrapper_SinkHelper wrapper = ((__SEditWrapper_SinkHelper)(m_aEventSinkHelpers[i]));
                            if ((((wrapper.m_KeyPressDelegate != null) 
                                        && wrapper.m_KeyPressDelegate.Equals(handler)) 
                                        == true)) {
                                m_aEventSinkHelpers.RemoveAt(i);
                                m_ConnectionPoint.Unadvise(wrapper.m_dwCookie);
                                if ((len > 1)) {
                                    // Leaving the loop right after RemoveAt means the shifted
                                    // entries are never read with the old length.
                                    break;
                                }
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                                break;
                            }
                            i = (i + 1);
                        }
                        while ((i < len));
                    }
                }
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Subscribes a KeyUp handler; only the sink's KeyUp field is set, alongside its cookie.
        /// </summary>
        public void add_KeyUp(__SEditWrapper_KeyUpEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                __SEditWrapper_SinkHelper wrapper = new __SEditWrapper_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise(wrapper, out cookie);
                wrapper.m_dwCookie = cookie;
                wrapper.m_KeyUpDelegate = handler;
                m_aEventSinkHelpers.Add(wrapper);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Removes one KeyUp subscription. When the list is null because everything was already
        /// removed, the call returns without touching the connection point.
        /// </summary>
        public void remove_KeyUp(__SEditWrapper_KeyUpEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_aEventSinkHelpers != null)) {
                    int len = m_aEventSinkHelpers.Count;
                    int i = 0;
                    if ((0 < len)) {
                        do {
                            __SEditWrapper_SinkHelper wrapper = ((__SEditWrapper_SinkHelper)(m_aEventSinkHelpers[i]));
                            if ((((wrapper.m_KeyUpDelegate != null) 
                                        && wrapper.m_KeyUpDelegate.Equals(handler)) 
                                        == true)) {
                                m_aEventSinkHelpers.RemoveAt(i);
                                // Unadvise uses the cookie saved by add_KeyUp for this particular
                                // sink, leaving other registrations at the connection point in
                                // place.
                                m_ConnectionPoint.Unadvise(wrapper.m_dwCookie);
                                if ((len > 1)) {
                                    break;
                                }
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                                break;
                            }
                            i = (i + 1);
                        }
                        while ((i < len));
                    }
                }
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Subscribes an InitCalculatorProps handler, whose delegate receives the value string by
        /// reference through the sink.
        /// </summary>
        public void add_InitCalculatorProps(__SEditWrapper_InitCalculatorPropsEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                __SEditWrapper_SinkHelper wrapper = new __SEditWrapper_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise(wrapper, out cookie);
                wrapper.m_dwCookie = cookie;
                // The sink's InitCalculatorProps method forwards to this field; while it is null,
                // that event is ignored by this sink.
                wrapper.m_InitCalculatorPropsDelegate = handler;
                m_aEventSinkHelpers.Add(wrapper);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Removes the first InitCalculatorProps sink matching the handler. A handler equal to one
        /// stored for another event does not match here, because only this field is compared.
        /// </summary>
        public void remove_InitCalculatorProps(__SEditWrapper_InitCalculatorPropsEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_aEventSinkHelpers != null)) {
                    int len = m_aEventSinkHelpers.Count;
                    int i = 0;
                    if ((0 < len)) {
                        do {
                            __SEditWrapper_SinkHelper wrapper = ((__SEditWrapper_SinkHelper)(m_aEventSinkHelpers[i]));
                            if ((((wrapper.m_InitCalculatorPropsDelegate != null) 
                                        && wrapper.m_InitCalculatorPropsDelegate.Equals(handler)) 
                                        == true)) {
                                m_aEventSinkHelpers.RemoveAt(i);
                                m_ConnectionPoint.Unadvise(wrapper.m_dwCookie);
                                if ((len > 1)) {
                                    break;
                                }
                                // Reached only when the removed sink was the last one. After this,
                                // both fields are null until an add_ runs Init again.
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                                break;
                            }
                            i = (i + 1);
                        }
                        while ((i < len));
                    }
                }
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Subscribes a CalculatorCloseUp handler, which the sink calls with an accepted flag and a
        /// value string.
        /// </summary>
        public void add_CalculatorCloseUp(__SEditWrapper_CalculatorCloseUpEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                __SEditWrapper_SinkHelper wrapper = new __SEditWrapper_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise(wrapper, out cookie);
                wrapper.m_dwCookie = cookie;
                wrapper.m_CalculatorCloseUpDelegate = handler;
                m_aEventSinkHelpers.Add(wrapper);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Removes one CalculatorCloseUp subscription by delegate equality and disconnects when the
        /// list becomes empty.
        /// </summary>
        public void remove_CalculatorCloseUp(__SEditWrapper_CalculatorCloseUpEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_aEventSinkHelpers != null)) {
                    int len = m_aEventSinkHelpers.Count;
                    int i = 0;
                    if ((0 < len)) {
                        do {
                            __SEditWrapper_SinkHelper wrapper = ((__SEditWrapper_SinkHelper)(m_aEventSinkHelpers[i]));
                            if ((((wrapper.m_CalculatorCloseUpDelegate != null) 
                                        && wrapper.m_CalculatorCloseUpDelegate.Equals(handler)) 
                                        == true)) {
                                m_aEventSinkHelpers.RemoveAt(i);
                                m_ConnectionPoint.Unadvise(wrapper.m_dwCookie);
                                if ((len > 1)) {
                                    break;
                                }
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                                break;
                            }
                            i = (i + 1);
                        }
                        while ((i < len));
                    }
                }
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Subscribes an InitCalendarProps handler; the sink passes the flag and the year, month
        /// and day to it by reference.
        /// </summary>
        public void add_InitCalendarProps(__SEditWrapper_InitCalendarPropsEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                __SEditWrapper_SinkHelper wrapper = new __SEditWrapper_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise(wrapper, out cookie);
                wrapper.m_dwCookie = cookie;
                wrapper.m_InitCalendarPropsDelegate = handler;
                m_aEventSinkHelpers.Add(wrapper);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Removes one InitCalendarProps subscription, using the same scan, unadvise and last-sink
        /// release as the other remove_ methods.
        /// </summary>
        public void remove_InitCalendarProps(__SEditWrapper_InitCalendarPropsEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_aEventSinkHelpers != null)) {
                    int len = m_aEventSinkHelpers.Count;
                    int i = 0;
                    if ((0 < len)) {
                        do {
                            __SEditWrapper_SinkHelper wrapper = ((__SEditWrapper_SinkHelper)(m_aEventSinkHelpers[i]));
                            if ((((wrapper.m_InitCalendarPropsDelegate != null) 
                                        && wrapper.m_InitCalendarPropsDelegate.Equals(handler)) 
                                        == true)) {
                                m_aEventSinkHelpers.RemoveAt(i);
                                m_ConnectionPoint.Unadvise(wrapper.m_dwCookie);
                                if ((len > 1)) {
                                    break;
                                }
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                                break;
                            }
                            i = (i + 1);
                        }
                        while ((i < len));
                    }
                }
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Subscribes a CalendarCloseUp handler, called by the sink with an accepted flag and year,
        /// month and day by value.
        /// </summary>
        public void add_CalendarCloseUp(__SEditWrapper_CalendarCloseUpEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                __SEditWrapper_SinkHelper wrapper = new __SEditWrapper_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise(wrapper, out cookie);
                wrapper.m_dwCookie = cookie;
                wrapper.m_CalendarCloseUpDelegate = handler;
                m_aEventSinkHelpers.Add(wrapper);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Removes one CalendarCloseUp subscription. Other subscriptions of any kind keep the
        /// connection open.
        /// </summary>
        public void remove_CalendarCloseUp(__SEditWrapper_CalendarCloseUpEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_aEventSinkHelpers != null)) {
                    int len = m_aEventSinkHelpers.Count;
                    int i = 0;
                    if ((0 < len)) {
                        do {
                            __SEditWrapper_SinkHelper wrapper = ((__SEditWrapper_SinkHelper)(m_aEventSinkHelpers[i]));
                            if ((((wrapper.m_CalendarCloseUpDelegate != null) 
                                        && wrapper.m_CalendarCloseUpDelegate.Equals(handler)) 
                                        == true)) {
                                m_aEventSinkHelpers.RemoveAt(i);
                                m_ConnectionPoint.Unadvise(wrapper.m_dwCookie);
                                if ((len > 1)) {
                                    break;
                                }
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                                break;
                            }
                            i = (i + 1);
                        }
                        while ((i < len));
                    }
                }
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Subscribes a ButtonMouseDown handler, which the sink calls with a button index and ref
        /// button, shift and coordinates.
        /// </summary>
        public void add_ButtonMouseDown(__SEditWrapper_ButtonMouseDownEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                __SEditWrapper_SinkHelper wrapper = new __SEditWrapper_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise(wrapper, out cookie);
                wrapper.m_dwCookie = cookie;
                wrapper.m_ButtonMouseDownDelegate = handler;
                m_aEventSinkHelpers.Add(wrapper);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Removes one ButtonMouseDown subscription. ButtonMouseUp sinks do not match, because they
        /// hold their delegate in a different field.
        /// </summary>
        public void remove_ButtonMouseDown(__SEditWrapper_ButtonMouseDownEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_aEventSinkHelpers != null)) {
                    int len = m_aEventSinkHelpers.Count;
                    int i = 0;
                    if ((0 < len)) {
                        do {
                            __SEditWrapper_SinkHelper wrapper = ((__SEditWrapper_SinkHelper)(m_aEventSinkHelpers[i]));
                            if ((((wrapper.m_ButtonMouseDownDelegate != null) 
                                        && wrapper.m_ButtonMouseDownDelegate.Equals(handler)) 
                                        == true)) {
                                m_aEventSinkHelpers.RemoveAt(i);
                                m_ConnectionPoint.Unadvise(wrapper.m_dwCookie);
                                if ((len > 1)) {
                                    break;
                                }
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                                break;
                            }
                            i = (i + 1);
                        }
                        while ((i < len));
                    }
                }
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Subscribes a ButtonMouseUp handler in its own sink, independent of any ButtonMouseDown
        /// sink for the same control.
        /// </summary>
        public void add_ButtonMouseUp(__SEditWrapper_ButtonMouseUpEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                __SEditWrapper_SinkHelper wrapper = new __SEditWrapper_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise(wrapper, out cookie);
                wrapper.m_dwCookie = cookie;
                wrapper.m_ButtonMouseUpDelegate = handler;
                m_aEventSinkHelpers.Add(wrapper);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Removes one ButtonMouseUp subscription and disconnects only if it was the last sink of
        /// any kind.
        /// </summary>
        public void remove_ButtonMouseUp(__SEditWrapper_ButtonMouseUpEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_aEventSinkHelpers != null)) {
                    int len = m_aEventSinkHelpers.Count;
                    int i = 0;
                    if ((0 < len)) {
                        do {
                            __SEditWrapper_SinkHelper wrapper = ((__SEditWrapper_SinkHelper)(m_aEventSinkHelpers[i]));
                            if ((((wrapper.m_ButtonMouseUpDelegate != null) 
                                        && wrapper.m_ButtonMouseUpDelegate.Equals(handler)) 
                                        == true)) {
                                m_aEventSinkHelpers.RemoveAt(i);
                                m_ConnectionPoint.Unadvise(wrapper.m_dwCookie);
                                if ((len > 1)) {
                                    break;
                                }
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                                break;
                            }
                            i = (i + 1);
                        }
                        while ((i < len));
                    }
                }
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Subscribes a ctlLostFocus handler, a delegate with no arguments.
        /// </summary>
        public void add_ctlLostFocus(__SEditWrapper_ctlLostFocusEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                __SEditWrapper_SinkHelper wrapper = new __SEditWrapper_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise(wrapper, out cookie);
                wrapper.m_dwCookie = cookie;
                wrapper.m_ctlLostFocusDelegate = handler;
                m_aEventSinkHelpers.Add(wrapper);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Removes one ctlLostFocus subscription using the same first-match scan.
        /// </summary>
        public void remove_ctlLostFocus(__SEditWrapper_ctlLostFocusEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_aEventSinkHelpers != null)) {
                    int len = m_aEventSinkHelpers.Count;
                    int i = 0;
                    if ((0 < len)) {
                        do {
                            __SEditWrapper_SinkHelper wrapper = ((__SEditWrapper_SinkHelper)(m_aEventSinkHelpers[i]));
                            if ((((wrapper.m_ctlLostFocusDelegate != null) 
                                        && wrapper.m_ctlLostFocusDelegate.Equals(handler)) 
                                        == true)) {
                                m_aEventSinkHelpers.RemoveAt(i);
                                m_ConnectionPoint.Unadvise(wrapper.m_dwCookie);
                                if ((len > 1)) {
                                    break;
                                }
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                                break;
                            }
                            i = (i + 1);
                        }
                        while ((i < len));
                    }
                }
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Subscribes a ctlGotFocus handler. If Init or Advise throws, the lock is still released
        /// and no sink is recorded.
        /// </summary>
        public void add_ctlGotFocus(__SEditWrapper_ctlGotFocusEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                __SEditWrapper_SinkHelper wrapper = new __SEditWrapper_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise(wrapper, out cookie);
                wrapper.m_dwCookie = cookie;
                wrapper.m_ctlGotFocusDelegate = handler;
                m_aEventSinkHelpers.Add(wrapper);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Removes one ctlGotFocus subscription; len greater than 1 keeps the connection for the
        /// remaining sinks.
        /// </summary>
        public void remove_ctlGotFocus(__SEditWrapper_ctlGotFocusEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_aEventSinkHelpers != null)) {
                    int len = m_aEventSinkHelpers.Count;
                    int i = 0;
                    if ((0 < len)) {
                        do {
                            __SEditWrapper_SinkHelper wrapper = ((__SEditWrapper_SinkHelper)(m_aEventSinkHelpers[i]));
                            if ((((wrapper.m_ctlGotFocusDelegate != null) 
                                        && wrapper.m_ctlGotFocusDelegate.Equals(handler)) 
                                        == true)) {
                                m_aEventSinkHelpers.RemoveAt(i);
                                m_ConnectionPoint.Unadvise(wrapper.m_dwCookie);
                                if ((len > 1)) {
                                    break;
                                }
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                                break;
                            }
                            i = (i + 1);
                        }
                        while ((i < len));
                    }
                }
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Stores the event source only; no connection is made until the first add_ call. The cast
        /// throws InvalidCastException if the source is not an IConnectionPointContainer.
        /// </summary>
        public __SEditWrapper_EventProvider(object eventSource) {
            m_ConnectionPointContainer = ((IConnectionPointContainer)(eventSource));
        }
        
        /// <summary>
        /// Only suppresses finalization. Advised sinks and the connection point stay as they are
        /// until each handler is removed through its remove_ method.
        /// </summary>
        public void Dispose() {
            System.GC.SuppressFinalize(this);
        }
    }
}
