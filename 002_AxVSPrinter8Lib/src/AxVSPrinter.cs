/*
 * Wraps a hosted ActiveX printing and preview control as a Windows Forms control. AxHost creates
 * the COM object from the class id passed to the base constructor, and each property here forwards
 * to the typed interface held in ocx. Most properties need ocx to be set and throw
 * InvalidActiveXStateException otherwise, naming the property and whether a get or a set failed.
 * Enabled, BackColor and Font instead fall back on the base Control value when ocx is missing or
 * PropsValid() is false. Their setters update the base value before forwarding. Picture, icon,
 * font and color values pass through AxHost conversion helpers that translate between .NET and OLE
 * types.
 */
namespace AxVSPrinter8Lib {
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;
    using System.Runtime.InteropServices;

    /// <summary>
    ///  ActiveX Control         support code. It is strongly recommended that customers do not directly call this class.
    /// </summary>
    public partial class AxVSPrinter : AxHost {
        
        /// <summary>
        /// Typed COM interface of the hosted control, and the single path every accessor below uses
        /// to reach it. Each accessor tests it for null first. While it is null, the plain
        /// properties throw, and the three ambient ones (Enabled, BackColor, Font) answer from the
        /// base Control instead.
        /// </summary>
        private VSPrinter8Lib.IVSPrinter ocx;
        private AxVSPrinterEventMulticaster eventMulticaster;
        /// <summary>
        /// An AxHost.ConnectionPointCookie stands for one sink connection to a COM connection
        /// point. Calling Disconnect on it ends that subscription, so the object must be kept for
        /// as long as the connection is wanted.
        /// </summary>
        private AxHost.ConnectionPointCookie cookie;
        /// <summary>
        /// Each delegate field from here down stores handlers of exactly the delegate type it
        /// declares. The plain EventHandler fields carry only the standard sender and EventArgs
        /// pair.
        /// </summary>
        private EventHandler EventChangeEvent;
        private _IVSPrinterEvents_BeforeTableCellEventHandler BeforeTableCellEvent;
        private _IVSPrinterEvents_AfterTableCellEventHandler AfterTableCellEvent;
        private _IVSPrinterEvents_LayoutThumbnailsEventHandler LayoutThumbnailsEvent;
        private _IVSPrinterEvents_MouseLinkEventHandler MouseLinkEvent;
        private EventHandler MouseEnterEvent;
        private EventHandler MouseExitEvent;
        private EventHandler DblClickEvent;
        private EventHandler FirstPosPageEvent;
        private EventHandler PostPageEvent;
        private EventHandler LastKeepPageEvent;
        private EventHandler MarginsChangedEvent;
        private EventHandler LayoutCompleteEvent;
        private _IVSPrinterEvents_SavingDocEventHandler SavingDocEvent;
        private _IVSPrinterEvents_LoadingDocEventHandler LoadingDocEvent;
        private EventHandler PrinterChangedEvent;
        private EventHandler PrinterAllChangeEvent;
        private EventHandler PageEvent;
        private EventHandler AbortEvent;
        private _IVSPrinterEvents_ReadyStateChangeEventHandler ReadyStateChangeEvent;
        private _IVSPrinterEvents_BeforeUserZoomEventHandler BeforeUserZoomEvent;
        private EventHandler UserZoomEvent;
        private _IVSPrinterEvents_BeforeUserPageEventHandler BeforeUserPageEvent;
        private EventHandler UserPageEvent;
        private _IVSPrinterEvents_BeforeUserScrollEventHandler BeforeUserScrollEvent;
        private EventHandler a;
        private _IVSPrinterEvents_BeforeTableCellEventHandler b;
        private _IVSPrinterEvents_AfterTableCellEventHandler c;
        private _IVSPrinterEvents_LayoutThumbnailsEventHandler d;
        private _IVSPrinterEvents_MouseLinkEventHandler f;
        private EventHandler g;
        private EventHandler h;
        private _IVSPrinterEvents_MouseDownEventHandler j;
        private _IVSPrinterEvents_MouseMoveEventHandler k;
        private _IVSPrinterEvents_MouseUpEventHandler l;
        private _IVSPrinterEvents_KeyDownEventHandler m;
        private _IVSPrinterEvents_KeyPressEventHandler n;
        private _IVSPrinterEvents_KeyUpEventHandler o;
        private EventHandler p;
        private EventHandler q;
        private EventHandler r;
        private EventHandler s;
        private EventHandler t;
        private EventHandler u;
        private EventHandler v;
        private EventHandler w;
        private _IVSPrinterEvents_SavingDocEventHandler z;
        private _IVSPrinterEvents_LoadingDocEventHandler aa;
        private EventHandler ab;
        private EventHandler ac;
        private EventHandler ad;
        private EventHandler ae;
        private _IVSPrinterEvents_ReadyStateChangeEventHandler af;
        private _IVSPrinterEvents_BeforeUserZoomEventHandler ag;
        private EventHandler ah;
        private _IVSPrinterEvents_BeforeUserPageEventHandler ai;
        private EventHandler aj;
        private _IVSPrinterEvents_BeforeUserScrollEventHandler ak;

        /// <summary>
        ///  Create a new instance of the AxVSPrinter class.
        /// </summary>
        public AxVSPrinter() : 
                base("819f123a-b24a-4eb8-bed1-b5dfc5cb5194") {
            // Registers About as the callback AxHost invokes when the control's about box is
            // requested. The class id string passed to base just above selects which COM class
            // AxHost instantiates, so changing that string would host a different control.
            SetAboutBoxDelegate(new AboutBoxDelegate(this.About));
        }

        /// <summary>
        ///  Handle to the control's window.
        /// </summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DispId(-515)]
        [ComAliasName("System.Int32")]
        public virtual int hWnd {
            // Read-only, since there is no setter. DispId -515 is the stock OLE window handle id,
            // and the ComAliasName marks the value as a 32-bit int. With ocx null this throws
            // instead of returning 0, so callers must wait until the control has been created.
            get {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("hWnd", AxHost.ActiveXInvokeKind.PropertyGet);
                return ocx.hWnd;
            }
        }

        /// <summary>
        ///  Returns or sets a value indicating if the control can respond to user-interaction.
        /// </summary>
        [DispId(-514), Browsable(true), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public override bool Enabled {
            // Asks the control only when it exists and PropsValid() reports that its properties
            // may be queried. Otherwise it returns base.Enabled, so reading the value at design
            // time or before creation never throws.
            get {
                if (ocx != null && PropsValid())
                    return ocx.Enabled;
                else
                    return base.Enabled;
            }
            // base.Enabled is written first so the Control state is right even when ocx is null;
            // the value then goes to the control only if it exists. Example: setting false before
            // creation stores false in base, and the getter returns that false until ocx is
            // present and PropsValid() is true.
            set {
                base.Enabled = value;
                if (ocx != null) ocx.Enabled = value;
            }
        }

        /// <summary>
        ///  BorderStyle Property.
        /// </summary>
        [DispId(-504), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual VSPrinter8Lib.BorderStyleSettings BorderStyle {
            // Unlike Enabled, this getter throws with PropertyGet while ocx is null instead of
            // falling back, so reading it before creation fails. The same null check and
            // exception, carrying the property name and accessor kind, guards every remaining
            // property in this class.
            get {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("BorderStyle", AxHost.ActiveXInvokeKind.PropertyGet);
                return ocx.BorderStyle;
            }
            // The enum value goes to the control unchanged; the wrapper does no range check of its
            // own.
            set {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("BorderStyle", AxHost.ActiveXInvokeKind.PropertySet);
                ocx.BorderStyle = value;
            }
        }

        /// <summary>
        ///  Appearance Property.
        /// </summary>
        [DispId(-520), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual VSPrinter8Lib.AppearanceSettings Appearance {
            // DispId -520 is the stock OLE appearance id. The enum is read straight from the
            // control, with no conversion and no fallback.
            get {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("Appearance", AxHost.ActiveXInvokeKind.PropertyGet);
                return ocx.Appearance;
            }
            set {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("Appearance", AxHost.ActiveXInvokeKind.PropertySet);
                ocx.Appearance = value;
            }
        }

        /// <summary>
        ///  Returns or sets the backColor used to paint the background of the control.
        /// </summary>
        [DispId(-501), Browsable(true), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), ComAliasName("System.UInt32")]
        public override Color BackColor {
            // GetColorFromOleColor turns the control's OLE_COLOR, a uint per the ComAliasName,
            // into a Color. The fallback to base.BackColor follows the same rule as Enabled.
            get {
                if (ocx != null && PropsValid())
                    return GetColorFromOleColor(ocx.BackColor);
                else
                    return base.BackColor;
            }
            // base.BackColor is assigned first so Control keeps the value when ocx is null.
            // GetOleColorFromColor then encodes it as 0x00BBGGRR. For example, Color.Red (R=255,
            // G=0, B=0) becomes 0x000000FF, which is 255, and Color.Blue becomes 0x00FF0000.
            // System colors map to OLE system-color codes instead.
            set {
                base.BackColor = value;
                if (ocx != null) ocx.BackColor = GetOleColorFromColor(value);
            }
        }

        /// <summary>
        ///  MousePointer Property.
        /// </summary>
        [DispId(-521), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual VSPrinter8Lib.MousePointerSettings MousePointer {
            // DispId -521 is the stock mouse pointer id. The enum passes through without checks
            // and throws while ocx is null.
            get {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("MousePointer", AxHost.ActiveXInvokeKind.PropertyGet);
                return ocx.MousePointer;
            }
            set {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("MousePointer", AxHost.ActiveXInvokeKind.PropertySet);
                ocx.MousePointer = value;
            }
        }

        /// <summary>
        ///  MouseIcon Property.
        /// </summary>
        [DispId(-522), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), ComAliasName("stdole.IPictureDisp")]
        public virtual Image MouseIcon {
            // The control hands back an IPictureDisp, which GetPictureFromIPicture wraps as a .NET
            // Image. Unlike the ambient properties, there is no fallback here.
            get {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("MouseIcon", AxHost.ActiveXInvokeKind.PropertyGet);
                return GetPictureFromIPicture(ocx.MouseIcon);
            }
            // GetIPictureFromPicture builds the OLE picture from the Image. The cast to
            // IPictureDisp matches the type the control's property declares, and it throws
            // InvalidCastException if the returned object does not implement that interface.
            set {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("MouseIcon", AxHost.ActiveXInvokeKind.PropertySet);
                ocx.MouseIcon = (stdole.IPictureDisp)GetIPictureFromPicture(value);
            }
        }

        /// <summary>
        ///  Picture Property.
        /// </summary>
        [DispId(-523), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), ComAliasName("stdole.IPictureDisp")]
        public virtual Image Picture {
            // Uses the same conversion pair as MouseIcon, under the stock picture DispId -523.
            get {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("Picture", AxHost.ActiveXInvokeKind.PropertyGet);
                return GetPictureFromIPicture(ocx.Picture);
            }
            // The Image is turned into an OLE picture and cast to IPictureDisp before assignment,
            // exactly as the MouseIcon setter does.
            set {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("Picture", AxHost.ActiveXInvokeKind.PropertySet);
                ocx.Picture = (stdole.IPictureDisp)GetIPictureFromPicture(value);
            }
        }

        /// <summary>
        ///  Font Property.
        /// </summary>
        [DispId(-512), Browsable(true), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), ComAliasName("stdole.IFontDisp")]
        public override Font Font {
            // GetFontFromIFont converts the control's OLE font into a .NET Font. Before the
            // control exists, or while PropsValid() is false, the inherited Control font is
            // returned instead.
            get {
                if (ocx  != null && PropsValid())
                    return GetFontFromIFont(ocx.Font);
                else
                    return base.Font;
            }
            // base.Font is assigned first so the Control side holds the font even with no control
            // present. GetIFontFromFont then builds the OLE font, which is cast to IFontDisp for
            // the control.
            set {
                base.Font = value;
                if (ocx != null) ocx.Font = (stdole.IFontDisp)GetIFontFromFont(value);
            }
        }

        /// <summary>
        ///  FontName Property.
        /// </summary>
        [DispId(2), Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual string FontName {
            // FontName and the font members after it act on single attributes of the control's
            // font. Browsable(false) hides them from the property grid, so they are set from code.
            get {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("FontName", AxHost.ActiveXInvokeKind.PropertyGet);
                return ocx.FontName;
            }
            set {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("FontName", AxHost.ActiveXInvokeKind.PropertySet);
                ocx.FontName = value;
            }
        }

        /// <summary>
        ///  FontSize Property.
        /// </summary>
        [DispId(3), Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual float FontSize {
            // A float is passed through as is, and no bounds are checked here.
            get {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("FontSize", AxHost.ActiveXInvokeKind.PropertyGet);
                return ocx.FontSize;
            }
            set {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("FontSize", AxHost.ActiveXInvokeKind.PropertySet);
                ocx.FontSize = value;
            }
        }

        /// <summary>
        ///  FontBold Property.
        /// </summary>
        [DispId(4), Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual bool FontBold {
            // Reading this before creation throws, rather than consulting base.Font as the Font
            // property would.
            get {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("FontBold", AxHost.ActiveXInvokeKind.PropertyGet);
                return ocx.FontBold;
            }
            set {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("FontBold", AxHost.ActiveXInvokeKind.PropertySet);
                ocx.FontBold = value;
            }
        }

        /// <summary>
        ///  FontItalic Property.
        /// </summary>
        [DispId(5), Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual bool FontItalic {
            // Goes straight to the control with no fallback, like the other font flags around it.
            get {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("FontItalic", AxHost.ActiveXInvokeKind.PropertyGet);
                return ocx.FontItalic;
            }
            set {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("FontItalic", AxHost.ActiveXInvokeKind.PropertySet);
                ocx.FontItalic = value;
            }
        }

        /// <summary>
        ///  FontStrikethru Property.
        /// </summary>
        [DispId(6), Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual bool FontStrikethru {
            // The boolean is forwarded unchanged, and a get or set throws while ocx is null.
            get {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("FontStrikethru", AxHost.ActiveXInvokeKind.PropertyGet);
                return ocx.FontStrikethru;
            }
            set {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("FontStrikethru", AxHost.ActiveXInvokeKind.PropertySet);
                ocx.FontStrikethru = value;
            }
        }

        /// <summary>
        ///  FontUnderline Property.
        /// </summary>
        [DispId(7), Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual bool FontUnderline {
            // This is the last of the single-attribute font members and follows the same
            // pass-through rule as the others.
            get {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("FontUnderline", AxHost.ActiveXInvokeKind.PropertyGet);
                return ocx.FontUnderline;
            }
            set {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("FontUnderline", AxHost.ActiveXInvokeKind.PropertySet);
                ocx.FontUnderline = value;
            }
        }

        /// <summary>
        ///  Version Property.
        /// </summary>
        [DispId(8), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual short Version {
            // A settable short with no Browsable(false), so it appears in the property grid. The
            // wrapper places no limit on what is written.
            get {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("Version", AxHost.ActiveXInvokeKind.PropertyGet);
                return ocx.Version;
            }
            set {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("Version", AxHost.ActiveXInvokeKind.PropertySet);
                ocx.Version = value;
            }
        }

        /// <summary>
        ///  Orientation Property.
        /// </summary>
        [DispId(9), Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual VSPrinter8Lib.OrientationSettings Orientation {
            // The orientation enum is forwarded unchanged, and assigning it before creation throws
            // PropertySet.
            get {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("Orientation", AxHost.ActiveXInvokeKind.PropertyGet);
                return ocx.Orientation;
            }
            set {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("Orientation", AxHost.ActiveXInvokeKind.PropertySet);
                ocx.Orientation = value;
            }
        }

        /// <summary>
        ///  Copies Property.
        /// </summary>
        [DispId(10), Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual short Copies {
            // Because Copies is a short, values above 32767 cannot even be passed. The wrapper
            // applies no further limit.
            get {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("Copies", AxHost.ActiveXInvokeKind.PropertyGet);
                return ocx.Copies;
            }
            set {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("Copies", AxHost.ActiveXInvokeKind.PropertySet);
                ocx.Copies = value;
            }
        }

        /// <summary>
        ///  PaperWidth Property.
        /// </summary>
        [DispId(11), Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual float PaperWidth {
            // PaperWidth and PaperHeight are float, while PageWidth and PageHeight further down
            // are double. Assigning a double here therefore needs an explicit cast to float.
            get {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("PaperWidth", AxHost.ActiveXInvokeKind.PropertyGet);
                return ocx.PaperWidth;
            }
            set {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("PaperWidth", AxHost.ActiveXInvokeKind.PropertySet);
                ocx.PaperWidth = value;
            }
        }

        /// <summary>
        ///  PaperHeight Property.
        /// </summary>
        [DispId(12), Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual float PaperHeight {
            // A float pass-through that mirrors PaperWidth.
            get {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("PaperHeight", AxHost.ActiveXInvokeKind.PropertyGet);
                return ocx.PaperHeight;
            }
            set {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("PaperHeight", AxHost.ActiveXInvokeKind.PropertySet);
                ocx.PaperHeight = value;
            }
        }

        /// <summary>
        ///  PaperSize Property.
        /// </summary>
        [DispId(13), Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual VSPrinter8Lib.PaperSizeSettings PaperSize {
            // The paper size enum goes to the control unchanged, with no check against PaperWidth
            // or PaperHeight in this wrapper.
            get {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("PaperSize", AxHost.ActiveXInvokeKind.PropertyGet);
                return ocx.PaperSize;
            }
            set {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("PaperSize", AxHost.ActiveXInvokeKind.PropertySet);
                ocx.PaperSize = value;
            }
        }

        /// <summary>
        ///  PrintQuality Property.
        /// </summary>
        [DispId(14), Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual VSPrinter8Lib.PrintQualitySettings PrintQuality {
            // Each of the printer-setting enums from here through PaperBin is forwarded without
            // conversion.
            get {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("PrintQuality", AxHost.ActiveXInvokeKind.PropertyGet);
                return ocx.PrintQuality;
            }
            set {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("PrintQuality", AxHost.ActiveXInvokeKind.PropertySet);
                ocx.PrintQuality = value;
            }
        }

        /// <summary>
        ///  ColorMode Property.
        /// </summary>
        [DispId(15), Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual VSPrinter8Lib.ColorModeSettings ColorMode {
            // The enum goes to the control as is, with a null check only.
            get {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("ColorMode", AxHost.ActiveXInvokeKind.PropertyGet);
                return ocx.ColorMode;
            }
            set {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("ColorMode", AxHost.ActiveXInvokeKind.PropertySet);
                ocx.ColorMode = value;
            }
        }

        /// <summary>
        ///  Duplex Property.
        /// </summary>
        [DispId(16), Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual VSPrinter8Lib.DuplexSettings Duplex {
            // Forwarded unchanged, and it throws before creation.
            get {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("Duplex", AxHost.ActiveXInvokeKind.PropertyGet);
                return ocx.Duplex;
            }
            set {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("Duplex", AxHost.ActiveXInvokeKind.PropertySet);
                ocx.Duplex = value;
            }
        }

        /// <summary>
        ///  TrueType Property.
        /// </summary>
        [DispId(17), Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual VSPrinter8Lib.TrueTypeSettings TrueType {
            // Forwarded unchanged, and it throws before creation.
            get {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("TrueType", AxHost.ActiveXInvokeKind.PropertyGet);
                return ocx.TrueType;
            }
            set {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("TrueType", AxHost.ActiveXInvokeKind.PropertySet);
                ocx.TrueType = value;
            }
        }

        /// <summary>
        ///  Collate Property.
        /// </summary>
        [DispId(18), Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual VSPrinter8Lib.CollateSettings Collate {
            // Forwarded unchanged, and it throws before creation.
            get {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("Collate", AxHost.ActiveXInvokeKind.PropertyGet);
                return ocx.Collate;
            }
            set {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("Collate", AxHost.ActiveXInvokeKind.PropertySet);
                ocx.Collate = value;
            }
        }

        /// <summary>
        ///  ScaleOutput Property.
        /// </summary>
        [DispId(19), Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual short ScaleOutput {
            // A short value passed through with no scaling or bounds applied in the wrapper.
            get {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("ScaleOutput", AxHost.ActiveXInvokeKind.PropertyGet);
                return ocx.ScaleOutput;
            }
            set {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("ScaleOutput", AxHost.ActiveXInvokeKind.PropertySet);
                ocx.ScaleOutput = value;
            }
        }

        /// <summary>
        ///  PaperBin Property.
        /// </summary>
        [DispId(20), Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual VSPrinter8Lib.PaperBinSettings PaperBin {
            // The paper bin enum is forwarded unchanged.
            get {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("PaperBin", AxHost.ActiveXInvokeKind.PropertyGet);
                return ocx.PaperBin;
            }
            set {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("PaperBin", AxHost.ActiveXInvokeKind.PropertySet);
                ocx.PaperBin = value;
            }
        }

        /// <summary>
        ///  NDevices Property.
        /// </summary>
        [DispId(24), Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual short NDevices {
            // Read-only count returned as a short. With no setter, an assignment to it does not
            // compile.
            get {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("NDevices", AxHost.ActiveXInvokeKind.PropertyGet);
                return ocx.NDevices;
            }
        }

        /// <summary>
        ///  NPorts Property.
        /// </summary>
        [DispId(26), Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual short NPorts {
            // Read-only short, like NDevices, and it also throws when ocx is null.
            get {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("NPorts", AxHost.ActiveXInvokeKind.PropertyGet);
                return ocx.NPorts;
            }
        }

        /// <summary>
        ///  Device Property.
        /// </summary>
        [DispId(27), Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual string Device {
            // Device and Port are settable strings, while Driver below is read-only. Strings are
            // handed to the control exactly as given.
            get {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("Device", AxHost.ActiveXInvokeKind.PropertyGet);
                return ocx.Device;
            }
            set {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("Device", AxHost.ActiveXInvokeKind.PropertySet);
                ocx.Device = value;
            }
        }

        /// <summary>
        ///  Port Property.
        /// </summary>
        [DispId(28), Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual string Port {
            // A string pass-through guarded by the same null check as Device.
            get {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("Port", AxHost.ActiveXInvokeKind.PropertyGet);
                return ocx.Port;
            }
            set {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("Port", AxHost.ActiveXInvokeKind.PropertySet);
                ocx.Port = value;
            }
        }

        /// <summary>
        ///  Driver Property.
        /// </summary>
        [DispId(29), Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual string Driver {
            // Read-only string, so only the control can change it.
            get {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("Driver", AxHost.ActiveXInvokeKind.PropertyGet);
                return ocx.Driver;
            }
        }

        /// <summary>
        ///  DefaultDevice Property.
        /// </summary>
        [DispId(30), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual bool DefaultDevice {
            // Has no Browsable(false), so it shows in the property grid.
            // DesignerSerializationVisibility.Hidden still keeps the designer from writing it into
            // generated code.
            get {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("DefaultDevice", AxHost.ActiveXInvokeKind.PropertyGet);
                return ocx.DefaultDevice;
            }
            set {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("DefaultDevice", AxHost.ActiveXInvokeKind.PropertySet);
                ocx.DefaultDevice = value;
            }
        }

        /// <summary>
        ///  PageWidth Property.
        /// </summary>
        [DispId(31), Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual double PageWidth {
            // A double, unlike the float PaperWidth, forwarded without conversion.
            get {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("PageWidth", AxHost.ActiveXInvokeKind.PropertyGet);
                return ocx.PageWidth;
            }
            set {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("PageWidth", AxHost.ActiveXInvokeKind.PropertySet);
                ocx.PageWidth = value;
            }
        }

        /// <summary>
        ///  PageHeight Property.
        /// </summary>
        [DispId(32), Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual double PageHeight {
            // A double pass-through that pairs with PageWidth.
            get {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("PageHeight", AxHost.ActiveXInvokeKind.PropertyGet);
                return ocx.PageHeight;
            }
            set {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("PageHeight", AxHost.ActiveXInvokeKind.PropertySet);
                ocx.PageHeight = value;
            }
        }

        /// <summary>
        ///  Zoom Property.
        /// </summary>
        [DispId(33), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual double Zoom {
            // Like Version and DefaultDevice, this appears in the property grid but is never
            // serialized by the designer. The double is forwarded without clamping.
            get {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("Zoom", AxHost.ActiveXInvokeKind.PropertyGet);
                return ocx.Zoom;
            }
            set {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("Zoom", AxHost.ActiveXInvokeKind.PropertySet);
                ocx.Zoom = value;
            }
        }
    }
}
