/*
 * Connects a hosted ActiveX printer control to .NET code in both directions. Outgoing calls go
 * through the wrapper methods: each checks that ocx is set and then forwards to the COM interface.
 * Incoming events go through AxVSPrinterEventMulticaster. Once CreateSink registers it with the
 * control's connection point, each COM event becomes a call on the multicaster. The multicaster
 * packs the arguments into an event object, calls the matching Raise method on its AxVSPrinter,
 * and copies any by-ref fields back so handlers can change what the control receives. CreateSink
 * needs ocx already set by AttachInterfaces, and DetachSink undoes the connection through the
 * cookie CreateSink stored.
 */
using System;
using System.Windows.Forms;
using System.Runtime.InteropServices;
namespace AxVSPrinter8Lib
{
    public partial class AxVSPrinter : AxHost
    {
        /// <summary>
        /// Starts a document on the control. When ocx is null it throws
        /// InvalidActiveXStateException naming this method, rather than letting a
        /// NullReferenceException escape.
        /// </summary>
        public virtual void StartDoc()
        {
            if (ocx == null)
            {
                // The member name and MethodInvoke kind go into the exception so the message says
                // which call was made on an unready control; every wrapper here repeats this
                // pattern with its own name.
                throw new AxHost.InvalidActiveXStateException("StartDoc", AxHost.ActiveXInvokeKind.MethodInvoke);
            }

            ocx.StartDoc();
        }

        /// <summary>
        /// Forwards the query for one paper-size setting and returns the control's bool unchanged;
        /// what true or false means is decided by the control, not here.
        /// </summary>
        public virtual bool get_PaperSizes(VSPrinter8Lib.PaperSizeSettings paperSize)
        {
            if (ocx == null)
            {
                throw new AxHost.InvalidActiveXStateException("get_PaperSizes", AxHost.ActiveXInvokeKind.MethodInvoke);
            }

            bool result = ocx.get_PaperSizes(paperSize);
            return result;
        }

        public virtual bool get_PaperBins(VSPrinter8Lib.PaperBinSettings paperBin)
        {
            if (ocx == null)
            {
                throw new AxHost.InvalidActiveXStateException("get_PaperBins", AxHost.ActiveXInvokeKind.MethodInvoke);
            }

            bool result = ocx.get_PaperBins(paperBin);
            return result;
        }

        /// <summary>
        /// i arrives by value but is passed by ref to the COM call, so the control works on this
        /// method's own copy. If the caller passes 2, the caller still holds 2 afterwards, whatever
        /// the control writes to i.
        /// </summary>
        public virtual string get_Devices(short i)
        {
            if (ocx == null)
            {
                throw new AxHost.InvalidActiveXStateException("get_Devices", AxHost.ActiveXInvokeKind.MethodInvoke);
            }

            string result = ocx.get_Devices(ref i);
            return result;
        }

        /// <summary>
        /// Same copy rule as get_Devices: the ref argument is the local parameter, so the caller's
        /// index is never changed by the control.
        /// </summary>
        public virtual string get_Ports(short i)
        {
            if (ocx == null)
            {
                throw new AxHost.InvalidActiveXStateException("get_Ports", AxHost.ActiveXInvokeKind.MethodInvoke);
            }

            string result = ocx.get_Ports(ref i);
            return result;
        }

        public virtual void About()
        {
            if (ocx == null)
            {
                throw new AxHost.InvalidActiveXStateException("About", AxHost.ActiveXInvokeKind.MethodInvoke);
            }

            ocx.About();
        }

        /// <summary>
        /// Declared virtual rather than override, so it hides Control.Refresh. A call made through
        /// a Control-typed reference runs the base method and does not reach the control.
        /// </summary>
        public virtual void Refresh()
        {
            if (ocx == null)
            {
                throw new AxHost.InvalidActiveXStateException("Refresh", AxHost.ActiveXInvokeKind.MethodInvoke);
            }

            ocx.Refresh();
        }

        /// <summary>
        /// Registers a new multicaster as the sink for the control's _IVSPrinterEvents connection
        /// point and keeps the returned cookie for DetachSink. Any exception, such as one from a
        /// null ocx, is caught and discarded, so the host keeps running without events and cookie
        /// is not assigned by this call.
        /// </summary>
        protected override void CreateSink()
        {
            try
            {
                // The multicaster is built before the cookie and holds this control as parent, so
                // every event the connection delivers is routed back to this instance's Raise
                // methods.
                eventMulticaster = new AxVSPrinterEventMulticaster(this);
                cookie = new AxHost.ConnectionPointCookie(ocx, eventMulticaster, typeof(VSPrinter8Lib._IVSPrinterEvents));
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Disconnects the sink that CreateSink registered. If cookie was never assigned, the null
        /// dereference is caught by the same empty handler as any error from Disconnect itself.
        /// </summary>
        protected override void DetachSink()
        {
            try
            {
                cookie.Disconnect();
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Casts the raw COM object from AxHost.GetOcx to IVSPrinter and stores it as ocx, the
        /// reference every wrapper checks and calls. If the cast throws, ocx keeps its previous
        /// value, and wrappers then throw InvalidActiveXStateException while it is null.
        /// </summary>
        protected override void AttachInterfaces()
        {
            try
            {
                ocx = (VSPrinter8Lib.IVSPrinter)GetOcx();
            }
            catch (Exception)
            {
            }
        }

        #region Event Routines

        /// <summary>
        /// Invoked by the multicaster for the scroll-finished event. The null check turns raising
        /// into a no-op when the field is unset, and any handlers run inside the multicaster's call
        /// before it returns to the control.
        /// </summary>
        internal void RaiseOnAfterUserScroll(object sender, EventArgs e)
        {
            if (a != null)
            {
                a(sender, e);
            }
        }
        /// <summary>
        /// Handlers get the very object the multicaster built, so edits to e.text or e.keepFiring
        /// are read back after this returns and handed to the control.
        /// </summary>
        internal void RaiseOnBeforeTableCell(object sender, _IVSPrinterEvents_BeforeTableCellEvent e)
        {
            if (b != null)
            {
                b(sender, e);
            }
        }
        /// <summary>
        /// The cell bounds left, top, right and bottom are only reported. Of all the fields, only
        /// text and keepFiring are copied back to the control.
        /// </summary>
        internal void RaiseOnAfterTableCell(object sender, _IVSPrinterEvents_AfterTableCellEvent e)
        {
            if (c != null)
            {
                c(sender, e);
            }
        }
        /// <summary>
        /// A handler can set e.pagesX, and the multicaster writes that value back to the control's
        /// ref argument.
        /// </summary>
        internal void RaiseOnLayoutThumbnails(object sender, _IVSPrinterEvents_LayoutThumbnailsEvent e)
        {
            if (d != null)
            {
                d(sender, e);
            }
        }
        /// <summary>
        /// e.link and e.cancel are copied back after handlers run, while e.clicked is input only.
        /// </summary>
        internal void RaiseOnMouseLink(object sender, _IVSPrinterEvents_MouseLinkEvent e)
        {
            if (f != null)
            {
                f(sender, e);
            }
        }
        internal void RaiseOnClickEvent(object sender, EventArgs e)
        {
            if (g != null)
            {
                g(sender, e);
            }
        }
        internal void RaiseOnDblClick(object sender, EventArgs e)
        {
            if (h != null)
            {
                h(sender, e);
            }
        }
        /// <summary>
        /// The multicaster copies nothing back for mouse events, so changing e here has no effect
        /// on the control; the same holds for the move and up events below.
        /// </summary>
        internal void RaiseOnMouseDownEvent(object sender, _IVSPrinterEvents_MouseDownEvent e)
        {
            if (j != null)
            {
                j(sender, e);
            }
        }
        internal void RaiseOnMouseMoveEvent(object sender, _IVSPrinterEvents_MouseMoveEvent e)
        {
            if (k != null)
            {
                k(sender, e);
            }
        }
        internal void RaiseOnMouseUpEvent(object sender, _IVSPrinterEvents_MouseUpEvent e)
        {
            if (l != null)
            {
                l(sender, e);
            }
        }
        /// <summary>
        /// e.keyCode is copied back and e.shift is not. If a handler sets e.keyCode to 0, the
        /// control's ref argument becomes 0.
        /// </summary>
        internal void RaiseOnKeyDownEvent(object sender, _IVSPrinterEvents_KeyDownEvent e)
        {
            if (m != null)
            {
                m(sender, e);
            }
        }
        /// <summary>
        /// e.keyAscii is written back to the control, so a handler can replace or clear the typed
        /// character code.
        /// </summary>
        internal void RaiseOnKeyPressEvent(object sender, _IVSPrinterEvents_KeyPressEvent e)
        {
            if (n != null)
            {
                n(sender, e);
            }
        }
        internal void RaiseOnKeyUpEvent(object sender, _IVSPrinterEvents_KeyUpEvent e)
        {
            if (o != null)
            {
                o(sender, e);
            }
        }
        /// <summary>
        /// Raised for the control's StartDoc event, which is separate from the StartDoc method
        /// above that calls into the control.
        /// </summary>
        internal void RaiseOnStartDocEvent(object sender, EventArgs e)
        {
            if (p != null)
            {
                p(sender, e);
            }
        }
        internal void RaiseOnNewLine(object sender, EventArgs e)
        {
            if (q != null)
            {
                q(sender, e);
            }
        }
        internal void RaiseOnNewColumnEvent(object sender, EventArgs e)
        {
            if (r != null)
            {
                r(sender, e);
            }
        }
        internal void RaiseOnNewPageEvent(object sender, EventArgs e)
        {
            if (s != null)
            {
                s(sender, e);
            }
        }
        internal void RaiseOnEndPage(object sender, EventArgs e)
        {
            if (t != null)
            {
                t(sender, e);
            }
        }
        internal void RaiseOnEndDocEvent(object sender, EventArgs e)
        {
            if (u != null)
            {
                u(sender, e);
            }
        }
        /// <summary>
        /// Carries only an empty EventArgs, so no error detail passes through this path.
        /// </summary>
        internal void RaiseOnErrorEvent(object sender, EventArgs e)
        {
            if (v != null)
            {
                v(sender, e);
            }
        }
        internal void RaiseOnResetDC(object sender, EventArgs e)
        {
            if (w != null)
            {
                w(sender, e);
            }
        }
        /// <summary>
        /// Only e.cancel is copied back; page and of are reported to handlers and not returned.
        /// </summary>
        internal void RaiseOnSavingDoc(object sender, _IVSPrinterEvents_SavingDocEvent e)
        {
            if (z != null)
            {
                z(sender, e);
            }
        }
        internal void RaiseOnLoadingDoc(object sender, _IVSPrinterEvents_LoadingDocEvent e)
        {
            if (aa != null)
            {
                aa(sender, e);
            }
        }
        internal void RaiseOnBeforeHeader(object sender, EventArgs e)
        {
            if (ab != null)
            {
                ab(sender, e);
            }
        }
        internal void RaiseOnBeforeFooter(object sender, EventArgs e)
        {
            if (ac != null)
            {
                ac(sender, e);
            }
        }
        internal void RaiseOnAfterHeader(object sender, EventArgs e)
        {
            if (ad != null)
            {
                ad(sender, e);
            }
        }
        internal void RaiseOnAfterFooter(object sender, EventArgs e)
        {
            if (ae != null)
            {
                ae(sender, e);
            }
        }
        /// <summary>
        /// readyState flows one way, from the control to handlers; nothing is written back.
        /// </summary>
        internal void RaiseOnReadyStateChange(object sender, _IVSPrinterEvents_ReadyStateChangeEvent e)
        {
            if (af != null)
            {
                af(sender, e);
            }
        }
        /// <summary>
        /// e.newZoom is copied back. If the control proposes 100 and a handler sets e.newZoom to
        /// 50, the control receives 50.
        /// </summary>
        internal void RaiseOnBeforeUserZoom(object sender, _IVSPrinterEvents_BeforeUserZoomEvent e)
        {
            if (ag != null)
            {
                ag(sender, e);
            }
        }
        internal void RaiseOnAfterUserZoom(object sender, EventArgs e)
        {
            if (ah != null)
            {
                ah(sender, e);
            }
        }
        /// <summary>
        /// e.newPage is written back, so a handler can redirect the page change to another page
        /// number.
        /// </summary>
        internal void RaiseOnBeforeUserPage(object sender, _IVSPrinterEvents_BeforeUserPageEvent e)
        {
            if (ai != null)
            {
                ai(sender, e);
            }
        }
        internal void RaiseOnAfterUserPage(object sender, EventArgs e)
        {
            if (aj != null)
            {
                aj(sender, e);
            }
        }
        /// <summary>
        /// e.cancel is copied back, which lets a handler set it to true before the scroll proceeds.
        /// </summary>
        internal void RaiseOnBeforeUserScroll(object sender, _IVSPrinterEvents_BeforeUserScrollEvent e)
        {
            if (ak != null)
            {
                ak(sender, e);
            }
        }

        #endregion
    }

    /// <summary>
    /// Argument object with public writable fields, because the multicaster reads text and
    /// keepFiring back after handlers run. row and col are passed in but never returned to the
    /// control.
    /// </summary>
    public class _IVSPrinterEvents_BeforeTableCellEvent
    {
        public int row;
        public int col;
        public string text;
        public bool keepFiring;

        public _IVSPrinterEvents_BeforeTableCellEvent(int row, int col, string text, bool keepFiring)
        {
            this.row = row;
            this.col = col;
            this.text = text;
            this.keepFiring = keepFiring;
        }
    }

    /// <summary>
    /// Holds the cell position and its four bounds as reported by the control. Only text and
    /// keepFiring are read back by the multicaster.
    /// </summary>
    public class _IVSPrinterEvents_AfterTableCellEvent
    {
        public int row;
        public int col;
        public double left;
        public double top;
        public double right;
        public double bottom;
        public string text;
        public bool keepFiring;

        public _IVSPrinterEvents_AfterTableCellEvent(int row, int col, double left, double top, double right, double bottom, string text, bool keepFiring)
        {
            this.row = row;
            this.col = col;
            this.left = left;
            this.top = top;
            this.right = right;
            this.bottom = bottom;
            this.text = text;
            this.keepFiring = keepFiring;
        }
    }

    /// <summary>
    /// Its single field is read back after handlers run, so its value on return is what the control
    /// gets.
    /// </summary>
    public class _IVSPrinterEvents_LayoutThumbnailsEvent
    {
        public short pagesX;

        public _IVSPrinterEvents_LayoutThumbnailsEvent(short pagesX)
        {
            this.pagesX = pagesX;
        }
    }

    /// <summary>
    /// cancel is a short here, while the other cancel fields in this file are bool; this type
    /// follows the MouseLink COM signature it is filled from.
    /// </summary>
    public class _IVSPrinterEvents_MouseLinkEvent
    {
        public string link;
        public bool clicked;
        public short cancel;

        public _IVSPrinterEvents_MouseLinkEvent(string link, bool clicked, short cancel)
        {
            this.link = link;
            this.clicked = clicked;
            this.cancel = cancel;
        }
    }

    /// <summary>
    /// Values flow only from the control. The multicaster never reads these fields back, and the
    /// move and up types below share this field set and rule.
    /// </summary>
    public class _IVSPrinterEvents_MouseDownEvent
    {
        public short button;
        public short shift;
        public float x;
        public float y;

        public _IVSPrinterEvents_MouseDownEvent(short button, short shift, float x, float y)
        {
            this.button = button;
            this.shift = shift;
            this.x = x;
            this.y = y;
        }
    }

    public class _IVSPrinterEvents_MouseMoveEvent
    {
        public short button;
        public short shift;
        public float x;
        public float y;

        public _IVSPrinterEvents_MouseMoveEvent(short button, short shift, float x, float y)
        {
            this.button = button;
            this.shift = shift;
            this.x = x;
            this.y = y;
        }
    }

    public class _IVSPrinterEvents_MouseUpEvent
    {
        public short button;
        public short shift;
        public float x;
        public float y;

        public _IVSPrinterEvents_MouseUpEvent(short button, short shift, float x, float y)
        {
            this.button = button;
            this.shift = shift;
            this.x = x;
            this.y = y;
        }
    }

    /// <summary>
    /// keyCode is read back after handlers run; shift is input only.
    /// </summary>
    public class _IVSPrinterEvents_KeyDownEvent
    {
        public short keyCode;
        public short shift;

        public _IVSPrinterEvents_KeyDownEvent(short keyCode, short shift)
        {
            this.keyCode = keyCode;
            this.shift = shift;
        }
    }

    /// <summary>
    /// keyAscii is the one field and is copied back to the control's ref argument.
    /// </summary>
    public class _IVSPrinterEvents_KeyPressEvent
    {
        public short keyAscii;

        public _IVSPrinterEvents_KeyPressEvent(short keyAscii)
        {
            this.keyAscii = keyAscii;
        }
    }

    public class _IVSPrinterEvents_KeyUpEvent
    {
        public short keyCode;
        public short shift;

        public _IVSPrinterEvents_KeyUpEvent(short keyCode, short shift)
        {
            this.keyCode = keyCode;
            this.shift = shift;
        }
    }

    /// <summary>
    /// page and of are reported only; cancel is the field the multicaster returns to the control.
    /// LoadingDoc below follows the same rule.
    /// </summary>
    public class _IVSPrinterEvents_SavingDocEvent
    {
        public short page;
        public short of;
        public bool cancel;

        public _IVSPrinterEvents_SavingDocEvent(short page, short of, bool cancel)
        {
            this.page = page;
            this.of = of;
            this.cancel = cancel;
        }
    }

    public class _IVSPrinterEvents_LoadingDocEvent
    {
        public short page;
        public short of;
        public bool cancel;

        public _IVSPrinterEvents_LoadingDocEvent(short page, short of, bool cancel)
        {
            this.page = page;
            this.of = of;
            this.cancel = cancel;
        }
    }

    /// <summary>
    /// Informational only: ReadyStateChange takes readyState by value, so nothing can flow back.
    /// </summary>
    public class _IVSPrinterEvents_ReadyStateChangeEvent
    {
        public int readyState;

        public _IVSPrinterEvents_ReadyStateChangeEvent(int readyState)
        {
            this.readyState = readyState;
        }
    }

    /// <summary>
    /// newZoom is read back after handlers run, so setting it changes the zoom the control
    /// receives.
    /// </summary>
    public class _IVSPrinterEvents_BeforeUserZoomEvent
    {
        public short newZoom;

        public _IVSPrinterEvents_BeforeUserZoomEvent(short newZoom)
        {
            this.newZoom = newZoom;
        }
    }

    /// <summary>
    /// newPage is read back after handlers run, replacing the page number proposed by the control.
    /// </summary>
    public class _IVSPrinterEvents_BeforeUserPageEvent
    {
        public short newPage;

        public _IVSPrinterEvents_BeforeUserPageEvent(short newPage)
        {
            this.newPage = newPage;
        }
    }

    /// <summary>
    /// cancel starts with the control's value and is returned to it after handlers run.
    /// </summary>
    public class _IVSPrinterEvents_BeforeUserScrollEvent
    {
        public bool cancel;

        public _IVSPrinterEvents_BeforeUserScrollEvent(bool cancel)
        {
            this.cancel = cancel;
        }
    }

    /// <summary>
    /// ClassInterfaceType.None stops COM from getting a generated class interface, so the object is
    /// seen only through _IVSPrinterEvents, the interface CreateSink passes to
    /// ConnectionPointCookie.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    public class AxVSPrinterEventMulticaster : VSPrinter8Lib._IVSPrinterEvents
    {
        private AxVSPrinter parent;
        /// <summary>
        /// parent must not be null: every event method dereferences it without a check.
        /// </summary>
        public AxVSPrinterEventMulticaster(AxVSPrinter parent)
        {
            this.parent = parent;
        }

        #region Event Routines
        /// <summary>
        /// Wraps the parameterless COM event in a new EventArgs and raises it with parent as
        /// sender, so handlers see the AxVSPrinter rather than the multicaster.
        /// </summary>
        public virtual void AfterUserScroll()
        {
            System.EventArgs e = new System.EventArgs();
            parent.RaiseOnAfterUserScroll((object)parent, e);
        }
        /// <summary>
        /// Copy-in, copy-out: the ref values go into e, handlers run, and e's values are written
        /// back to the ref parameters the COM caller reads on return. Text "abc" changed by a
        /// handler to "ABC" reaches the control as "ABC".
        /// </summary>
        public virtual void BeforeTableCell(int row, int col, ref string text, ref bool keepFiring)
        {
            _IVSPrinterEvents_BeforeTableCellEvent e = new _IVSPrinterEvents_BeforeTableCellEvent(row, col, text, keepFiring);
            parent.RaiseOnBeforeTableCell((object)parent, e);
            // The write-back must follow the Raise call; placed earlier, handler edits would never
            // reach the control.
            text = e.text;
            keepFiring = e.keepFiring;
        }
        public virtual void AfterTableCell(int row, int col, double left, double top, double right, double bottom, ref string text, ref bool keepFiring)
        {
            _IVSPrinterEvents_AfterTableCellEvent e = new _IVSPrinterEvents_AfterTableCellEvent(row, col, left, top, right, bottom, text, keepFiring);
            parent.RaiseOnAfterTableCell((object)parent, e);
            text = e.text;
            keepFiring = e.keepFiring;
        }
        /// <summary>
        /// pagesX follows the same copy-in, copy-out pattern as the table-cell events.
        /// </summary>
        public virtual void LayoutThumbnails(ref short pagesX)
        {
            _IVSPrinterEvents_LayoutThumbnailsEvent e = new _IVSPrinterEvents_LayoutThumbnailsEvent(pagesX);
            parent.RaiseOnLayoutThumbnails((object)parent, e);
            pagesX = e.pagesX;
        }
        /// <summary>
        /// clicked is by value, so only link and cancel are written back to the control.
        /// </summary>
        public virtual void MouseLink(ref string link, bool clicked, ref short cancel)
        {
            _IVSPrinterEvents_MouseLinkEvent e = new _IVSPrinterEvents_MouseLinkEvent(link, clicked, cancel);
            parent.RaiseOnMouseLink((object)parent, e);
            link = e.link;
            cancel = e.cancel;
        }
        public virtual void Click()
        {
            System.EventArgs e = new System.EventArgs();
            parent.RaiseOnClickEvent((object)parent, e);
        }
        public virtual void DblClick()
        {
            System.EventArgs e = new System.EventArgs();
            parent.RaiseOnDblClick((object)parent, e);
        }
        /// <summary>
        /// None of the parameters are ref, so the event object is one-way and handler changes are
        /// dropped.
        /// </summary>
        public virtual void MouseDown(short button, short shift, float x, float y)
        {
            _IVSPrinterEvents_MouseDownEvent e = new _IVSPrinterEvents_MouseDownEvent(button, shift, x, y);
            parent.RaiseOnMouseDownEvent((object)parent, e);
        }
        public virtual void MouseMove(short button, short shift, float x, float y)
        {
            _IVSPrinterEvents_MouseMoveEvent e = new _IVSPrinterEvents_MouseMoveEvent(button, shift, x, y);
            parent.RaiseOnMouseMoveEvent((object)parent, e);
        }
        public virtual void MouseUp(short button, short shift, float x, float y)
        {
            _IVSPrinterEvents_MouseUpEvent e = new _IVSPrinterEvents_MouseUpEvent(button, shift, x, y);
            parent.RaiseOnMouseUpEvent((object)parent, e);
        }
        /// <summary>
        /// keyCode is ref and written back; shift is by value and only reported.
        /// </summary>
        public virtual void KeyDown(ref short keyCode, short shift)
        {
            _IVSPrinterEvents_KeyDownEvent e = new _IVSPrinterEvents_KeyDownEvent(keyCode, shift);
            parent.RaiseOnKeyDownEvent((object)parent, e);
            keyCode = e.keyCode;
        }
        /// <summary>
        /// keyAscii is ref, so the value a handler leaves in e.keyAscii replaces the control's
        /// argument.
        /// </summary>
        public virtual void KeyPress(ref short keyAscii)
        {
            _IVSPrinterEvents_KeyPressEvent e = new _IVSPrinterEvents_KeyPressEvent(keyAscii);
            parent.RaiseOnKeyPressEvent((object)parent, e);
            keyAscii = e.keyAscii;
        }
        public virtual void KeyUp(ref short keyCode, short shift)
        {
            _IVSPrinterEvents_KeyUpEvent e = new _IVSPrinterEvents_KeyUpEvent(keyCode, shift);
            parent.RaiseOnKeyUpEvent((object)parent, e);
            keyCode = e.keyCode;
        }
        /// <summary>
        /// Handles the control's StartDoc event and forwards it as the parent's StartDoc event; it
        /// does not call the StartDoc wrapper method.
        /// </summary>
        public virtual void StartDoc()
        {
            System.EventArgs e = new System.EventArgs();
            parent.RaiseOnStartDocEvent((object)parent, e);
        }
        public virtual void NewLine()
        {
            System.EventArgs e = new System.EventArgs();
            parent.RaiseOnNewLine((object)parent, e);
        }
        public virtual void NewColumn()
        {
            System.EventArgs e = new System.EventArgs();
            parent.RaiseOnNewColumnEvent((object)parent, e);
        }
        public virtual void NewPage()
        {
            System.EventArgs e = new System.EventArgs();
            parent.RaiseOnNewPageEvent((object)parent, e);
        }
        public virtual void EndPage()
        {
            System.EventArgs e = new System.EventArgs();
            parent.RaiseOnEndPage((object)parent, e);
        }
        public virtual void EndDoc()
        {
            System.EventArgs e = new System.EventArgs();
            parent.RaiseOnEndDocEvent((object)parent, e);
        }
        /// <summary>
        /// The COM Error event has no parameters here, so handlers get an empty EventArgs.
        /// </summary>
        public virtual void Error()
        {
            System.EventArgs e = new System.EventArgs();
            parent.RaiseOnErrorEvent((object)parent, e);
        }
        public virtual void ResetDC()
        {
            System.EventArgs e = new System.EventArgs();
            parent.RaiseOnResetDC((object)parent, e);
        }
        /// <summary>
        /// Only cancel is ref; page and of are passed by value into the event object for handlers
        /// to read.
        /// </summary>
        public virtual void SavingDoc(short page, short of, ref bool cancel)
        {
            _IVSPrinterEvents_SavingDocEvent e = new _IVSPrinterEvents_SavingDocEvent(page, of, cancel);
            parent.RaiseOnSavingDoc((object)parent, e);
            cancel = e.cancel;
        }
        public virtual void LoadingDoc(short page, short of, ref bool cancel)
        {
            _IVSPrinterEvents_LoadingDocEvent e = new _IVSPrinterEvents_LoadingDocEvent(page, of, cancel);
            parent.RaiseOnLoadingDoc((object)parent, e);
            cancel = e.cancel;
        }
        public virtual void BeforeHeader()
        {
            System.EventArgs e = new System.EventArgs();
            parent.RaiseOnBeforeHeader((object)parent, e);
        }
        public virtual void BeforeFooter()
        {
            System.EventArgs e = new System.EventArgs();
            parent.RaiseOnBeforeFooter((object)parent, e);
        }
        public virtual void AfterHeader()
        {
            System.EventArgs e = new System.EventArgs();
            parent.RaiseOnAfterHeader((object)parent, e);
        }
        public virtual void AfterFooter()
        {
            System.EventArgs e = new System.EventArgs();
            parent.RaiseOnAfterFooter((object)parent, e);
        }
        /// <summary>
        /// readyState is by value, so the event object is informational and nothing is returned.
        /// </summary>
        public virtual void ReadyStateChange(int readyState)
        {
            _IVSPrinterEvents_ReadyStateChangeEvent e = new _IVSPrinterEvents_ReadyStateChangeEvent(readyState);
            parent.RaiseOnReadyStateChange((object)parent, e);
        }
        /// <summary>
        /// newZoom is read from e after handlers run and assigned to the ref parameter the control
        /// reads.
        /// </summary>
        public virtual void BeforeUserZoom(ref short newZoom)
        {
            _IVSPrinterEvents_BeforeUserZoomEvent e = new _IVSPrinterEvents_BeforeUserZoomEvent(newZoom);
            parent.RaiseOnBeforeUserZoom((object)parent, e);
            newZoom = e.newZoom;
        }
        public virtual void AfterUserZoom()
        {
            System.EventArgs e = new System.EventArgs();
            parent.RaiseOnAfterUserZoom((object)parent, e);
        }
        /// <summary>
        /// newPage is copied back from e after handlers run, the same way as newZoom.
        /// </summary>
        public virtual void BeforeUserPage(ref short newPage)
        {
            _IVSPrinterEvents_BeforeUserPageEvent e = new _IVSPrinterEvents_BeforeUserPageEvent(newPage);
            parent.RaiseOnBeforeUserPage((object)parent, e);
            newPage = e.newPage;
        }
        public virtual void AfterUserPage()
        {
            System.EventArgs e = new System.EventArgs();
            parent.RaiseOnAfterUserPage((object)parent, e);
        }
        /// <summary>
        /// cancel starts with the control's value; whatever value handlers leave in e.cancel is
        /// returned.
        /// </summary>
        public virtual void BeforeUserScroll(ref bool cancel)
        {
            _IVSPrinterEvents_BeforeUserScrollEvent e = new _IVSPrinterEvents_BeforeUserScrollEvent(cancel);
            parent.RaiseOnBeforeUserScroll((object)parent, e);
            cancel = e.cancel;
        }

        #endregion
    }
    /// <summary>
    /// One handler type per event-argument class in this file, each matching the object, args
    /// signature of the corresponding Raise method; events carrying plain EventArgs have no custom
    /// type here.
    /// </summary>
    public delegate void _IVSPrinterEvents_AfterTableCellEventHandler(object sender, _IVSPrinterEvents_AfterTableCellEvent e);
    public delegate void _IVSPrinterEvents_BeforeTableCellEventHandler(object sender, _IVSPrinterEvents_BeforeTableCellEvent e);
    public delegate void _IVSPrinterEvents_BeforeUserPageEventHandler(object sender, _IVSPrinterEvents_BeforeUserPageEvent e);
    public delegate void _IVSPrinterEvents_BeforeUserScrollEventHandler(object sender, _IVSPrinterEvents_BeforeUserScrollEvent e);
    public delegate void _IVSPrinterEvents_BeforeUserZoomEventHandler(object sender, _IVSPrinterEvents_BeforeUserZoomEvent e);
    public delegate void _IVSPrinterEvents_KeyDownEventHandler(object sender, _IVSPrinterEvents_KeyDownEvent e);
    public delegate void _IVSPrinterEvents_KeyPressEventHandler(object sender, _IVSPrinterEvents_KeyPressEvent e);
    public delegate void _IVSPrinterEvents_KeyUpEventHandler(object sender, _IVSPrinterEvents_KeyUpEvent e);
    public delegate void _IVSPrinterEvents_LayoutThumbnailsEventHandler(object sender, _IVSPrinterEvents_LayoutThumbnailsEvent e);
    public delegate void _IVSPrinterEvents_LoadingDocEventHandler(object sender, _IVSPrinterEvents_LoadingDocEvent e);
    public delegate void _IVSPrinterEvents_MouseDownEventHandler(object sender, _IVSPrinterEvents_MouseDownEvent e);
    public delegate void _IVSPrinterEvents_MouseLinkEventHandler(object sender, _IVSPrinterEvents_MouseLinkEvent e);
    public delegate void _IVSPrinterEvents_MouseMoveEventHandler(object sender, _IVSPrinterEvents_MouseMoveEvent e);
    public delegate void _IVSPrinterEvents_MouseUpEventHandler(object sender, _IVSPrinterEvents_MouseUpEvent e);
    public delegate void _IVSPrinterEvents_ReadyStateChangeEventHandler(object sender, _IVSPrinterEvents_ReadyStateChangeEvent e);
    public delegate void _IVSPrinterEvents_SavingDocEventHandler(object sender, _IVSPrinterEvents_SavingDocEvent e);
}
