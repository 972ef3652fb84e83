/*
 * Bridges COM connection-point events from a grid object to .NET event handlers, using one sink
 * object per handler. The constructor only stores the connection point container. The first
 * handler added for any event calls Init, which asks the container for a single connection point
 * by interface id and creates the sink list. Every add accessor then creates a new
 * __GridWrapper_SinkHelper, advises it on that shared connection point, records the returned
 * cookie and the handler on the sink, and appends the sink to the shared list. Every remove
 * accessor finds the first sink holding an equal handler for its own event and unadvises it by
 * cookie; when that sink was the last one, it releases the connection point and drops the list, so
 * a later add starts over through Init.
 */
namespace Eltelix.PIA.RE7.LO_SCWrap
{
    internal sealed partial class __GridWrapper_EventProvider : __GridWrapper_Event, System.IDisposable
    {
        /// <summary>
        /// Set once by the constructor and kept for the life of the object. Init queries it again
        /// each time the connection point has been released and a new handler is added, so it must
        /// stay usable after a teardown.
        /// </summary>
        System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;

        /// <summary>
        /// Holds one sink per added handler across all events of this class, in the order they were
        /// added. It is null before the first add and again after the last sink is removed, and
        /// Init recreates it empty. The remove accessors use its Count to decide whether to release
        /// the connection point.
        /// </summary>
        System.Collections.ArrayList m_aEventSinkHelpers;

        /// <summary>
        /// The single connection point shared by every event; null means it has not been set up yet
        /// or was torn down. The add accessors test it to decide whether Init must run, and the
        /// remove accessors release it through Marshal.ReleaseComObject once no sinks remain.
        /// </summary>
        System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;

        /// <summary>
        /// Called only from add accessors, inside the lock, when m_ConnectionPoint is null.
        /// FindConnectionPoint reports failure by throwing, so if it fails m_ConnectionPoint stays
        /// null and the list is not replaced, and the next add simply tries again.
        /// </summary>
        void Init()
        {
            System.Runtime.InteropServices.ComTypes.IConnectionPoint pConnectionPoint = null;
            // Interface id handed to FindConnectionPoint to pick which of the container's
            // connection points to use. It is rebuilt from the same 16 bytes on every Init call,
            // so the same connection point is requested after each teardown.
            System.Guid sinkId = new System.Guid(new byte[] { 182, 118, 78, 39, 56, 137, 137, 69, 128, 45, 223, 70, 82, 162, 189, 33 });
            m_ConnectionPointContainer.FindConnectionPoint(ref sinkId, out pConnectionPoint);
            m_ConnectionPoint = (System.Runtime.InteropServices.ComTypes.IConnectionPoint)pConnectionPoint;
            // Created only after the connection point is set, so the two fields stay in step: both
            // are non-null after Init, and the teardown in the remove accessors nulls both
            // together.
            m_aEventSinkHelpers = new System.Collections.ArrayList();
        }

        /// <summary>
        /// Each add creates its own sink and cookie even for a handler that was already added, so
        /// adding the same handler twice advises twice and needs two removes. The same add/remove
        /// pair is repeated for every event below; only the sink field that is set and compared
        /// differs.
        /// </summary>
        public event __GridWrapper_AfterDeletionEventHandler AfterDeletion
        {
            add
            {
                // lock(this) serializes this accessor with every other add and remove on the same
                // instance, because they all read and replace the same connection point, list and
                // sink cookies.
                lock (this)
                {
                    // Lazy setup: no COM connection point is looked up until the first handler of
                    // any event arrives, and the lookup runs again after a teardown has left this
                    // field null.
                    if (null == m_ConnectionPoint)
                        Init();

                    // A fresh sink per handler, so each handler gets its own cookie and can be
                    // unadvised without disturbing the others.
                    __GridWrapper_SinkHelper oSink = new __GridWrapper_SinkHelper();

                    int dwCookie = 0;
                    // Advise hands the sink to the COM source and returns the cookie that
                    // identifies this connection. If Advise throws, the sink never reaches the
                    // list and the exception propagates to the caller of +=, while the connection
                    // point stays set up.
                    m_ConnectionPoint.Advise(oSink, out dwCookie);
                    oSink.m_dwCookie = dwCookie;
                    // This is the only delegate field this class sets on the new sink; the remove
                    // accessor relies on this field to find the sink again.
                    oSink.m_AfterDeletionDelegate = value;

                    // Appending only after a successful Advise means the list holds only advised
                    // sinks. List order decides which of two equal handlers the remove loop finds
                    // first.
                    m_aEventSinkHelpers.Add(oSink);
                }
            }

            remove
            {
                lock (this)
                {
                    // The list is null when nothing was ever added or after the last sink was
                    // removed; removing a handler then does nothing and throws nothing.
                    if (null != m_aEventSinkHelpers)
                    {
                        int cnt, index;

                        // cnt is the count before any removal. The loop breaks right after a
                        // RemoveAt, so this stale count never indexes past the shrunken list.
                        cnt = m_aEventSinkHelpers.Count;
                        for (index = 0; index < cnt; index++)
                        {
                            __GridWrapper_SinkHelper oSink = (__GridWrapper_SinkHelper)m_aEventSinkHelpers[index];
                            // A sink matches only if its AfterDeletion field is non-null and
                            // Equals the handler being removed. Delegate.Equals compares target
                            // and method, so a new delegate made from the same instance method
                            // still matches. A handler that is not found leaves everything
                            // unchanged.
                            if ((null != oSink.m_AfterDeletionDelegate) && (oSink.m_AfterDeletionDelegate.Equals(value)))
                            {
                                // The sink leaves the list before Unadvise runs. The cookie stored
                                // on it at add time tells the connection point which connection to
                                // drop.
                                m_aEventSinkHelpers.RemoveAt(index);
                                m_ConnectionPoint.Unadvise(oSink.m_dwCookie);

                                // Tested against the count taken before RemoveAt, so cnt of 1
                                // means the removed sink was the last one for any event. Example:
                                // add Click, then KeyDown, giving cnt 2. Removing Click leaves one
                                // sink and keeps the connection. Removing KeyDown then sees cnt 1
                                // and tears down.
                                if (1 >= cnt)
                                {
                                    // Releases this wrapper's reference to the connection point.
                                    // Both fields are then nulled, so the next add goes through
                                    // Init and queries the container again.
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                }

                                // Stops at the first match, so one remove unadvises exactly one
                                // sink even when the same handler was added several times.
                                break;
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Same add/remove pattern as AfterDeletion. The sink's AfterSort field is the one set here
        /// and compared on removal.
        /// </summary>
        public event __GridWrapper_AfterSortEventHandler AfterSort
        {
            add
            {
                lock (this)
                {
                    if (null == m_ConnectionPoint)
                        Init();

                    __GridWrapper_SinkHelper oSink = new __GridWrapper_SinkHelper();

                    int dwCookie = 0;
                    m_ConnectionPoint.Advise(oSink, out dwCookie);
                    oSink.m_dwCookie = dwCookie;
                    // The delegate is stored after Advise, once the cookie is known. The sink
                    // keeps both together so that removal can unadvise the right connection.
                    oSink.m_AfterSortDelegate = value;

                    m_aEventSinkHelpers.Add(oSink);
                }
            }

            remove
            {
                lock (this)
                {
                    if (null != m_aEventSinkHelpers)
                    {
                        int cnt, index;

                        cnt = m_aEventSinkHelpers.Count;
                        for (index = 0; index < cnt; index++)
                        {
                            __GridWrapper_SinkHelper oSink = (__GridWrapper_SinkHelper)m_aEventSinkHelpers[index];
                            if ((null != oSink.m_AfterSortDelegate) && (oSink.m_AfterSortDelegate.Equals(value)))
                            {
                                m_aEventSinkHelpers.RemoveAt(index);
                                m_ConnectionPoint.Unadvise(oSink.m_dwCookie);

                                // Example: with three sinks in the list, removing an AfterSort
                                // handler reads cnt 3, removes one sink and keeps the connection
                                // point. Only a removal that reads cnt 1 releases it.
                                if (1 >= cnt)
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
            }
        }

        /// <summary>
        /// BeforeSort handlers share the sink list and connection point with every other event, so
        /// a handler added here also keeps the connection in place for the rest.
        /// </summary>
        public event __GridWrapper_BeforeSortEventHandler BeforeSort
        {
            add
            {
                lock (this)
                {
                    if (null == m_ConnectionPoint)
                        Init();

                    __GridWrapper_SinkHelper oSink = new __GridWrapper_SinkHelper();

                    int dwCookie = 0;
                    m_ConnectionPoint.Advise(oSink, out dwCookie);
                    oSink.m_dwCookie = dwCookie;
                    oSink.m_BeforeSortDelegate = value;

                    m_aEventSinkHelpers.Add(oSink);
                }
            }

            remove
            {
                lock (this)
                {
                    // If the list is null, either no BeforeSort handler was ever added or every
                    // sink was already removed, and the call returns quietly.
                    if (null != m_aEventSinkHelpers)
                    {
                        int cnt, index;

                        cnt = m_aEventSinkHelpers.Count;
                        for (index = 0; index < cnt; index++)
                        {
                            __GridWrapper_SinkHelper oSink = (__GridWrapper_SinkHelper)m_aEventSinkHelpers[index];
                            // Removal for BeforeSort scans every sink in the shared list, not only
                            // those made by this event's add, and checks each sink's BeforeSort
                            // field.
                            if ((null != oSink.m_BeforeSortDelegate) && (oSink.m_BeforeSortDelegate.Equals(value)))
                            {
                                m_aEventSinkHelpers.RemoveAt(index);
                                m_ConnectionPoint.Unadvise(oSink.m_dwCookie);

                                if (1 >= cnt)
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
            }
        }

        /// <summary>
        /// Each += on CellClick costs one Advise call on the COM side and one list entry; each
        /// matching -= costs one Unadvise.
        /// </summary>
        public event __GridWrapper_CellClickEventHandler CellClick
        {
            add
            {
                lock (this)
                {
                    // After a teardown both fields are null, so this check sends the next
                    // CellClick add back through Init, which finds the connection point again and
                    // starts an empty list.
                    if (null == m_ConnectionPoint)
                        Init();

                    __GridWrapper_SinkHelper oSink = new __GridWrapper_SinkHelper();

                    int dwCookie = 0;
                    m_ConnectionPoint.Advise(oSink, out dwCookie);
                    oSink.m_dwCookie = dwCookie;
                    oSink.m_CellClickDelegate = value;

                    m_aEventSinkHelpers.Add(oSink);
                }
            }

            remove
            {
                lock (this)
                {
                    if (null != m_aEventSinkHelpers)
                    {
                        int cnt, index;

                        cnt = m_aEventSinkHelpers.Count;
                        for (index = 0; index < cnt; index++)
                        {
                            __GridWrapper_SinkHelper oSink = (__GridWrapper_SinkHelper)m_aEventSinkHelpers[index];
                            if ((null != oSink.m_CellClickDelegate) && (oSink.m_CellClickDelegate.Equals(value)))
                            {
                                m_aEventSinkHelpers.RemoveAt(index);
                                m_ConnectionPoint.Unadvise(oSink.m_dwCookie);

                                // cnt counts sinks for all events, not just CellClick, so the
                                // connection stays up while any other event still has a handler.
                                if (1 >= cnt)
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
            }
        }

        /// <summary>
        /// Follows the shared pattern; the CellGotFocus field of each new sink carries the handler.
        /// </summary>
        public event __GridWrapper_CellGotFocusEventHandler CellGotFocus
        {
            add
            {
                lock (this)
                {
                    if (null == m_ConnectionPoint)
                        Init();

                    __GridWrapper_SinkHelper oSink = new __GridWrapper_SinkHelper();

                    int dwCookie = 0;
                    m_ConnectionPoint.Advise(oSink, out dwCookie);
                    oSink.m_dwCookie = dwCookie;
                    // The handler is attached to the sink only after Advise has succeeded and the
                    // cookie is recorded.
                    oSink.m_CellGotFocusDelegate = value;

                    m_aEventSinkHelpers.Add(oSink);
                }
            }

            remove
            {
                lock (this)
                {
                    if (null != m_aEventSinkHelpers)
                    {
                        int cnt, index;

                        cnt = m_aEventSinkHelpers.Count;
                        for (index = 0; index < cnt; index++)
                        {
                            __GridWrapper_SinkHelper oSink = (__GridWrapper_SinkHelper)m_aEventSinkHelpers[index];
                            if ((null != oSink.m_CellGotFocusDelegate) && (oSink.m_CellGotFocusDelegate.Equals(value)))
                            {
                                m_aEventSinkHelpers.RemoveAt(index);
                                // If Unadvise throws, the sink is already out of the list. The
                                // exception then leaves the accessor and skips the teardown check
                                // below.
                                m_ConnectionPoint.Unadvise(oSink.m_dwCookie);

                                if (1 >= cnt)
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
            }
        }

        /// <summary>
        /// Follows the shared pattern with the sink's CellLostFocus field.
        /// </summary>
        public event __GridWrapper_CellLostFocusEventHandler CellLostFocus
        {
            add
            {
                lock (this)
                {
                    // Init runs inside the lock, so two threads adding first handlers at the same
                    // moment cannot each create a connection point and list.
                    if (null == m_ConnectionPoint)
                        Init();

                    __GridWrapper_SinkHelper oSink = new __GridWrapper_SinkHelper();

                    int dwCookie = 0;
                    m_ConnectionPoint.Advise(oSink, out dwCookie);
                    oSink.m_dwCookie = dwCookie;
                    oSink.m_CellLostFocusDelegate = value;

                    m_aEventSinkHelpers.Add(oSink);
                }
            }

            remove
            {
                lock (this)
                {
                    if (null != m_aEventSinkHelpers)
                    {
                        int cnt, index;

                        cnt = m_aEventSinkHelpers.Count;
                        for (index = 0; index < cnt; index++)
                        {
                            __GridWrapper_SinkHelper oSink = (__GridWrapper_SinkHelper)m_aEventSinkHelpers[index];
                            // Equality, not reference identity, decides the match: removing a
                            // CellLostFocus delegate equal to an added one, with the same target
                            // and method, unadvises the first such sink.
                            if ((null != oSink.m_CellLostFocusDelegate) && (oSink.m_CellLostFocusDelegate.Equals(value)))
                            {
                                m_aEventSinkHelpers.RemoveAt(index);
                                m_ConnectionPoint.Unadvise(oSink.m_dwCookie);

                                if (1 >= cnt)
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
            }
        }

        /// <summary>
        /// Follows the shared pattern with the sink's CellSelChanged field.
        /// </summary>
        public event __GridWrapper_CellSelChangedEventHandler CellSelChanged
        {
            add
            {
                lock (this)
                {
                    if (null == m_ConnectionPoint)
                        Init();

                    __GridWrapper_SinkHelper oSink = new __GridWrapper_SinkHelper();

                    int dwCookie = 0;
                    // The out cookie starts at 0 and is overwritten by Advise. That returned value
                    // is what the later Unadvise passes back.
                    m_ConnectionPoint.Advise(oSink, out dwCookie);
                    oSink.m_dwCookie = dwCookie;
                    oSink.m_CellSelChangedDelegate = value;

                    m_aEventSinkHelpers.Add(oSink);
                }
            }

            remove
            {
                lock (this)
                {
                    if (null != m_aEventSinkHelpers)
                    {
                        int cnt, index;

                        cnt = m_aEventSinkHelpers.Count;
                        for (index = 0; index < cnt; index++)
                        {
                            __GridWrapper_SinkHelper oSink = (__GridWrapper_SinkHelper)m_aEventSinkHelpers[index];
                            if ((null != oSink.m_CellSelChangedDelegate) && (oSink.m_CellSelChangedDelegate.Equals(value)))
                            {
                                m_aEventSinkHelpers.RemoveAt(index);
                                m_ConnectionPoint.Unadvise(oSink.m_dwCookie);

                                // Example: a single CellSelChanged handler is the only sink.
                                // Removing it reads cnt 1, unadvises it, releases the connection
                                // point and sets both fields to null.
                                if (1 >= cnt)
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
            }
        }

        /// <summary>
        /// Follows the shared pattern with the sink's CheckBoxClick field.
        /// </summary>
        public event __GridWrapper_CheckBoxClickEventHandler CheckBoxClick
        {
            add
            {
                lock (this)
                {
                    if (null == m_ConnectionPoint)
                        Init();

                    __GridWrapper_SinkHelper oSink = new __GridWrapper_SinkHelper();

                    int dwCookie = 0;
                    m_ConnectionPoint.Advise(oSink, out dwCookie);
                    oSink.m_dwCookie = dwCookie;
                    oSink.m_CheckBoxClickDelegate = value;

                    // Handlers for different events are interleaved in this one list, and the
                    // remove accessors find their own sinks by scanning all of it.
                    m_aEventSinkHelpers.Add(oSink);
                }
            }

            remove
            {
                lock (this)
                {
                    if (null != m_aEventSinkHelpers)
                    {
                        int cnt, index;

                        cnt = m_aEventSinkHelpers.Count;
                        for (index = 0; index < cnt; index++)
                        {
                            __GridWrapper_SinkHelper oSink = (__GridWrapper_SinkHelper)m_aEventSinkHelpers[index];
                            // A null value never matches, because the non-null check on the stored
                            // field runs first and Equals is called only on a stored handler.
                            if ((null != oSink.m_CheckBoxClickDelegate) && (oSink.m_CheckBoxClickDelegate.Equals(value)))
                            {
                                m_aEventSinkHelpers.RemoveAt(index);
                                m_ConnectionPoint.Unadvise(oSink.m_dwCookie);

                                if (1 >= cnt)
                                {
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                }

                                // Leaving right after one match keeps the loop from reading
                                // entries whose indices shifted because of RemoveAt.
                                break;
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Follows the shared pattern with the sink's Click field.
        /// </summary>
        public event __GridWrapper_ClickEventHandler Click
        {
            add
            {
                lock (this)
                {
                    if (null == m_ConnectionPoint)
                        Init();

                    __GridWrapper_SinkHelper oSink = new __GridWrapper_SinkHelper();

                    int dwCookie = 0;
                    // Click uses the same connection point as every other event, so each Click
                    // handler is a separate advised connection on it rather than part of one
                    // shared subscription.
                    m_ConnectionPoint.Advise(oSink, out dwCookie);
                    oSink.m_dwCookie = dwCookie;
                    oSink.m_ClickDelegate = value;

                    m_aEventSinkHelpers.Add(oSink);
                }
            }

            remove
            {
                lock (this)
                {
                    if (null != m_aEventSinkHelpers)
                    {
                        int cnt, index;

                        cnt = m_aEventSinkHelpers.Count;
                        for (index = 0; index < cnt; index++)
                        {
                            __GridWrapper_SinkHelper oSink = (__GridWrapper_SinkHelper)m_aEventSinkHelpers[index];
                            if ((null != oSink.m_ClickDelegate) && (oSink.m_ClickDelegate.Equals(value)))
                            {
                                m_aEventSinkHelpers.RemoveAt(index);
                                m_ConnectionPoint.Unadvise(oSink.m_dwCookie);

                                if (1 >= cnt)
                                {
                                    // The release comes after Unadvise, so the connection point is
                                    // still live when the last cookie is handed back.
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                }

                                break;
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Follows the shared pattern with the sink's DoubleClick field.
        /// </summary>
        public event __GridWrapper_DoubleClickEventHandler DoubleClick
        {
            add
            {
                lock (this)
                {
                    if (null == m_ConnectionPoint)
                        Init();

                    __GridWrapper_SinkHelper oSink = new __GridWrapper_SinkHelper();

                    int dwCookie = 0;
                    m_ConnectionPoint.Advise(oSink, out dwCookie);
                    oSink.m_dwCookie = dwCookie;
                    // DoubleClick handlers live in the m_DoubleClickDelegate field of their own
                    // sink, and this accessor sets no other handler field on that sink.
                    oSink.m_DoubleClickDelegate = value;

                    m_aEventSinkHelpers.Add(oSink);
                }
            }

            remove
            {
                lock (this)
                {
                    if (null != m_aEventSinkHelpers)
                    {
                        int cnt, index;

                        cnt = m_aEventSinkHelpers.Count;
                        for (index = 0; index < cnt; index++)
                        {
                            __GridWrapper_SinkHelper oSink = (__GridWrapper_SinkHelper)m_aEventSinkHelpers[index];
                            if ((null != oSink.m_DoubleClickDelegate) && (oSink.m_DoubleClickDelegate.Equals(value)))
                            {
                                m_aEventSinkHelpers.RemoveAt(index);
                                m_ConnectionPoint.Unadvise(oSink.m_dwCookie);

                                if (1 >= cnt)
                                {
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    // Nulling the list together with the connection point makes
                                    // the next remove on any event return at its null check.
                                    m_aEventSinkHelpers = null;
                                }

                                break;
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Follows the shared pattern with the sink's EditKeyDown field.
        /// </summary>
        public event __GridWrapper_EditKeyDownEventHandler EditKeyDown
        {
            add
            {
                lock (this)
                {
                    if (null == m_ConnectionPoint)
                        Init();

                    __GridWrapper_SinkHelper oSink = new __GridWrapper_SinkHelper();

                    int dwCookie = 0;
                    // If Advise fails here, the list is not changed. A connection point that Init
                    // obtained for this add stays set for later adds.
                    m_ConnectionPoint.Advise(oSink, out dwCookie);
                    oSink.m_dwCookie = dwCookie;
                    oSink.m_EditKeyDownDelegate = value;

                    m_aEventSinkHelpers.Add(oSink);
                }
            }

            remove
            {
                lock (this)
                {
                    if (null != m_aEventSinkHelpers)
                    {
                        int cnt, index;

                        cnt = m_aEventSinkHelpers.Count;
                        for (index = 0; index < cnt; index++)
                        {
                            __GridWrapper_SinkHelper oSink = (__GridWrapper_SinkHelper)m_aEventSinkHelpers[index];
                            // Only sinks whose EditKeyDown field holds a delegate equal to value
                            // qualify; sinks made by other events' add accessors are passed over
                            // unless this field matches.
                            if ((null != oSink.m_EditKeyDownDelegate) && (oSink.m_EditKeyDownDelegate.Equals(value)))
                            {
                                m_aEventSinkHelpers.RemoveAt(index);
                                m_ConnectionPoint.Unadvise(oSink.m_dwCookie);

                                if (1 >= cnt)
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
            }
        }

        /// <summary>
        /// Follows the shared pattern with the sink's EditKeyPress field.
        /// </summary>
        public event __GridWrapper_EditKeyPressEventHandler EditKeyPress
        {
            add
            {
                lock (this)
                {
                    // Only m_ConnectionPoint is tested. The list is taken to exist whenever the
                    // connection point does, which holds because Init and the teardown set and
                    // clear the two fields together.
                    if (null == m_ConnectionPoint)
                        Init();

                    __GridWrapper_SinkHelper oSink = new __GridWrapper_SinkHelper();

                    int dwCookie = 0;
                    m_ConnectionPoint.Advise(oSink, out dwCookie);
                    oSink.m_dwCookie = dwCookie;
                    oSink.m_EditKeyPressDelegate = value;

                    m_aEventSinkHelpers.Add(oSink);
                }
            }

            remove
            {
                lock (this)
                {
                    if (null != m_aEventSinkHelpers)
                    {
                        int cnt, index;

                        cnt = m_aEventSinkHelpers.Count;
                        for (index = 0; index < cnt; index++)
                        {
                            __GridWrapper_SinkHelper oSink = (__GridWrapper_SinkHelper)m_aEventSinkHelpers[index];
                            if ((null != oSink.m_EditKeyPressDelegate) && (oSink.m_EditKeyPressDelegate.Equals(value)))
                            {
                                // RemoveAt shifts later entries down by one; the break that
                                // follows means none of them is visited with the old indices.
                                m_aEventSinkHelpers.RemoveAt(index);
                                m_ConnectionPoint.Unadvise(oSink.m_dwCookie);

                                if (1 >= cnt)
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
            }
        }

        /// <summary>
        /// Follows the shared pattern with the sink's EditKeyUp field.
        /// </summary>
        public event __GridWrapper_EditKeyUpEventHandler EditKeyUp
        {
            add
            {
                lock (this)
                {
                    if (null == m_ConnectionPoint)
                        Init();

                    __GridWrapper_SinkHelper oSink = new __GridWrapper_SinkHelper();

                    int dwCookie = 0;
                    m_ConnectionPoint.Advise(oSink, out dwCookie);
                    oSink.m_dwCookie = dwCookie;
                    // Storing the handler on the sink is what lets this instance find the
                    // connection again at removal time, since the list holds sinks, not handlers.
                    oSink.m_EditKeyUpDelegate = value;

                    m_aEventSinkHelpers.Add(oSink);
                }
            }

            remove
            {
                lock (this)
                {
                    if (null != m_aEventSinkHelpers)
                    {
                        int cnt, index;

                        cnt = m_aEventSinkHelpers.Count;
                        // Linear scan over every sink of every event, stopping at the first
                        // EditKeyUp match, so its cost grows with the total number of handlers
                        // added.
                        for (index = 0; index < cnt; index++)
                        {
                            __GridWrapper_SinkHelper oSink = (__GridWrapper_SinkHelper)m_aEventSinkHelpers[index];
                            if ((null != oSink.m_EditKeyUpDelegate) && (oSink.m_EditKeyUpDelegate.Equals(value)))
                            {
                                m_aEventSinkHelpers.RemoveAt(index);
                                m_ConnectionPoint.Unadvise(oSink.m_dwCookie);

                                if (1 >= cnt)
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
            }
        }

        /// <summary>
        /// Follows the shared pattern with the sink's HeaderClick field.
        /// </summary>
        public event __GridWrapper_HeaderClickEventHandler HeaderClick
        {
            add
            {
                lock (this)
                {
                    if (null == m_ConnectionPoint)
                        Init();

                    __GridWrapper_SinkHelper oSink = new __GridWrapper_SinkHelper();

                    int dwCookie = 0;
                    m_ConnectionPoint.Advise(oSink, out dwCookie);
                    oSink.m_dwCookie = dwCookie;
                    // The HeaderClick field is set after the cookie, so both describe the same
                    // advised connection once the sink is added to the list.
                    oSink.m_HeaderClickDelegate = value;

                    m_aEventSinkHelpers.Add(oSink);
                }
            }

            remove
            {
                lock (this)
                {
                    if (null != m_aEventSinkHelpers)
                    {
                        int cnt, index;

                        cnt = m_aEventSinkHelpers.Count;
                        for (index = 0; index < cnt; index++)
                        {
                            __GridWrapper_SinkHelper oSink = (__GridWrapper_SinkHelper)m_aEventSinkHelpers[index];
                            if ((null != oSink.m_HeaderClickDelegate) && (oSink.m_HeaderClickDelegate.Equals(value)))
                            {
                                m_aEventSinkHelpers.RemoveAt(index);
                                // Unadvise is given the cookie saved on this sink at add time, not
                                // a newly obtained value, so the connection dropped is the one
                                // Advise created for this handler.
                                m_ConnectionPoint.Unadvise(oSink.m_dwCookie);

                                if (1 >= cnt)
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
            }
        }

        /// <summary>
        /// Follows the shared pattern with the sink's KeyDown field.
        /// </summary>
        public event __GridWrapper_KeyDownEventHandler KeyDown
        {
            add
            {
                lock (this)
                {
                    if (null == m_ConnectionPoint)
                        Init();

                    __GridWrapper_SinkHelper oSink = new __GridWrapper_SinkHelper();

                    int dwCookie = 0;
                    m_ConnectionPoint.Advise(oSink, out dwCookie);
                    oSink.m_dwCookie = dwCookie;
                    oSink.m_KeyDownDelegate = value;

                    // The list entry is the only reference this class keeps to the sink; without
                    // it the cookie would be lost and the connection could not be unadvised from
                    // here.
                    m_aEventSinkHelpers.Add(oSink);
                }
            }

            remove
            {
                lock (this)
                {
                    if (null != m_aEventSinkHelpers)
                    {
                        int cnt, index;

                        cnt = m_aEventSinkHelpers.Count;
                        for (index = 0; index < cnt; index++)
                        {
                            __GridWrapper_SinkHelper oSink = (__GridWrapper_SinkHelper)m_aEventSinkHelpers[index];
                            // Example: the same KeyDown handler added twice gives two sinks. The
                            // first remove matches the earlier sink, and a second remove is needed
                            // for the later one.
                            if ((null != oSink.m_KeyDownDelegate) && (oSink.m_KeyDownDelegate.Equals(value)))
                            {
                                m_aEventSinkHelpers.RemoveAt(index);
                                m_ConnectionPoint.Unadvise(oSink.m_dwCookie);

                                if (1 >= cnt)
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
            }
        }

        /// <summary>
        /// Follows the shared pattern with the sink's KeyUp field.
        /// </summary>
        public event __GridWrapper_KeyUpEventHandler KeyUp
        {
            add
            {
                lock (this)
                {
                    if (null == m_ConnectionPoint)
                        Init();

                    __GridWrapper_SinkHelper oSink = new __GridWrapper_SinkHelper();

                    int dwCookie = 0;
                    m_ConnectionPoint.Advise(oSink, out dwCookie);
                    oSink.m_dwCookie = dwCookie;
                    oSink.m_KeyUpDelegate = value;

                    // Appended while still inside the lock, so a remove running on another thread
                    // sees either no KeyUp sink or a fully set one.
                    m_aEventSinkHelpers.Add(oSink);
                }
            }

            remove
            {
                lock (this)
                {
                    if (null != m_aEventSinkHelpers)
                    {
                        int cnt, index;

                        cnt = m_aEventSinkHelpers.Count;
                        for (index = 0; index < cnt; index++)
                        {
                            __GridWrapper_SinkHelper oSink = (__GridWrapper_SinkHelper)m_aEventSinkHelpers[index];
                            if ((null != oSink.m_KeyUpDelegate) && (oSink.m_KeyUpDelegate.Equals(value)))
                            {
                                m_aEventSinkHelpers.RemoveAt(index);
                                m_ConnectionPoint.Unadvise(oSink.m_dwCookie);

                                // Reaching this test means a KeyUp sink was found and removed;
                                // removals that find nothing never get here and never release the
                                // connection point.
                                if (1 >= cnt)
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
            }
        }

        /// <summary>
        /// Follows the shared pattern with the sink's MouseDown field.
        /// </summary>
        public event __GridWrapper_MouseDownEventHandler MouseDown
        {
            add
            {
                lock (this)
                {
                    if (null == m_ConnectionPoint)
                        Init();

                    __GridWrapper_SinkHelper oSink = new __GridWrapper_SinkHelper();

                    int dwCookie = 0;
                    // One Advise per MouseDown handler: three handlers give three cookies on the
                    // same connection point.
                    m_ConnectionPoint.Advise(oSink, out dwCookie);
                    oSink.m_dwCookie = dwCookie;
                    oSink.m_MouseDownDelegate = value;

                    m_aEventSinkHelpers.Add(oSink);
                }
            }

            remove
            {
                lock (this)
                {
                    if (null != m_aEventSinkHelpers)
                    {
                        int cnt, index;

                        cnt = m_aEventSinkHelpers.Count;
                        for (index = 0; index < cnt; index++)
                        {
                            __GridWrapper_SinkHelper oSink = (__GridWrapper_SinkHelper)m_aEventSinkHelpers[index];
                            if ((null != oSink.m_MouseDownDelegate) && (oSink.m_MouseDownDelegate.Equals(value)))
                            {
                                // Removing from the list before Unadvise means a failing Unadvise
                                // still leaves this sink out of the list.
                                m_aEventSinkHelpers.RemoveAt(index);
                                m_ConnectionPoint.Unadvise(oSink.m_dwCookie);

                                if (1 >= cnt)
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
            }
        }

        /// <summary>
        /// Follows the shared pattern with the sink's MouseEnter field.
        /// </summary>
        public event __GridWrapper_MouseEnterEventHandler MouseEnter
        {
            add
            {
                lock (this)
                {
                    if (null == m_ConnectionPoint)
                        Init();

                    __GridWrapper_SinkHelper oSink = new __GridWrapper_SinkHelper();

                    int dwCookie = 0;
                    m_ConnectionPoint.Advise(oSink, out dwCookie);
                    oSink.m_dwCookie = dwCookie;
                    // Only the MouseEnter slot is filled on this sink; the remove accessor keys on
                    // that slot alone.
                    oSink.m_MouseEnterDelegate = value;

                    m_aEventSinkHelpers.Add(oSink);
                }
            }

            remove
            {
                lock (this)
                {
                    if (null != m_aEventSinkHelpers)
                    {
                        int cnt, index;

                        cnt = m_aEventSinkHelpers.Count;
                        for (index = 0; index < cnt; index++)
                        {
                            __GridWrapper_SinkHelper oSink = (__GridWrapper_SinkHelper)m_aEventSinkHelpers[index];
                            // Compared with Equals against the handler passed to -=, so a handler
                            // never added under MouseEnter finds no sink and changes nothing.
                            if ((null != oSink.m_MouseEnterDelegate) && (oSink.m_MouseEnterDelegate.Equals(value)))
                            {
                                m_aEventSinkHelpers.RemoveAt(index);
                                m_ConnectionPoint.Unadvise(oSink.m_dwCookie);

                                if (1 >= cnt)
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
            }
        }

        /// <summary>
        /// Follows the shared pattern with the sink's MouseExit field.
        /// </summary>
        public event __GridWrapper_MouseExitEventHandler MouseExit
        {
            add
            {
                lock (this)
                {
                    if (null == m_ConnectionPoint)
                        Init();

                    __GridWrapper_SinkHelper oSink = new __GridWrapper_SinkHelper();

                    int dwCookie = 0;
                    m_ConnectionPoint.Advise(oSink, out dwCookie);
                    oSink.m_dwCookie = dwCookie;
                    // The MouseExit handler joins the cookie on the sink, ready for the remove
                    // accessor to match.
                    oSink.m_MouseExitDelegate = value;

                    m_aEventSinkHelpers.Add(oSink);
                }
            }

            remove
            {
                lock (this)
                {
                    if (null != m_aEventSinkHelpers)
                    {
                        int cnt, index;

                        cnt = m_aEventSinkHelpers.Count;
                        for (index = 0; index < cnt; index++)
                        {
                            __GridWrapper_SinkHelper oSink = (__GridWrapper_SinkHelper)m_aEventSinkHelpers[index];
                            if ((null != oSink.m_MouseExitDelegate) && (oSink.m_MouseExitDelegate.Equals(value)))
                            {
                                m_aEventSinkHelpers.RemoveAt(index);
                                m_ConnectionPoint.Unadvise(oSink.m_dwCookie);

                                if (1 >= cnt)
                                {
                                    // Teardown happens only when the last sink of any event goes;
                                    // removing MouseExit while other handlers remain leaves the
                                    // connection point in use.
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                }

                                break;
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Follows the shared pattern with the sink's MouseUp field.
        /// </summary>
        public event __GridWrapper_MouseUpEventHandler MouseUp
        {
            add
            {
                lock (this)
                {
                    if (null == m_ConnectionPoint)
                        Init();

                    __GridWrapper_SinkHelper oSink = new __GridWrapper_SinkHelper();

                    int dwCookie = 0;
                    m_ConnectionPoint.Advise(oSink, out dwCookie);
                    oSink.m_dwCookie = dwCookie;
                    // As with the other events, the MouseUp handler is stored after Advise and
                    // before the sink is listed.
                    oSink.m_MouseUpDelegate = value;

                    m_aEventSinkHelpers.Add(oSink);
                }
            }

            remove
            {
                lock (this)
                {
                    if (null != m_aEventSinkHelpers)
                    {
                        int cnt, index;

                        cnt = m_aEventSinkHelpers.Count;
                        for (index = 0; index < cnt; index++)
                        {
                            __GridWrapper_SinkHelper oSink = (__GridWrapper_SinkHelper)m_aEventSinkHelpers[index];
                            // Checks the MouseUp field of each listed sink in add order and takes
                            // the first equal one.
                            if ((null != oSink.m_MouseUpDelegate) && (oSink.m_MouseUpDelegate.Equals(value)))
                            {
                                m_aEventSinkHelpers.RemoveAt(index);
                                m_ConnectionPoint.Unadvise(oSink.m_dwCookie);

                                if (1 >= cnt)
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
            }
        }

        /// <summary>
        /// Follows the shared pattern with the sink's PreDeleteRows field.
        /// </summary>
        public event __GridWrapper_PreDeleteRowsEventHandler PreDeleteRows
        {
            add
            {
                lock (this)
                {
                    // If Init throws here, the add fails before any sink is created, and the next
                    // PreDeleteRows add reaches Init again because the field is still null.
                    if (null == m_ConnectionPoint)
                        Init();

                    __GridWrapper_SinkHelper oSink = new __GridWrapper_SinkHelper();

                    int dwCookie = 0;
                    m_ConnectionPoint.Advise(oSink, out dwCookie);
                    oSink.m_dwCookie = dwCookie;
                    oSink.m_PreDeleteRowsDelegate = value;

                    m_aEventSinkHelpers.Add(oSink);
                }
            }

            remove
            {
                lock (this)
                {
                    if (null != m_aEventSinkHelpers)
                    {
                        int cnt, index;

                        cnt = m_aEventSinkHelpers.Count;
                        for (index = 0; index < cnt; index++)
                        {
                            __GridWrapper_SinkHelper oSink = (__GridWrapper_SinkHelper)m_aEventSinkHelpers[index];
                            if ((null != oSink.m_PreDeleteRowsDelegate) && (oSink.m_PreDeleteRowsDelegate.Equals(value)))
                            {
                                m_aEventSinkHelpers.RemoveAt(index);
                                m_ConnectionPoint.Unadvise(oSink.m_dwCookie);

                                // The count was read before RemoveAt, so 1 here means the list is
                                // now empty for every event.
                                if (1 >= cnt)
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
            }
        }

        /// <summary>
        /// Follows the shared pattern with the sink's RowSelectorClick field.
        /// </summary>
        public event __GridWrapper_RowSelectorClickEventHandler RowSelectorClick
        {
            add
            {
                lock (this)
                {
                    if (null == m_ConnectionPoint)
                        Init();

                    __GridWrapper_SinkHelper oSink = new __GridWrapper_SinkHelper();

                    int dwCookie = 0;
                    // Each RowSelectorClick add advises the shared connection point again; earlier
                    // sinks keep their own cookies.
                    m_ConnectionPoint.Advise(oSink, out dwCookie);
                    oSink.m_dwCookie = dwCookie;
                    oSink.m_RowSelectorClickDelegate = value;

                    m_aEventSinkHelpers.Add(oSink);
                }
            }

            remove
            {
                lock (this)
                {
                    if (null != m_aEventSinkHelpers)
                    {
                        int cnt, index;

                        cnt = m_aEventSinkHelpers.Count;
                        for (index = 0; index < cnt; index++)
                        {
                            __GridWrapper_SinkHelper oSink = (__GridWrapper_SinkHelper)m_aEventSinkHelpers[index];
                            if ((null != oSink.m_RowSelectorClickDelegate) && (oSink.m_RowSelectorClickDelegate.Equals(value)))
                            {
                                m_aEventSinkHelpers.RemoveAt(index);
                                m_ConnectionPoint.Unadvise(oSink.m_dwCookie);

                                if (1 >= cnt)
                                {
                                    // After this release, an add on any event must run Init again
                                    // before advising.
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                }

                                break;
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Follows the shared pattern with the sink's SelChanged field.
        /// </summary>
        public event __GridWrapper_SelChangedEventHandler SelChanged
        {
            add
            {
                lock (this)
                {
                    if (null == m_ConnectionPoint)
                        Init();

                    __GridWrapper_SinkHelper oSink = new __GridWrapper_SinkHelper();

                    int dwCookie = 0;
                    m_ConnectionPoint.Advise(oSink, out dwCookie);
                    oSink.m_dwCookie = dwCookie;
                    oSink.m_SelChangedDelegate = value;

                    // SelChanged sinks enter the same list as all other events, so they count
                    // toward keeping the connection point alive.
                    m_aEventSinkHelpers.Add(oSink);
                }
            }

            remove
            {
                lock (this)
                {
                    if (null != m_aEventSinkHelpers)
                    {
                        int cnt, index;

                        cnt = m_aEventSinkHelpers.Count;
                        for (index = 0; index < cnt; index++)
                        {
                            __GridWrapper_SinkHelper oSink = (__GridWrapper_SinkHelper)m_aEventSinkHelpers[index];
                            // Looks only at the SelChanged field; a matching handler under any
                            // other event field does not count.
                            if ((null != oSink.m_SelChangedDelegate) && (oSink.m_SelChangedDelegate.Equals(value)))
                            {
                                m_aEventSinkHelpers.RemoveAt(index);
                                m_ConnectionPoint.Unadvise(oSink.m_dwCookie);

                                if (1 >= cnt)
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
            }
        }

        /// <summary>
        /// Follows the shared pattern with the sink's SEButonClick field.
        /// </summary>
        public event __GridWrapper_SEButonClickEventHandler SEButonClick
        {
            add
            {
                lock (this)
                {
                    if (null == m_ConnectionPoint)
                        Init();

                    __GridWrapper_SinkHelper oSink = new __GridWrapper_SinkHelper();

                    int dwCookie = 0;
                    m_ConnectionPoint.Advise(oSink, out dwCookie);
                    oSink.m_dwCookie = dwCookie;
                    // Stored on the sink under the SEButonClick name as it stands, which the
                    // remove accessor uses to find it.
                    oSink.m_SEButonClickDelegate = value;

                    m_aEventSinkHelpers.Add(oSink);
                }
            }

            remove
            {
                lock (this)
                {
                    if (null != m_aEventSinkHelpers)
                    {
                        int cnt, index;

                        cnt = m_aEventSinkHelpers.Count;
                        for (index = 0; index < cnt; index++)
                        {
                            __GridWrapper_SinkHelper oSink = (__GridWrapper_SinkHelper)m_aEventSinkHelpers[index];
                            if ((null != oSink.m_SEButonClickDelegate) && (oSink.m_SEButonClickDelegate.Equals(value)))
                            {
                                m_aEventSinkHelpers.RemoveAt(index);
                                m_ConnectionPoint.Unadvise(oSink.m_dwCookie);

                                if (1 >= cnt)
                                {
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    // Both fields end up null, the same state as before the first
                                    // add, so the instance can accept handlers again.
                                    m_aEventSinkHelpers = null;
                                }

                                break;
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Only casts and stores the container; no connection point is looked up until the first
        /// handler is added. An object that does not support IConnectionPointContainer makes the
        /// cast throw InvalidCastException here.
        /// </summary>
        public __GridWrapper_EventProvider(System.Object ConnectionPointContainer)
        {
            m_ConnectionPointContainer = (System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)ConnectionPointContainer;
        }

        /// <summary>
        /// Dispose leaves m_ConnectionPoint and m_aEventSinkHelpers as they are, so handlers can
        /// still be added and removed after it is called.
        /// </summary>
        public void Dispose()
        {
            // There is no finalizer to run here; advised sinks stay connected until their handlers
            // are removed.
            System.GC.SuppressFinalize(this);
        }
    }
}
