/*
 * Exposes part of the AxVSPrinter ActiveX wrapper: four events whose handler lists live in the
 * fields a, b, c and d, and a run of properties that forward every read and write to the object
 * held in ocx. Each event accessor updates its field with a lock-free compare-and-swap loop, so
 * subscribers adding or removing at the same time do not overwrite each other's changes. Each
 * property accessor first checks that ocx is set. If it is not, the accessor throws
 * AxHost.InvalidActiveXStateException naming the property and whether it was a get or a set, so
 * none of these members work until ocx has been assigned. Picture and colour properties convert
 * between .NET types and OLE types on the way through, and the rest pass values unchanged.
 */
namespace AxVSPrinter8Lib
{
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Drawing.Design;
    using System.Runtime.InteropServices;
    using System.Threading;
    using System.Windows.Forms;
    using stdole;
    using VSPrinter8Lib;

    public partial class AxVSPrinter : AxHost
    {
        /// <summary>
        /// Subscribers are kept as one combined delegate in the field a. Add and remove take no
        /// lock; each retries until its update is written over an unchanged snapshot.
        /// </summary>
        public event EventHandler AfterUserScroll
        {
            add
            {
                EventHandler handler2;
                // Snapshot of the current list. After each failed exchange, handler holds the
                // newer list that CompareExchange found in a.
                EventHandler handler = this.a;
                do
                {
                    handler2 = handler;
                    // Delegate.Combine builds a new delegate and leaves handler2 untouched, so a
                    // thread still holding the old list sees a consistent one. When the list is
                    // null, the result is value alone.
                    EventHandler value2 = (EventHandler) Delegate.Combine(handler2, value);
                    // CompareExchange writes value2 only if a still equals handler2, and returns
                    // what a held. For example, if threads X and Y both read list L and X stores
                    // L+x first, Y's exchange returns L+x instead of L. Y then loops and stores
                    // L+x+y, so neither handler is lost.
                    handler = Interlocked.CompareExchange<EventHandler>(ref this.a, value2, handler2);
                }
                while (handler != handler2);
            }
            remove
            {
                EventHandler handler2;
                // Same snapshot-and-retry scheme as add, applied in reverse.
                EventHandler handler = this.a;
                do
                {
                    handler2 = handler;
                    // If value is not in the list, Delegate.Remove returns handler2 itself, so the
                    // exchange succeeds and a is unchanged. Removing the only handler yields null.
                    EventHandler value2 = (EventHandler) Delegate.Remove(handler2, value);
                    // The loop ends only when the returned list is the snapshot, which means this
                    // thread's value2 is the one now stored in a.
                    handler = Interlocked.CompareExchange<EventHandler>(ref this.a, value2, handler2);
                }
                while (handler != handler2);
            }
        }

        /// <summary>
        /// Same compare-and-swap pattern as AfterUserScroll, on field c with the
        /// _IVSPrinterEvents_AfterTableCellEventHandler delegate type. The casts are needed because
        /// Delegate.Combine and Delegate.Remove return the base Delegate type.
        /// </summary>
        public event _IVSPrinterEvents_AfterTableCellEventHandler AfterTableCell
        {
            add
            {
                _IVSPrinterEvents_AfterTableCellEventHandler handler2;
                _IVSPrinterEvents_AfterTableCellEventHandler handler = this.c;
                do
                {
                    handler2 = handler;
                    // Combining into the snapshot, not into c directly, keeps the new list from
                    // depending on a value another thread may replace.
                    _IVSPrinterEvents_AfterTableCellEventHandler handler3 = (_IVSPrinterEvents_AfterTableCellEventHandler) Delegate.Combine(handler2, value);
                    // Retries whenever c no longer holds handler2, for example when another
                    // subscriber was added between the read and this exchange.
                    handler = Interlocked.CompareExchange<_IVSPrinterEvents_AfterTableCellEventHandler>(ref this.c, handler3, handler2);
                }
                while (handler != handler2);
            }
            remove
            {
                _IVSPrinterEvents_AfterTableCellEventHandler handler2;
                _IVSPrinterEvents_AfterTableCellEventHandler handler = this.c;
                do
                {
                    handler2 = handler;
                    // Removing a handler that was never added leaves c as it was.
                    _IVSPrinterEvents_AfterTableCellEventHandler handler3 = (_IVSPrinterEvents_AfterTableCellEventHandler) Delegate.Remove(handler2, value);
                    handler = Interlocked.CompareExchange<_IVSPrinterEvents_AfterTableCellEventHandler>(ref this.c, handler3, handler2);
                }
                while (handler != handler2);
            }
        }

        /// <summary>
        /// Uses field b, separate from the c list of AfterTableCell, so handlers of the before and
        /// after cell events are kept apart.
        /// </summary>
        public event _IVSPrinterEvents_BeforeTableCellEventHandler BeforeTableCell
        {
            add
            {
                _IVSPrinterEvents_BeforeTableCellEventHandler handler2;
                _IVSPrinterEvents_BeforeTableCellEventHandler handler = this.b;
                do
                {
                    handler2 = handler;
                    _IVSPrinterEvents_BeforeTableCellEventHandler handler3 = (_IVSPrinterEvents_BeforeTableCellEventHandler) Delegate.Combine(handler2, value);
                    // Only this exchange publishes the new list; a failed attempt discards
                    // handler3 and rebuilds it from the fresh snapshot.
                    handler = Interlocked.CompareExchange<_IVSPrinterEvents_BeforeTableCellEventHandler>(ref this.b, handler3, handler2);
                }
                while (handler != handler2);
            }
            remove
            {
                _IVSPrinterEvents_BeforeTableCellEventHandler handler2;
                _IVSPrinterEvents_BeforeTableCellEventHandler handler = this.b;
                do
                {
                    handler2 = handler;
                    // If the same handler was added twice, each remove takes out one occurrence,
                    // so two removes are needed to clear it.
                    _IVSPrinterEvents_BeforeTableCellEventHandler handler3 = (_IVSPrinterEvents_BeforeTableCellEventHandler) Delegate.Remove(handler2, value);
                    handler = Interlocked.CompareExchange<_IVSPrinterEvents_BeforeTableCellEventHandler>(ref this.b, handler3, handler2);
                }
                while (handler != handler2);
            }
        }

        /// <summary>
        /// Same lock-free accessor pattern, holding the LayoutThumbnails subscribers in field d.
        /// </summary>
        public event _IVSPrinterEvents_LayoutThumbnailsEventHandler LayoutThumbnails
        {
            add
            {
                _IVSPrinterEvents_LayoutThumbnailsEventHandler handler2;
                _IVSPrinterEvents_LayoutThumbnailsEventHandler handler = this.d;
                do
                {
                    handler2 = handler;
                    _IVSPrinterEvents_LayoutThumbnailsEventHandler handler3 = (_IVSPrinterEvents_LayoutThumbnailsEventHandler) Delegate.Combine(handler2, value);
                    // handler3 becomes visible to readers of d only if no other thread changed d
                    // since the snapshot; otherwise the loop tries again.
                    handler = Interlocked.CompareExchange<_IVSPrinterEvents_LayoutThumbnailsEventHandler>(ref this.d, handler3, handler2);
                }
                while (handler != handler2);
            }
            remove
            {
                _IVSPrinterEvents_LayoutThumbnailsEventHandler handler2;
                _IVSPrinterEvents_LayoutThumbnailsEventHandler handler = this.d;
                do
                {
                    handler2 = handler;
                    // Removing the last subscriber stores null in d.
                    _IVSPrinterEvents_LayoutThumbnailsEventHandler handler3 = (_IVSPrinterEvents_LayoutThumbnailsEventHandler) Delegate.Remove(handler2, value);
                    handler = Interlocked.CompareExchange<_IVSPrinterEvents_LayoutThumbnailsEventHandler>(ref this.d, handler3, handler2);
                }
                while (handler != handler2);
            }
        }

        /// <summary>
        /// Write-only: there is no getter, so reading CalcTextRTF from code does not compile.
        /// Browsable(false) hides it from the property grid, Hidden keeps the designer from writing
        /// it into generated code, and DispId 0x91 is the COM dispatch identifier of the member.
        /// </summary>
        [Browsable(false), DispId(0x91), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual string CalcTextRTF
        {
            set
            {
                // The null check runs before any use of ocx. An access while ocx is unset
                // therefore raises InvalidActiveXStateException, carrying the name CalcTextRTF and
                // PropertySet, instead of a NullReferenceException.
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("CalcTextRTF", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.CalcTextRTF = value;
            }
        }

        /// <summary>
        /// Plain string passthrough with no copy kept in this wrapper, so each get is a fresh call
        /// to ocx.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DispId(0x93)]
        public virtual string FileName
        {
            get
            {
                if (this.ocx == null)
                {
                    // The property name in the exception is a literal, so renaming the property
                    // means updating this string by hand.
                    throw new AxHost.InvalidActiveXStateException("FileName", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.FileName;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("FileName", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.FileName = value;
            }
        }

        /// <summary>
        /// AbortCaption and the AbortText properties that follow use the same get and set
        /// passthrough; none checks or trims its string before handing it to ocx.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DispId(0x94)]
        public virtual string AbortCaption
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("AbortCaption", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.AbortCaption;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("AbortCaption", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.AbortCaption = value;
            }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DispId(0x95)]
        public virtual string AbortTextButton
        {
            // Throws with PropertyGet here and PropertySet in the setter, so the exception tells
            // which direction of access failed.
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("AbortTextButton", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.AbortTextButton;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("AbortTextButton", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.AbortTextButton = value;
            }
        }

        /// <summary>
        /// DispId(150) is written in decimal and equals 0x96, which fits between 0x95 on
        /// AbortTextButton and 0x97 on AbortTextPage.
        /// </summary>
        [DispId(150), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual string AbortTextDevice
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("AbortTextDevice", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.AbortTextDevice;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("AbortTextDevice", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.AbortTextDevice = value;
            }
        }

        /// <summary>
        /// String passthrough like the other Abort text properties, under dispatch identifier 0x97.
        /// </summary>
        [DispId(0x97), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual string AbortTextPage
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("AbortTextPage", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.AbortTextPage;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("AbortTextPage", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.AbortTextPage = value;
            }
        }

        /// <summary>
        /// Boolean passthrough; the value read comes from ocx each time rather than from a field
        /// here.
        /// </summary>
        [DispId(0x98), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual bool AbortWindow
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("AbortWindow", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.AbortWindow;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("AbortWindow", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.AbortWindow = value;
            }
        }

        /// <summary>
        /// The AbortWindowPosSettings value is passed through with no range check here, so any
        /// numeric value cast to the enum reaches ocx as is.
        /// </summary>
        [DispId(0x99), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual AbortWindowPosSettings AbortWindowPos
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("AbortWindowPos", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.AbortWindowPos;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("AbortWindowPos", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.AbortWindowPos = value;
            }
        }

        /// <summary>
        /// Read-only and fetched from ocx on every get. Being a short, it is limited to the range
        /// -32768 to 32767.
        /// </summary>
        [Browsable(false), DispId(0x9a), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual short DPI
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("DPI", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.DPI;
            }
        }

        /// <summary>
        /// Typed as object, so the compiler accepts any value and the wrapper passes it through
        /// unchanged. Whether a particular type is usable is left to ocx.
        /// </summary>
        [DispId(0x9b), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual object TablePen
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("TablePen", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.TablePen;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("TablePen", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.TablePen = value;
            }
        }

        /// <summary>
        /// Same untyped passthrough as TablePen, under dispatch identifier 0x9c.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DispId(0x9c)]
        public virtual object TablePenLR
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("TablePenLR", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.TablePenLR;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("TablePenLR", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.TablePenLR = value;
            }
        }

        /// <summary>
        /// Same untyped passthrough as TablePen and TablePenLR, under dispatch identifier 0x9d.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DispId(0x9d)]
        public virtual object TablePenTB
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("TablePenTB", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.TablePenTB;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("TablePenTB", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.TablePenTB = value;
            }
        }

        /// <summary>
        /// Hidden from the property grid and from designer serialization, so it is set only from
        /// code at run time.
        /// </summary>
        [DispId(0xa2), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(false)]
        public virtual string OutputFileName
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("OutputFileName", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.OutputFileName;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("OutputFileName", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.OutputFileName = value;
            }
        }

        /// <summary>
        /// Read-only; returns the PrinterErrorSettings value that ocx currently reports.
        /// </summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DispId(0xa3)]
        public virtual PrinterErrorSettings Error
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("Error", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.Error;
            }
        }

        /// <summary>
        /// Enum passthrough like AbortWindowPos; no validation of the ZoomModeSettings value
        /// happens in this wrapper.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DispId(0xa4)]
        public virtual ZoomModeSettings ZoomMode
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("ZoomMode", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.ZoomMode;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("ZoomMode", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.ZoomMode = value;
            }
        }

        /// <summary>
        /// String passthrough, hidden from the property grid like OutputFileName.
        /// </summary>
        [DispId(0xa6), Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual string DocName
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("DocName", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.DocName;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("DocName", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.DocName = value;
            }
        }

        /// <summary>
        /// Presents a COM picture as a .NET Image. ComAliasName records the stdole.IPictureDisp
        /// type of the underlying member, and each accessor converts with AxHost helpers.
        /// </summary>
        [ComAliasName("stdole.IPictureDisp"), DispId(170), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual Image PalettePicture
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("PalettePicture", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                // GetPictureFromIPicture builds an Image from the picture object ocx returns, so
                // each get yields a converted result rather than an object stored by this wrapper.
                return AxHost.GetPictureFromIPicture(this.ocx.PalettePicture);
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("PalettePicture", AxHost.ActiveXInvokeKind.PropertySet);
                }
                // GetIPictureFromPicture returns object, which is why the result is cast to
                // IPictureDisp before it is assigned to ocx.
                this.ocx.PalettePicture = (IPictureDisp) AxHost.GetIPictureFromPicture(value);
            }
        }

        /// <summary>
        /// NavBarSettings value passed through unchanged in both directions.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DispId(0xab)]
        public virtual NavBarSettings NavBar
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("NavBar", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.NavBar;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("NavBar", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.NavBar = value;
            }
        }

        /// <summary>
        /// Not browsable, so it is set only from code, and it is forwarded to ocx unchanged.
        /// </summary>
        [Browsable(false), DispId(0xac), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual string NavBarText
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("NavBarText", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.NavBarText;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("NavBarText", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.NavBarText = value;
            }
        }

        /// <summary>
        /// ocx holds the colour as an unsigned OLE colour number, as ComAliasName System.UInt32
        /// records, while callers see a System.Drawing.Color.
        /// </summary>
        [ComAliasName("System.UInt32"), DispId(0xad), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual Color NavBarColor
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("NavBarColor", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                // Converts the OLE number to a Color on every read. OLE colours keep red in the
                // low byte, so 0x000000FF reads back as pure red.
                return AxHost.GetColorFromOleColor(this.ocx.NavBarColor);
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("NavBarColor", AxHost.ActiveXInvokeKind.PropertySet);
                }
                // For example, Color.FromArgb(255, 0, 0) becomes 0x000000FF here; the alpha
                // channel has no place in the OLE value.
                this.ocx.NavBarColor = AxHost.GetOleColorFromColor(value);
            }
        }

        /// <summary>
        /// String passthrough, hidden from the property grid.
        /// </summary>
        [DispId(0xae), Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual string ExportFile
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("ExportFile", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.ExportFile;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("ExportFile", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.ExportFile = value;
            }
        }

        /// <summary>
        /// ExportFormatSettings value passed through with no check in this wrapper.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DispId(0xaf)]
        public virtual ExportFormatSettings ExportFormat
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("ExportFormat", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.ExportFormat;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("ExportFormat", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.ExportFormat = value;
            }
        }

        /// <summary>
        /// Write-only like CalcTextRTF: there is no getter, and the string goes straight to ocx.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DispId(0xb0), Browsable(false)]
        public virtual string ExportRaw
        {
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("ExportRaw", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.ExportRaw = value;
            }
        }

        /// <summary>
        /// Read-only; the ReadyStateSettings value is read from ocx on every get.
        /// </summary>
        [DispId(0xb2), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(false)]
        public virtual ReadyStateSettings ReadyState
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("ReadyState", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.ReadyState;
            }
        }

        /// <summary>
        /// Read-only string taken from ocx on each access; this wrapper keeps no copy.
        /// </summary>
        [Browsable(false), DispId(0xb3), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual string ErrorDescription
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("ErrorDescription", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.ErrorDescription;
            }
        }

        /// <summary>
        /// DispId(180) is decimal for 0xb4, between ExportRaw at 0xb0 and Navigation at 0xb5.
        /// </summary>
        [DispId(180), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual string URL
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("URL", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.URL;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("URL", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.URL = value;
            }
        }

        /// <summary>
        /// NavigationSettings passthrough in both directions, with no check here.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DispId(0xb5)]
        public virtual NavigationSettings Navigation
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("Navigation", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.Navigation;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("Navigation", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.Navigation = value;
            }
        }

        /// <summary>
        /// Read-only; returns the VSPrinterStyle object from ocx without wrapping or converting it.
        /// </summary>
        [DispId(0xb8), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(false)]
        public virtual VSPrinterStyle Styles
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("Styles", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.Styles;
            }
        }

        /// <summary>
        /// String passthrough under dispatch identifier 0xc0.
        /// </summary>
        [DispId(0xc0), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual string NavBarMenuText
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("NavBarMenuText", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.NavBarMenuText;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("NavBarMenuText", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.NavBarMenuText = value;
            }
        }

        /// <summary>
        /// Boolean passthrough; each get asks ocx for the current value.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DispId(0xc2)]
        public virtual bool AutoLinkNavigate
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("AutoLinkNavigate", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.AutoLinkNavigate;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("AutoLinkNavigate", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.AutoLinkNavigate = value;
            }
        }

        /// <summary>
        /// Forwards to ocx.AccessibleName under a different name. Control already has an
        /// AccessibleName property, and the prefix keeps the two apart; setting this changes only
        /// the value in ocx, not the one Control keeps.
        /// </summary>
        [DispId(0xd4), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual string CtlAccessibleName
        {
            get
            {
                if (this.ocx == null)
                {
                    // The exception names the wrapper property CtlAccessibleName, not the ocx
                    // member it forwards to.
                    throw new AxHost.InvalidActiveXStateException("CtlAccessibleName", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.AccessibleName;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("CtlAccessibleName", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.AccessibleName = value;
            }
        }

        /// <summary>
        /// Forwards to ocx.AccessibleDescription, prefixed for the same reason as
        /// CtlAccessibleName, since Control also defines AccessibleDescription.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DispId(0xd5)]
        public virtual string CtlAccessibleDescription
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("CtlAccessibleDescription", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.AccessibleDescription;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("CtlAccessibleDescription", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.AccessibleDescription = value;
            }
        }

        /// <summary>
        /// Keeps the same name as the ocx member because Control has no AccessibleValue property to
        /// clash with.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DispId(0xd6)]
        public virtual string AccessibleValue
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("AccessibleValue", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.AccessibleValue;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("AccessibleValue", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.AccessibleValue = value;
            }
        }

        /// <summary>
        /// Forwards to ocx.AccessibleRole as an untyped object, unlike Control.AccessibleRole,
        /// which uses the AccessibleRole enum. Values therefore pass through unconverted.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DispId(0xd7)]
        public virtual object CtlAccessibleRole
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("CtlAccessibleRole", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.AccessibleRole;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("CtlAccessibleRole", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.AccessibleRole = value;
            }
        }
}
}
