/*
 * Exposes the VSPrinter control's events and a few of its methods to Windows Forms code. Each
 * event keeps its handler list in its own delegate field. Its add and remove accessors build a new
 * list with Delegate.Combine or Delegate.Remove, then publish it through an
 * Interlocked.CompareExchange retry loop, so handlers subscribed from several threads at once are
 * not lost. Each method throws InvalidActiveXStateException while ocx is null. The full-argument
 * overloads call ocx directly. The shorter overloads fill the omitted trailing parameters with
 * Missing.Value and call the IVSPrinter interface method through reflection.
 */
namespace AxVSPrinter8Lib
{
    #pragma warning disable 1591
    
    /// <summary>
    /// Supports a VSPrinter ActiveX control on a Windows Form. 
    /// </summary>
    [System.ComponentModel.DefaultProperty("Paragraph")]
    [System.ComponentModel.DesignTimeVisible(true)]
    [System.Windows.Forms.AxHost.ClsidAttribute("{819f123a-b24a-4eb8-bed1-b5dfc5cb5194}")]
    [System.ComponentModel.DefaultEvent("StartDocEvent")]
    public partial class AxVSPrinter : System.Windows.Forms.AxHost
    {
        /// <summary>
        /// Every event below uses the same lock-free pattern: take a snapshot of the field (here
        /// f), build a new invocation list from it, and install that list only if the field still
        /// holds the snapshot. Delegates are immutable, so code that already read f keeps the old,
        /// unchanged list while a new one is swapped in.
        /// </summary>
        public event _IVSPrinterEvents_MouseLinkEventHandler MouseLink
        {
            // Combine appends value to the end of the list, so handlers run in subscription order.
            // Adding the same handler twice puts it in the list twice, and it then runs twice.
            add
            {
                // The field is read once, before the loop. Later passes reuse the value
                // CompareExchange returned instead of reading f again.
                _IVSPrinterEvents_MouseLinkEventHandler MouseLink2 = f;
                _IVSPrinterEvents_MouseLinkEventHandler MouseLink3;
                // The exit test casts to object so it compares references. Delegate == compares
                // invocation lists by value, so it could take an equal but distinct list for the
                // snapshot and end the loop although the exchange wrote nothing.
                do
                {
                    MouseLink3 = MouseLink2;
                    // Combine treats null as an empty list. With no subscribers, Combine(null,
                    // value) returns value itself, and Combine(list, null) returns list, so
                    // subscribing null leaves the contents of f unchanged.
                    _IVSPrinterEvents_MouseLinkEventHandler value2 = (_IVSPrinterEvents_MouseLinkEventHandler)System.Delegate.Combine(MouseLink3, value);
                    // CompareExchange writes value2 into f only if f still holds the snapshot, and
                    // it always returns what f held. Example: thread A reads list L, then thread B
                    // installs L+b first. A's exchange finds L+b, writes nothing and returns L+b,
                    // and A retries by combining L+b with its own handler.
                    MouseLink2 = System.Threading.Interlocked.CompareExchange(ref f, value2, MouseLink3);
                }
                while ((object)MouseLink2 != MouseLink3);
            }
            // Remove drops the last occurrence of value from the list. If value was never added,
            // the same list comes back and the exchange rewrites the same reference, so
            // unsubscribing an unknown handler does nothing and raises no error.
            remove
            {
                _IVSPrinterEvents_MouseLinkEventHandler MouseLink2 = f;
                _IVSPrinterEvents_MouseLinkEventHandler MouseLink3;
                do
                {
                    MouseLink3 = MouseLink2;
                    // Example: for the list a,b,a, removing a gives a,b. Removing the only handler
                    // gives null, which returns f to its unsubscribed state.
                    _IVSPrinterEvents_MouseLinkEventHandler value2 = (_IVSPrinterEvents_MouseLinkEventHandler)System.Delegate.Remove(MouseLink3, value);
                    // This is the same guarded swap as in add. If another thread subscribes
                    // between the snapshot and this exchange, the loop retries, so the removal is
                    // applied to the list that now includes the new handler.
                    MouseLink2 = System.Threading.Interlocked.CompareExchange(ref f, value2, MouseLink3);
                }
                while ((object)MouseLink2 != MouseLink3);
            }
        }
        
        /// <summary>
        /// Control already declares a Click event, so this one has the Event suffix and keeps its
        /// own list in g. Handlers attached to Click do not land in this list, and handlers
        /// attached here do not land in Click's list.
        /// </summary>
        public event System.EventHandler ClickEvent
        {
            add
            {
                System.EventHandler ClickEvent2 = g;
                System.EventHandler ClickEvent3;
                do
                {
                    ClickEvent3 = ClickEvent2;
                    // This is a plain EventHandler, so subscribers receive only a sender and
                    // EventArgs. MouseLink and the mouse and key events use their own handler
                    // types instead.
                    System.EventHandler value2 = (System.EventHandler)System.Delegate.Combine(ClickEvent3, value);
                    // As in every accessor here, g is read into a snapshot and written only
                    // through CompareExchange. A plain assignment to g would skip the retry and
                    // could undo a subscription made at the same moment.
                    ClickEvent2 = System.Threading.Interlocked.CompareExchange(ref g, value2, ClickEvent3);
                }
                while ((object)ClickEvent2 != ClickEvent3);
            }
            remove
            {
                System.EventHandler ClickEvent2 = g;
                System.EventHandler ClickEvent3;
                do
                {
                    ClickEvent3 = ClickEvent2;
                    System.EventHandler value2 = (System.EventHandler)System.Delegate.Remove(ClickEvent3, value);
                    ClickEvent2 = System.Threading.Interlocked.CompareExchange(ref g, value2, ClickEvent3);
                }
                while ((object)ClickEvent2 != ClickEvent3);
            }
        }
        
        /// <summary>
        /// Control names its double-click event DoubleClick, so DblClick is a separate member with
        /// its own list in h.
        /// </summary>
        public event System.EventHandler DblClick
        {
            add
            {
                System.EventHandler DblClick2 = h;
                System.EventHandler DblClick3;
                do
                {
                    DblClick3 = DblClick2;
                    // First subscription: h is null, Combine(null, handler) returns the handler
                    // itself, and CompareExchange swaps null for it. The loop ends on the first
                    // pass unless another thread wrote h in between.
                    System.EventHandler value2 = (System.EventHandler)System.Delegate.Combine(DblClick3, value);
                    DblClick2 = System.Threading.Interlocked.CompareExchange(ref h, value2, DblClick3);
                }
                while ((object)DblClick2 != DblClick3);
            }
            remove
            {
                System.EventHandler DblClick2 = h;
                System.EventHandler DblClick3;
                do
                {
                    DblClick3 = DblClick2;
                    // Removing from an empty list: Remove(null, value) returns null, the exchange
                    // writes null over null, and the loop exits at once.
                    System.EventHandler value2 = (System.EventHandler)System.Delegate.Remove(DblClick3, value);
                    DblClick2 = System.Threading.Interlocked.CompareExchange(ref h, value2, DblClick3);
                }
                while ((object)DblClick2 != DblClick3);
            }
        }
        
        /// <summary>
        /// Control already has MouseDown, so this event carries the Event suffix. Its list lives in
        /// j and uses the _IVSPrinterEvents_MouseDownEventHandler type rather than
        /// MouseEventHandler.
        /// </summary>
        public event _IVSPrinterEvents_MouseDownEventHandler MouseDownEvent
        {
            add
            {
                _IVSPrinterEvents_MouseDownEventHandler MouseDownEvent2 = j;
                _IVSPrinterEvents_MouseDownEventHandler MouseDownEvent3;
                do
                {
                    MouseDownEvent3 = MouseDownEvent2;
                    // The cast is needed because Combine returns Delegate. It cannot fail here,
                    // because both operands have this one handler type.
                    _IVSPrinterEvents_MouseDownEventHandler value2 = (_IVSPrinterEvents_MouseDownEventHandler)System.Delegate.Combine(MouseDownEvent3, value);
                    MouseDownEvent2 = System.Threading.Interlocked.CompareExchange(ref j, value2, MouseDownEvent3);
                }
                while ((object)MouseDownEvent2 != MouseDownEvent3);
            }
            remove
            {
                _IVSPrinterEvents_MouseDownEventHandler MouseDownEvent2 = j;
                _IVSPrinterEvents_MouseDownEventHandler MouseDownEvent3;
                do
                {
                    MouseDownEvent3 = MouseDownEvent2;
                    _IVSPrinterEvents_MouseDownEventHandler value2 = (_IVSPrinterEvents_MouseDownEventHandler)System.Delegate.Remove(MouseDownEvent3, value);
                    MouseDownEvent2 = System.Threading.Interlocked.CompareExchange(ref j, value2, MouseDownEvent3);
                }
                while ((object)MouseDownEvent2 != MouseDownEvent3);
            }
        }
        
        /// <summary>
        /// The list is stored in k. Each subscribe or unsubscribe allocates a new delegate list,
        /// and the old one is never changed.
        /// </summary>
        public event _IVSPrinterEvents_MouseMoveEventHandler MouseMoveEvent
        {
            add
            {
                _IVSPrinterEvents_MouseMoveEventHandler MouseMoveEvent2 = k;
                _IVSPrinterEvents_MouseMoveEventHandler MouseMoveEvent3;
                do
                {
                    MouseMoveEvent3 = MouseMoveEvent2;
                    _IVSPrinterEvents_MouseMoveEventHandler value2 = (_IVSPrinterEvents_MouseMoveEventHandler)System.Delegate.Combine(MouseMoveEvent3, value);
                    MouseMoveEvent2 = System.Threading.Interlocked.CompareExchange(ref k, value2, MouseMoveEvent3);
                }
                while ((object)MouseMoveEvent2 != MouseMoveEvent3);
            }
            remove
            {
                _IVSPrinterEvents_MouseMoveEventHandler MouseMoveEvent2 = k;
                _IVSPrinterEvents_MouseMoveEventHandler MouseMoveEvent3;
                do
                {
                    MouseMoveEvent3 = MouseMoveEvent2;
                    _IVSPrinterEvents_MouseMoveEventHandler value2 = (_IVSPrinterEvents_MouseMoveEventHandler)System.Delegate.Remove(MouseMoveEvent3, value);
                    MouseMoveEvent2 = System.Threading.Interlocked.CompareExchange(ref k, value2, MouseMoveEvent3);
                }
                while ((object)MouseMoveEvent2 != MouseMoveEvent3);
            }
        }
        
        /// <summary>
        /// Control.MouseUp exists, so this list, kept in l, is separate from it and uses the
        /// _IVSPrinterEvents_MouseUpEventHandler type.
        /// </summary>
        public event _IVSPrinterEvents_MouseUpEventHandler MouseUpEvent
        {
            add
            {
                _IVSPrinterEvents_MouseUpEventHandler MouseUpEvent2 = l;
                _IVSPrinterEvents_MouseUpEventHandler MouseUpEvent3;
                do
                {
                    MouseUpEvent3 = MouseUpEvent2;
                    _IVSPrinterEvents_MouseUpEventHandler value2 = (_IVSPrinterEvents_MouseUpEventHandler)System.Delegate.Combine(MouseUpEvent3, value);
                    MouseUpEvent2 = System.Threading.Interlocked.CompareExchange(ref l, value2, MouseUpEvent3);
                }
                while ((object)MouseUpEvent2 != MouseUpEvent3);
            }
            remove
            {
                _IVSPrinterEvents_MouseUpEventHandler MouseUpEvent2 = l;
                _IVSPrinterEvents_MouseUpEventHandler MouseUpEvent3;
                do
                {
                    MouseUpEvent3 = MouseUpEvent2;
                    _IVSPrinterEvents_MouseUpEventHandler value2 = (_IVSPrinterEvents_MouseUpEventHandler)System.Delegate.Remove(MouseUpEvent3, value);
                    MouseUpEvent2 = System.Threading.Interlocked.CompareExchange(ref l, value2, MouseUpEvent3);
                }
                while ((object)MouseUpEvent2 != MouseUpEvent3);
            }
        }
        
        /// <summary>
        /// KeyDownEvent (field m), KeyPressEvent (field n) and KeyUpEvent (field o) each carry the
        /// Event suffix because Control already declares KeyDown, KeyPress and KeyUp. Each keeps
        /// its own list, apart from the base events.
        /// </summary>
        public event _IVSPrinterEvents_KeyDownEventHandler KeyDownEvent
        {
            add
            {
                _IVSPrinterEvents_KeyDownEventHandler KeyDownEvent2 = m;
                _IVSPrinterEvents_KeyDownEventHandler KeyDownEvent3;
                do
                {
                    KeyDownEvent3 = KeyDownEvent2;
                    _IVSPrinterEvents_KeyDownEventHandler value2 = (_IVSPrinterEvents_KeyDownEventHandler)System.Delegate.Combine(KeyDownEvent3, value);
                    KeyDownEvent2 = System.Threading.Interlocked.CompareExchange(ref m, value2, KeyDownEvent3);
                }
                while ((object)KeyDownEvent2 != KeyDownEvent3);
            }
            remove
            {
                _IVSPrinterEvents_KeyDownEventHandler KeyDownEvent2 = m;
                _IVSPrinterEvents_KeyDownEventHandler KeyDownEvent3;
                do
                {
                    KeyDownEvent3 = KeyDownEvent2;
                    _IVSPrinterEvents_KeyDownEventHandler value2 = (_IVSPrinterEvents_KeyDownEventHandler)System.Delegate.Remove(KeyDownEvent3, value);
                    KeyDownEvent2 = System.Threading.Interlocked.CompareExchange(ref m, value2, KeyDownEvent3);
                }
                while ((object)KeyDownEvent2 != KeyDownEvent3);
            }
        }
        
        /// <summary>
        /// The list is held in n. The retry loop runs again only when another thread changed n
        /// between the snapshot and the exchange.
        /// </summary>
        public event _IVSPrinterEvents_KeyPressEventHandler KeyPressEvent
        {
            add
            {
                _IVSPrinterEvents_KeyPressEventHandler KeyPressEvent2 = n;
                _IVSPrinterEvents_KeyPressEventHandler KeyPressEvent3;
                do
                {
                    KeyPressEvent3 = KeyPressEvent2;
                    _IVSPrinterEvents_KeyPressEventHandler value2 = (_IVSPrinterEvents_KeyPressEventHandler)System.Delegate.Combine(KeyPressEvent3, value);
                    KeyPressEvent2 = System.Threading.Interlocked.CompareExchange(ref n, value2, KeyPressEvent3);
                }
                while ((object)KeyPressEvent2 != KeyPressEvent3);
            }
            remove
            {
                _IVSPrinterEvents_KeyPressEventHandler KeyPressEvent2 = n;
                _IVSPrinterEvents_KeyPressEventHandler KeyPressEvent3;
                do
                {
                    KeyPressEvent3 = KeyPressEvent2;
                    _IVSPrinterEvents_KeyPressEventHandler value2 = (_IVSPrinterEvents_KeyPressEventHandler)System.Delegate.Remove(KeyPressEvent3, value);
                    KeyPressEvent2 = System.Threading.Interlocked.CompareExchange(ref n, value2, KeyPressEvent3);
                }
                while ((object)KeyPressEvent2 != KeyPressEvent3);
            }
        }
        
        /// <summary>
        /// The list is held in o. Removing a handler that was added twice removes only its last
        /// copy, so it must be removed twice to stop it running.
        /// </summary>
        public event _IVSPrinterEvents_KeyUpEventHandler KeyUpEvent
        {
            add
            {
                _IVSPrinterEvents_KeyUpEventHandler KeyUpEvent2 = o;
                _IVSPrinterEvents_KeyUpEventHandler KeyUpEvent3;
                do
                {
                    KeyUpEvent3 = KeyUpEvent2;
                    _IVSPrinterEvents_KeyUpEventHandler value2 = (_IVSPrinterEvents_KeyUpEventHandler)System.Delegate.Combine(KeyUpEvent3, value);
                    KeyUpEvent2 = System.Threading.Interlocked.CompareExchange(ref o, value2, KeyUpEvent3);
                }
                while ((object)KeyUpEvent2 != KeyUpEvent3);
            }
            remove
            {
                _IVSPrinterEvents_KeyUpEventHandler KeyUpEvent2 = o;
                _IVSPrinterEvents_KeyUpEventHandler KeyUpEvent3;
                do
                {
                    KeyUpEvent3 = KeyUpEvent2;
                    _IVSPrinterEvents_KeyUpEventHandler value2 = (_IVSPrinterEvents_KeyUpEventHandler)System.Delegate.Remove(KeyUpEvent3, value);
                    KeyUpEvent2 = System.Threading.Interlocked.CompareExchange(ref o, value2, KeyUpEvent3);
                }
                while ((object)KeyUpEvent2 != KeyUpEvent3);
            }
        }
        
        /// <summary>
        /// The class's DefaultEvent attribute names StartDocEvent, so the Windows Forms designer
        /// creates a handler for this event when the control is double-clicked. The list lives in
        /// p.
        /// </summary>
        public event System.EventHandler StartDocEvent
        {
            add
            {
                System.EventHandler StartDocEvent2 = p;
                System.EventHandler StartDocEvent3;
                do
                {
                    StartDocEvent3 = StartDocEvent2;
                    System.EventHandler value2 = (System.EventHandler)System.Delegate.Combine(StartDocEvent3, value);
                    StartDocEvent2 = System.Threading.Interlocked.CompareExchange(ref p, value2, StartDocEvent3);
                }
                while ((object)StartDocEvent2 != StartDocEvent3);
            }
            remove
            {
                System.EventHandler StartDocEvent2 = p;
                System.EventHandler StartDocEvent3;
                do
                {
                    StartDocEvent3 = StartDocEvent2;
                    System.EventHandler value2 = (System.EventHandler)System.Delegate.Remove(StartDocEvent3, value);
                    StartDocEvent2 = System.Threading.Interlocked.CompareExchange(ref p, value2, StartDocEvent3);
                }
                while ((object)StartDocEvent2 != StartDocEvent3);
            }
        }
        
        /// <summary>
        /// The list is held in q. A pass that loses the race costs only the discarded Combine
        /// result, since nothing is written until the exchange succeeds.
        /// </summary>
        public event System.EventHandler NewLine
        {
            add
            {
                System.EventHandler NewLine2 = q;
                System.EventHandler NewLine3;
                do
                {
                    NewLine3 = NewLine2;
                    System.EventHandler value2 = (System.EventHandler)System.Delegate.Combine(NewLine3, value);
                    NewLine2 = System.Threading.Interlocked.CompareExchange(ref q, value2, NewLine3);
                }
                while ((object)NewLine2 != NewLine3);
            }
            remove
            {
                System.EventHandler NewLine2 = q;
                System.EventHandler NewLine3;
                do
                {
                    NewLine3 = NewLine2;
                    System.EventHandler value2 = (System.EventHandler)System.Delegate.Remove(NewLine3, value);
                    NewLine2 = System.Threading.Interlocked.CompareExchange(ref q, value2, NewLine3);
                }
                while ((object)NewLine2 != NewLine3);
            }
        }
        
        /// <summary>
        /// Handlers run in the order they were added. After subscribing x then y to r, the list is
        /// x,y, and removing x leaves y alone.
        /// </summary>
        public event System.EventHandler NewColumnEvent
        {
            add
            {
                System.EventHandler NewColumnEvent2 = r;
                System.EventHandler NewColumnEvent3;
                do
                {
                    NewColumnEvent3 = NewColumnEvent2;
                    System.EventHandler value2 = (System.EventHandler)System.Delegate.Combine(NewColumnEvent3, value);
                    NewColumnEvent2 = System.Threading.Interlocked.CompareExchange(ref r, value2, NewColumnEvent3);
                }
                while ((object)NewColumnEvent2 != NewColumnEvent3);
            }
            remove
            {
                System.EventHandler NewColumnEvent2 = r;
                System.EventHandler NewColumnEvent3;
                do
                {
                    NewColumnEvent3 = NewColumnEvent2;
                    System.EventHandler value2 = (System.EventHandler)System.Delegate.Remove(NewColumnEvent3, value);
                    NewColumnEvent2 = System.Threading.Interlocked.CompareExchange(ref r, value2, NewColumnEvent3);
                }
                while ((object)NewColumnEvent2 != NewColumnEvent3);
            }
        }
        
        /// <summary>
        /// The list is held in s. Subscribing and unsubscribing never block, so they can run from
        /// any thread without a lock.
        /// </summary>
        public event System.EventHandler NewPageEvent
        {
            add
            {
                System.EventHandler NewPageEvent2 = s;
                System.EventHandler NewPageEvent3;
                do
                {
                    NewPageEvent3 = NewPageEvent2;
                    System.EventHandler value2 = (System.EventHandler)System.Delegate.Combine(NewPageEvent3, value);
                    NewPageEvent2 = System.Threading.Interlocked.CompareExchange(ref s, value2, NewPageEvent3);
                }
                while ((object)NewPageEvent2 != NewPageEvent3);
            }
            remove
            {
                System.EventHandler NewPageEvent2 = s;
                System.EventHandler NewPageEvent3;
                do
                {
                    NewPageEvent3 = NewPageEvent2;
                    System.EventHandler value2 = (System.EventHandler)System.Delegate.Remove(NewPageEvent3, value);
                    NewPageEvent2 = System.Threading.Interlocked.CompareExchange(ref s, value2, NewPageEvent3);
                }
                while ((object)NewPageEvent2 != NewPageEvent3);
            }
        }
        
        /// <summary>
        /// The list is held in t. Both accessors touch only t, so this event's subscriptions never
        /// contend with any other event's.
        /// </summary>
        public event System.EventHandler EndPage
        {
            add
            {
                System.EventHandler EndPage2 = t;
                System.EventHandler EndPage3;
                do
                {
                    EndPage3 = EndPage2;
                    System.EventHandler value2 = (System.EventHandler)System.Delegate.Combine(EndPage3, value);
                    EndPage2 = System.Threading.Interlocked.CompareExchange(ref t, value2, EndPage3);
                }
                while ((object)EndPage2 != EndPage3);
            }
            remove
            {
                System.EventHandler EndPage2 = t;
                System.EventHandler EndPage3;
                do
                {
                    EndPage3 = EndPage2;
                    System.EventHandler value2 = (System.EventHandler)System.Delegate.Remove(EndPage3, value);
                    EndPage2 = System.Threading.Interlocked.CompareExchange(ref t, value2, EndPage3);
                }
                while ((object)EndPage2 != EndPage3);
            }
        }
        
        /// <summary>
        /// The list is held in u. Three subscribers a, b, c make the list a,b,c, and removing b
        /// leaves a,c in the same order.
        /// </summary>
        public event System.EventHandler EndDocEvent
        {
            add
            {
                System.EventHandler EndDocEvent2 = u;
                System.EventHandler EndDocEvent3;
                do
                {
                    EndDocEvent3 = EndDocEvent2;
                    System.EventHandler value2 = (System.EventHandler)System.Delegate.Combine(EndDocEvent3, value);
                    EndDocEvent2 = System.Threading.Interlocked.CompareExchange(ref u, value2, EndDocEvent3);
                }
                while ((object)EndDocEvent2 != EndDocEvent3);
            }
            remove
            {
                System.EventHandler EndDocEvent2 = u;
                System.EventHandler EndDocEvent3;
                do
                {
                    EndDocEvent3 = EndDocEvent2;
                    System.EventHandler value2 = (System.EventHandler)System.Delegate.Remove(EndDocEvent3, value);
                    EndDocEvent2 = System.Threading.Interlocked.CompareExchange(ref u, value2, EndDocEvent3);
                }
                while ((object)EndDocEvent2 != EndDocEvent3);
            }
        }
        
        /// <summary>
        /// This is declared as a plain EventHandler, so a subscriber gets no error detail through
        /// its arguments. The list is held in v.
        /// </summary>
        public event System.EventHandler ErrorEvent
        {
            add
            {
                System.EventHandler ErrorEvent2 = v;
                System.EventHandler ErrorEvent3;
                do
                {
                    ErrorEvent3 = ErrorEvent2;
                    System.EventHandler value2 = (System.EventHandler)System.Delegate.Combine(ErrorEvent3, value);
                    ErrorEvent2 = System.Threading.Interlocked.CompareExchange(ref v, value2, ErrorEvent3);
                }
                while ((object)ErrorEvent2 != ErrorEvent3);
            }
            remove
            {
                System.EventHandler ErrorEvent2 = v;
                System.EventHandler ErrorEvent3;
                do
                {
                    ErrorEvent3 = ErrorEvent2;
                    System.EventHandler value2 = (System.EventHandler)System.Delegate.Remove(ErrorEvent3, value);
                    ErrorEvent2 = System.Threading.Interlocked.CompareExchange(ref v, value2, ErrorEvent3);
                }
                while ((object)ErrorEvent2 != ErrorEvent3);
            }
        }
        
        /// <summary>
        /// The list is held in w. Combine and Remove both return new delegates, so the exchange
        /// always compares against the exact snapshot reference.
        /// </summary>
        public event System.EventHandler ResetDC
        {
            add
            {
                System.EventHandler ResetDC2 = w;
                System.EventHandler ResetDC3;
                do
                {
                    ResetDC3 = ResetDC2;
                    System.EventHandler value2 = (System.EventHandler)System.Delegate.Combine(ResetDC3, value);
                    ResetDC2 = System.Threading.Interlocked.CompareExchange(ref w, value2, ResetDC3);
                }
                while ((object)ResetDC2 != ResetDC3);
            }
            remove
            {
                System.EventHandler ResetDC2 = w;
                System.EventHandler ResetDC3;
                do
                {
                    ResetDC3 = ResetDC2;
                    System.EventHandler value2 = (System.EventHandler)System.Delegate.Remove(ResetDC3, value);
                    ResetDC2 = System.Threading.Interlocked.CompareExchange(ref w, value2, ResetDC3);
                }
                while ((object)ResetDC2 != ResetDC3);
            }
        }
        
        /// <summary>
        /// The list is stored in z and uses the _IVSPrinterEvents_SavingDocEventHandler type.
        /// Combine rejects mixing delegate types, so only handlers of that type can join the list.
        /// </summary>
        public event _IVSPrinterEvents_SavingDocEventHandler SavingDoc
        {
            add
            {
                _IVSPrinterEvents_SavingDocEventHandler SavingDoc2 = z;
                _IVSPrinterEvents_SavingDocEventHandler SavingDoc3;
                do
                {
                    SavingDoc3 = SavingDoc2;
                    _IVSPrinterEvents_SavingDocEventHandler value2 = (_IVSPrinterEvents_SavingDocEventHandler)System.Delegate.Combine(SavingDoc3, value);
                    SavingDoc2 = System.Threading.Interlocked.CompareExchange(ref z, value2, SavingDoc3);
                }
                while ((object)SavingDoc2 != SavingDoc3);
            }
            remove
            {
                _IVSPrinterEvents_SavingDocEventHandler SavingDoc2 = z;
                _IVSPrinterEvents_SavingDocEventHandler SavingDoc3;
                do
                {
                    SavingDoc3 = SavingDoc2;
                    _IVSPrinterEvents_SavingDocEventHandler value2 = (_IVSPrinterEvents_SavingDocEventHandler)System.Delegate.Remove(SavingDoc3, value);
                    SavingDoc2 = System.Threading.Interlocked.CompareExchange(ref z, value2, SavingDoc3);
                }
                while ((object)SavingDoc2 != SavingDoc3);
            }
        }
        
        /// <summary>
        /// The list is stored in aa and uses the _IVSPrinterEvents_LoadingDocEventHandler type. The
        /// add and remove loops match those of every other event.
        /// </summary>
        public event _IVSPrinterEvents_LoadingDocEventHandler LoadingDoc
        {
            add
            {
                _IVSPrinterEvents_LoadingDocEventHandler LoadingDoc2 = aa;
                _IVSPrinterEvents_LoadingDocEventHandler LoadingDoc3;
                do
                {
                    LoadingDoc3 = LoadingDoc2;
                    _IVSPrinterEvents_LoadingDocEventHandler value2 = (_IVSPrinterEvents_LoadingDocEventHandler)System.Delegate.Combine(LoadingDoc3, value);
                    LoadingDoc2 = System.Threading.Interlocked.CompareExchange(ref aa, value2, LoadingDoc3);
                }
                while ((object)LoadingDoc2 != LoadingDoc3);
            }
            remove
            {
                _IVSPrinterEvents_LoadingDocEventHandler LoadingDoc2 = aa;
                _IVSPrinterEvents_LoadingDocEventHandler LoadingDoc3;
                do
                {
                    LoadingDoc3 = LoadingDoc2;
                    _IVSPrinterEvents_LoadingDocEventHandler value2 = (_IVSPrinterEvents_LoadingDocEventHandler)System.Delegate.Remove(LoadingDoc3, value);
                    LoadingDoc2 = System.Threading.Interlocked.CompareExchange(ref aa, value2, LoadingDoc3);
                }
                while ((object)LoadingDoc2 != LoadingDoc3);
            }
        }
        
        /// <summary>
        /// BeforeHeader, BeforeFooter, AfterHeader and AfterFooter keep their lists in ab, ac, ad
        /// and ae. Their locals carry an Event suffix that the public names do not.
        /// </summary>
        public event System.EventHandler BeforeHeader
        {
            add
            {
                System.EventHandler BeforeHeaderEvent2 = ab;
                System.EventHandler BeforeHeaderEvent3;
                do
                {
                    BeforeHeaderEvent3 = BeforeHeaderEvent2;
                    System.EventHandler value2 = (System.EventHandler)System.Delegate.Combine(BeforeHeaderEvent3, value);
                    BeforeHeaderEvent2 = System.Threading.Interlocked.CompareExchange(ref ab, value2, BeforeHeaderEvent3);
                }
                while ((object)BeforeHeaderEvent2 != BeforeHeaderEvent3);
            }
            remove
            {
                System.EventHandler BeforeHeaderEvent2 = ab;
                System.EventHandler BeforeHeaderEvent3;
                do
                {
                    BeforeHeaderEvent3 = BeforeHeaderEvent2;
                    System.EventHandler value2 = (System.EventHandler)System.Delegate.Remove(BeforeHeaderEvent3, value);
                    BeforeHeaderEvent2 = System.Threading.Interlocked.CompareExchange(ref ab, value2, BeforeHeaderEvent3);
                }
                while ((object)BeforeHeaderEvent2 != BeforeHeaderEvent3);
            }
        }
        
        /// <summary>
        /// The list is held in ac. Subscribing twice and unsubscribing once leaves one copy of the
        /// handler in ac.
        /// </summary>
        public event System.EventHandler BeforeFooter
        {
            add
            {
                System.EventHandler BeforeFooterEvent2 = ac;
                System.EventHandler BeforeFooterEvent3;
                do
                {
                    BeforeFooterEvent3 = BeforeFooterEvent2;
                    System.EventHandler value2 = (System.EventHandler)System.Delegate.Combine(BeforeFooterEvent3, value);
                    BeforeFooterEvent2 = System.Threading.Interlocked.CompareExchange(ref ac, value2, BeforeFooterEvent3);
                }
                while ((object)BeforeFooterEvent2 != BeforeFooterEvent3);
            }
            remove
            {
                System.EventHandler BeforeFooterEvent2 = ac;
                System.EventHandler BeforeFooterEvent3;
                do
                {
                    BeforeFooterEvent3 = BeforeFooterEvent2;
                    System.EventHandler value2 = (System.EventHandler)System.Delegate.Remove(BeforeFooterEvent3, value);
                    BeforeFooterEvent2 = System.Threading.Interlocked.CompareExchange(ref ac, value2, BeforeFooterEvent3);
                }
                while ((object)BeforeFooterEvent2 != BeforeFooterEvent3);
            }
        }
        
        /// <summary>
        /// The list is held in ad. Each accessor call changes only ad, through one successful
        /// exchange.
        /// </summary>
        public event System.EventHandler AfterHeader
        {
            add
            {
                System.EventHandler AfterHeaderEvent2 = ad;
                System.EventHandler AfterHeaderEvent3;
                do
                {
                    AfterHeaderEvent3 = AfterHeaderEvent2;
                    System.EventHandler value2 = (System.EventHandler)System.Delegate.Combine(AfterHeaderEvent3, value);
                    AfterHeaderEvent2 = System.Threading.Interlocked.CompareExchange(ref ad, value2, AfterHeaderEvent3);
                }
                while ((object)AfterHeaderEvent2 != AfterHeaderEvent3);
            }
            remove
            {
                System.EventHandler AfterHeaderEvent2 = ad;
                System.EventHandler AfterHeaderEvent3;
                do
                {
                    AfterHeaderEvent3 = AfterHeaderEvent2;
                    System.EventHandler value2 = (System.EventHandler)System.Delegate.Remove(AfterHeaderEvent3, value);
                    AfterHeaderEvent2 = System.Threading.Interlocked.CompareExchange(ref ad, value2, AfterHeaderEvent3);
                }
                while ((object)AfterHeaderEvent2 != AfterHeaderEvent3);
            }
        }
        
        /// <summary>
        /// The list is held in ae. When the last handler is removed, ae goes back to null.
        /// </summary>
        public event System.EventHandler AfterFooter
        {
            add
            {
                System.EventHandler AfterFooterEvent2 = ae;
                System.EventHandler AfterFooterEvent3;
                do
                {
                    AfterFooterEvent3 = AfterFooterEvent2;
                    System.EventHandler value2 = (System.EventHandler)System.Delegate.Combine(AfterFooterEvent3, value);
                    AfterFooterEvent2 = System.Threading.Interlocked.CompareExchange(ref ae, value2, AfterFooterEvent3);
                }
                while ((object)AfterFooterEvent2 != AfterFooterEvent3);
            }
            remove
            {
                System.EventHandler AfterFooterEvent2 = ae;
                System.EventHandler AfterFooterEvent3;
                do
                {
                    AfterFooterEvent3 = AfterFooterEvent2;
                    System.EventHandler value2 = (System.EventHandler)System.Delegate.Remove(AfterFooterEvent3, value);
                    AfterFooterEvent2 = System.Threading.Interlocked.CompareExchange(ref ae, value2, AfterFooterEvent3);
                }
                while ((object)AfterFooterEvent2 != AfterFooterEvent3);
            }
        }
        
        /// <summary>
        /// The list is held in af and uses the _IVSPrinterEvents_ReadyStateChangeEventHandler type.
        /// Its arguments come through that type, not through EventArgs.
        /// </summary>
        public event _IVSPrinterEvents_ReadyStateChangeEventHandler ReadyStateChange
        {
            add
            {
                _IVSPrinterEvents_ReadyStateChangeEventHandler ReadyStateChange2 = af;
                _IVSPrinterEvents_ReadyStateChangeEventHandler ReadyStateChange3;
                do
                {
                    ReadyStateChange3 = ReadyStateChange2;
                    _IVSPrinterEvents_ReadyStateChangeEventHandler value2 = (_IVSPrinterEvents_ReadyStateChangeEventHandler)System.Delegate.Combine(ReadyStateChange3, value);
                    ReadyStateChange2 = System.Threading.Interlocked.CompareExchange(ref af, value2, ReadyStateChange3);
                }
                while ((object)ReadyStateChange2 != ReadyStateChange3);
            }
            remove
            {
                _IVSPrinterEvents_ReadyStateChangeEventHandler ReadyStateChange2 = af;
                _IVSPrinterEvents_ReadyStateChangeEventHandler ReadyStateChange3;
                do
                {
                    ReadyStateChange3 = ReadyStateChange2;
                    _IVSPrinterEvents_ReadyStateChangeEventHandler value2 = (_IVSPrinterEvents_ReadyStateChangeEventHandler)System.Delegate.Remove(ReadyStateChange3, value);
                    ReadyStateChange2 = System.Threading.Interlocked.CompareExchange(ref af, value2, ReadyStateChange3);
                }
                while ((object)ReadyStateChange2 != ReadyStateChange3);
            }
        }
        
        /// <summary>
        /// BeforeUserZoom (ag), BeforeUserPage (ai) and BeforeUserScroll (ak) have their own
        /// handler types. AfterUserZoom (ah) and AfterUserPage (aj) are plain EventHandler events.
        /// </summary>
        public event _IVSPrinterEvents_BeforeUserZoomEventHandler BeforeUserZoom
        {
            add
            {
                _IVSPrinterEvents_BeforeUserZoomEventHandler BeforeUserZoom2 = ag;
                _IVSPrinterEvents_BeforeUserZoomEventHandler BeforeUserZoom3;
                do
                {
                    BeforeUserZoom3 = BeforeUserZoom2;
                    _IVSPrinterEvents_BeforeUserZoomEventHandler value2 = (_IVSPrinterEvents_BeforeUserZoomEventHandler)System.Delegate.Combine(BeforeUserZoom3, value);
                    BeforeUserZoom2 = System.Threading.Interlocked.CompareExchange(ref ag, value2, BeforeUserZoom3);
                }
                while ((object)BeforeUserZoom2 != BeforeUserZoom3);
            }
            remove
            {
                _IVSPrinterEvents_BeforeUserZoomEventHandler BeforeUserZoom2 = ag;
                _IVSPrinterEvents_BeforeUserZoomEventHandler BeforeUserZoom3;
                do
                {
                    BeforeUserZoom3 = BeforeUserZoom2;
                    _IVSPrinterEvents_BeforeUserZoomEventHandler value2 = (_IVSPrinterEvents_BeforeUserZoomEventHandler)System.Delegate.Remove(BeforeUserZoom3, value);
                    BeforeUserZoom2 = System.Threading.Interlocked.CompareExchange(ref ag, value2, BeforeUserZoom3);
                }
                while ((object)BeforeUserZoom2 != BeforeUserZoom3);
            }
        }
        
        /// <summary>
        /// The list is held in ah. A null value passed to add or remove leaves ah's contents as
        /// they were.
        /// </summary>
        public event System.EventHandler AfterUserZoom
        {
            add
            {
                System.EventHandler AfterUserZoomEvent2 = ah;
                System.EventHandler AfterUserZoomEvent3;
                do
                {
                    AfterUserZoomEvent3 = AfterUserZoomEvent2;
                    System.EventHandler value2 = (System.EventHandler)System.Delegate.Combine(AfterUserZoomEvent3, value);
                    AfterUserZoomEvent2 = System.Threading.Interlocked.CompareExchange(ref ah, value2, AfterUserZoomEvent3);
                }
                while ((object)AfterUserZoomEvent2 != AfterUserZoomEvent3);
            }
            remove
            {
                System.EventHandler AfterUserZoomEvent2 = ah;
                System.EventHandler AfterUserZoomEvent3;
                do
                {
                    AfterUserZoomEvent3 = AfterUserZoomEvent2;
                    System.EventHandler value2 = (System.EventHandler)System.Delegate.Remove(AfterUserZoomEvent3, value);
                    AfterUserZoomEvent2 = System.Threading.Interlocked.CompareExchange(ref ah, value2, AfterUserZoomEvent3);
                }
                while ((object)AfterUserZoomEvent2 != AfterUserZoomEvent3);
            }
        }
        
        /// <summary>
        /// The list is held in ai and uses the _IVSPrinterEvents_BeforeUserPageEventHandler type.
        /// </summary>
        public event _IVSPrinterEvents_BeforeUserPageEventHandler BeforeUserPage
        {
            add
            {
                _IVSPrinterEvents_BeforeUserPageEventHandler BeforeUserPage2 = ai;
                _IVSPrinterEvents_BeforeUserPageEventHandler BeforeUserPage3;
                do
                {
                    BeforeUserPage3 = BeforeUserPage2;
                    _IVSPrinterEvents_BeforeUserPageEventHandler value2 = (_IVSPrinterEvents_BeforeUserPageEventHandler)System.Delegate.Combine(BeforeUserPage3, value);
                    BeforeUserPage2 = System.Threading.Interlocked.CompareExchange(ref ai, value2, BeforeUserPage3);
                }
                while ((object)BeforeUserPage2 != BeforeUserPage3);
            }
            remove
            {
                _IVSPrinterEvents_BeforeUserPageEventHandler BeforeUserPage2 = ai;
                _IVSPrinterEvents_BeforeUserPageEventHandler BeforeUserPage3;
                do
                {
                    BeforeUserPage3 = BeforeUserPage2;
                    _IVSPrinterEvents_BeforeUserPageEventHandler value2 = (_IVSPrinterEvents_BeforeUserPageEventHandler)System.Delegate.Remove(BeforeUserPage3, value);
                    BeforeUserPage2 = System.Threading.Interlocked.CompareExchange(ref ai, value2, BeforeUserPage3);
                }
                while ((object)BeforeUserPage2 != BeforeUserPage3);
            }
        }
        
        /// <summary>
        /// The list is held in aj. If two threads subscribe at once, one exchange fails, that
        /// thread retries, and both handlers end up in aj.
        /// </summary>
        public event System.EventHandler AfterUserPage
        {
            add
            {
                System.EventHandler AfterUserPageEvent2 = aj;
                System.EventHandler AfterUserPageEvent3;
                do
                {
                    AfterUserPageEvent3 = AfterUserPageEvent2;
                    System.EventHandler value2 = (System.EventHandler)System.Delegate.Combine(AfterUserPageEvent3, value);
                    AfterUserPageEvent2 = System.Threading.Interlocked.CompareExchange(ref aj, value2, AfterUserPageEvent3);
                }
                while ((object)AfterUserPageEvent2 != AfterUserPageEvent3);
            }
            remove
            {
                System.EventHandler AfterUserPageEvent2 = aj;
                System.EventHandler AfterUserPageEvent3;
                do
                {
                    AfterUserPageEvent3 = AfterUserPageEvent2;
                    System.EventHandler value2 = (System.EventHandler)System.Delegate.Remove(AfterUserPageEvent3, value);
                    AfterUserPageEvent2 = System.Threading.Interlocked.CompareExchange(ref aj, value2, AfterUserPageEvent3);
                }
                while ((object)AfterUserPageEvent2 != AfterUserPageEvent3);
            }
        }
        
        /// <summary>
        /// The list is held in ak and uses the _IVSPrinterEvents_BeforeUserScrollEventHandler type.
        /// This is the last event accessor before the method wrappers.
        /// </summary>
        public event _IVSPrinterEvents_BeforeUserScrollEventHandler BeforeUserScroll
        {
            add
            {
                _IVSPrinterEvents_BeforeUserScrollEventHandler BeforeUserScroll2 = ak;
                _IVSPrinterEvents_BeforeUserScrollEventHandler BeforeUserScroll3;
                do
                {
                    BeforeUserScroll3 = BeforeUserScroll2;
                    _IVSPrinterEvents_BeforeUserScrollEventHandler value2 = (_IVSPrinterEvents_BeforeUserScrollEventHandler)System.Delegate.Combine(BeforeUserScroll3, value);
                    BeforeUserScroll2 = System.Threading.Interlocked.CompareExchange(ref ak, value2, BeforeUserScroll3);
                }
                while ((object)BeforeUserScroll2 != BeforeUserScroll3);
            }
            remove
            {
                _IVSPrinterEvents_BeforeUserScrollEventHandler BeforeUserScroll2 = ak;
                _IVSPrinterEvents_BeforeUserScrollEventHandler BeforeUserScroll3;
                do
                {
                    BeforeUserScroll3 = BeforeUserScroll2;
                    _IVSPrinterEvents_BeforeUserScrollEventHandler value2 = (_IVSPrinterEvents_BeforeUserScrollEventHandler)System.Delegate.Remove(BeforeUserScroll3, value);
                    BeforeUserScroll2 = System.Threading.Interlocked.CompareExchange(ref ak, value2, BeforeUserScroll3);
                }
                while ((object)BeforeUserScroll2 != BeforeUserScroll3);
            }
        }
        
        /// <summary>
        /// Every method here first checks ocx. While ocx is null, the call throws
        /// InvalidActiveXStateException carrying the member name and MethodInvoke, rather than a
        /// NullReferenceException.
        /// </summary>
        public virtual void Clear()
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("Clear", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This is a direct call on ocx, so any exception it throws reaches the caller
            // unwrapped.
            this.ocx.Clear();
        }
        
        /// <summary>
        /// This two-argument form passes left and top and sends right and bottom as Missing.Value,
        /// so the interface method treats them as omitted optional arguments.
        /// </summary>
        public virtual void ScrollIntoView(object left, object top)
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("ScrollIntoView", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // The array length must equal the parameter count of IVSPrinter.ScrollIntoView, which
            // is four. Otherwise Invoke throws TargetParameterCountException.
            object[] paramsArray = new object[4];
            paramsArray[0] = left;
            paramsArray[1] = top;
            // Missing.Value, not null, marks an argument as left out. Passing null would hand the
            // method an actual null value for right and bottom.
            paramsArray[2] = System.Reflection.Missing.Value;
            paramsArray[3] = System.Reflection.Missing.Value;
            System.Type targetType = typeof(VSPrinter8Lib.IVSPrinter);
            // The method is looked up by name on IVSPrinter on every call. No lookup result is
            // cached between calls.
            System.Reflection.MethodInfo methodInfo = targetType.GetMethod("ScrollIntoView");
            // Because the call goes through reflection, an exception thrown by the control arrives
            // wrapped in TargetInvocationException. In the four-argument overload, the same
            // exception surfaces directly.
            methodInfo.Invoke(ocx, paramsArray);
        }
        
        /// <summary>
        /// The arguments are typed object, so a caller can pass Missing.Value for any of them. The
        /// call then behaves like an overload that omits that argument.
        /// </summary>
        public virtual void ScrollIntoView(object left, object top, object right, object bottom)
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("ScrollIntoView", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.ScrollIntoView(left, top, right, bottom);
        }
        
        /// <summary>
        /// This one-argument form searches for text and sends the other four parameters as
        /// Missing.Value, so the method's own defaults apply to them.
        /// </summary>
        public virtual int get_FindText(string text)
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("get_FindText", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // There are five slots, matching get_FindText's parameters in the order text,
            // caseSensitive, startPage, endPage, startY.
            object[] paramsArray = new object[5];
            paramsArray[0] = text;
            paramsArray[1] = System.Reflection.Missing.Value;
            paramsArray[2] = System.Reflection.Missing.Value;
            paramsArray[3] = System.Reflection.Missing.Value;
            paramsArray[4] = System.Reflection.Missing.Value;
            System.Type targetType = typeof(VSPrinter8Lib.IVSPrinter);
            System.Reflection.MethodInfo methodInfo = targetType.GetMethod("get_FindText");
            object returnItem = methodInfo.Invoke(ocx, paramsArray);
            // The cast unboxes returnItem, so it must be a boxed int. Any other type throws
            // InvalidCastException, and null throws NullReferenceException.
            int returnValue = ((int)(returnItem));
            return returnValue;
        }
        
        /// <summary>
        /// The full form passes every argument straight to ocx and returns its int result
        /// unchanged. An exception from ocx reaches the caller without the
        /// TargetInvocationException wrapper that the one-argument form adds.
        /// </summary>
        public virtual int get_FindText(string text, object caseSensitive, object startPage, object endPage, object startY)
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("get_FindText", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            int returnValue = this.ocx.get_FindText(text, caseSensitive, startPage, endPage, startY);
            return returnValue;
        }
    }
}
