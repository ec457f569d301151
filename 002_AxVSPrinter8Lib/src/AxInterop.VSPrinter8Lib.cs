/*
 * Forwards a set of layout, colour, scrolling, margin, pen and brush properties from a Windows
 * Forms AxHost wrapper to the COM interface held in ocx. Each accessor first checks ocx for null
 * and, if it is null, throws AxHost.InvalidActiveXStateException naming the property and whether a
 * get or a set failed; otherwise it passes the value straight through. The colour properties
 * convert between System.Drawing.Color and the OLE colour integer on the COM side, while every
 * other property passes its value unchanged, with object-typed ones travelling as COM variants.
 * Every property is hidden from designer serialization, so values chosen at design time are not
 * written into form code and must be assigned in code once ocx is available. Action and Draw have
 * setters only.
 */
namespace AxVSPrinter8Lib {
    using System;
    using System.ComponentModel;
    using System.Runtime.InteropServices;
    using System.Windows.Forms;
    
    
    public partial class AxVSPrinter : AxHost {
        /// <summary>
        /// DispId records the COM dispatch identifier of the member.
        /// DesignerSerializationVisibility.Hidden keeps the Windows Forms designer from writing
        /// this property into the form's initialization code, so a design-time value would not
        /// persist.
        /// </summary>
        [DispId(34)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual bool PhysicalPage {
            get {
                // Every accessor in this class starts with this null check. Without it, a read
                // before ocx is assigned would fail on the next line with a bare
                // NullReferenceException instead of an exception that names the property and the
                // kind of access.
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("PhysicalPage", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                // The interop layer turns the COM boolean into a .NET bool, so the caller sees
                // only true or false, whatever non-zero value the COM side uses.
                return this.ocx.PhysicalPage;
            }
            set {
                if ((this.ocx == null)) {
                    // Passing PropertySet instead of PropertyGet makes a failed assignment
                    // distinguishable from a failed read in the exception, which helps when both
                    // happen during form start-up.
                    throw new AxHost.InvalidActiveXStateException("PhysicalPage", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.PhysicalPage = value;
            }
        }
        
        /// <summary>
        /// ComAliasName notes that the COM side holds this value as an unsigned 32-bit OLE colour,
        /// while the wrapper exposes it as System.Drawing.Color. The conversion happens in the
        /// accessors below, not in the interop marshaller.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [DispId(35)]
        [ComAliasName("System.UInt32")]
        public virtual System.Drawing.Color EmptyColor {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("EmptyColor", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                // GetColorFromOleColor unpacks the OLE integer, which keeps red in the lowest
                // byte. For example, 255 (0x0000FF) becomes a Color with R=255, G=0, B=0, and the
                // returned colour is opaque.
                return AxHost.GetColorFromOleColor(this.ocx.EmptyColor);
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("EmptyColor", AxHost.ActiveXInvokeKind.PropertySet);
                }
                // GetOleColorFromColor packs the colour with blue in the third byte. For example,
                // Color.Blue (R=0, G=0, B=255) goes out as 0xFF0000, which is 16711680. OLE
                // colours carry no alpha, so a semi-transparent colour written here reads back
                // through the getter as opaque.
                this.ocx.EmptyColor = AxHost.GetOleColorFromColor(value);
            }
        }
        
        /// <summary>
        /// Same conversion pattern as EmptyColor. Getter and setter each convert on every call, so
        /// nothing is cached on the .NET side, and a read always reflects what the control
        /// currently holds.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [ComAliasName("System.UInt32")]
        [DispId(36)]
        public virtual System.Drawing.Color BrushColor {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("BrushColor", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                // A colour read here has been through two conversions if it was set from .NET. An
                // RGB colour survives the round trip except for its alpha and its name, because
                // only the numeric channels reach the COM side.
                return AxHost.GetColorFromOleColor(this.ocx.BrushColor);
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("BrushColor", AxHost.ActiveXInvokeKind.PropertySet);
                }
                // Known system colours are not resolved to RGB by GetOleColorFromColor. For
                // example, SystemColors.Window goes out as 0x80000005, a system-colour index, so
                // the stored value follows the system palette, not the colour shown at assignment
                // time.
                this.ocx.BrushColor = AxHost.GetOleColorFromColor(value);
            }
        }
        
        /// <summary>
        /// PenColor uses the same unsigned OLE colour alias and the same two-way conversion as
        /// BrushColor. The two are separate COM properties, so setting one never changes the other.
        /// </summary>
        [ComAliasName("System.UInt32")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [DispId(37)]
        public virtual System.Drawing.Color PenColor {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("PenColor", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                // Conversion on read: if the COM side reports a system-colour index, such as a
                // value with the 0x80000000 bit set, GetColorFromOleColor maps it back to the
                // matching system colour, not to a fixed RGB value.
                return AxHost.GetColorFromOleColor(this.ocx.PenColor);
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("PenColor", AxHost.ActiveXInvokeKind.PropertySet);
                }
                // No validation happens before the call. Any Color is accepted, and the only thing
                // the wrapper can reject is a null ocx.
                this.ocx.PenColor = AxHost.GetOleColorFromColor(value);
            }
        }
        
        /// <summary>
        /// TextColor follows the same get/convert and convert/set steps as the other colour
        /// properties. Only the COM member it reaches and its dispatch identifier differ.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [ComAliasName("System.UInt32")]
        [DispId(38)]
        public virtual System.Drawing.Color TextColor {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("TextColor", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                // Read path: COM unsigned colour, then GetColorFromOleColor, then Color. An
                // exception raised inside the COM property propagates to the caller unchanged,
                // since nothing here catches it.
                return AxHost.GetColorFromOleColor(this.ocx.TextColor);
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("TextColor", AxHost.ActiveXInvokeKind.PropertySet);
                }
                // Write path: Color, then GetOleColorFromColor, then COM. For example,
                // Color.FromArgb(128, 0, 255, 0) is sent as 0x00FF00 (65280), and its 128 alpha is
                // lost.
                this.ocx.TextColor = AxHost.GetOleColorFromColor(value);
            }
        }
        
        /// <summary>
        /// HdrColor is the last of the five colour properties sharing the ComAliasName and
        /// conversion pattern; the properties after it pass their values without conversion.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [DispId(39)]
        [ComAliasName("System.UInt32")]
        public virtual System.Drawing.Color HdrColor {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("HdrColor", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                // The returned Color is built fresh on each read, so comparing it with a named
                // Color using == can be false even when the channels match, because Color equality
                // also compares names.
                return AxHost.GetColorFromOleColor(this.ocx.HdrColor);
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("HdrColor", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.HdrColor = AxHost.GetOleColorFromColor(value);
            }
        }
        
        /// <summary>
        /// The double is passed to the COM side unchanged. The wrapper applies no range check, so
        /// negative values, zero, infinity or NaN all reach the control exactly as given.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [DispId(40)]
        public virtual double LargeChangeHorz {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("LargeChangeHorz", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                // Returns whatever the control currently holds for the horizontal large step; the
                // wrapper keeps no copy of it.
                return this.ocx.LargeChangeHorz;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("LargeChangeHorz", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.LargeChangeHorz = value;
            }
        }
        
        /// <summary>
        /// Vertical counterpart of LargeChangeHorz. The two are independent COM properties, so
        /// setting both directions to one step takes two assignments.
        /// </summary>
        [DispId(41)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual double LargeChangeVert {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("LargeChangeVert", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.LargeChangeVert;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("LargeChangeVert", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.LargeChangeVert = value;
            }
        }
        
        /// <summary>
        /// Another plain double passthrough. Like the large-change pair, its horizontal and
        /// vertical members are separate, and each throws independently when ocx is null.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [DispId(42)]
        public virtual double SmallChangeHorz {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("SmallChangeHorz", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.SmallChangeHorz;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("SmallChangeHorz", AxHost.ActiveXInvokeKind.PropertySet);
                }
                // No conversion or clamping happens here; for example, 0.5 arrives on the COM side
                // as 0.5 exactly, since double maps directly to the COM double type.
                this.ocx.SmallChangeHorz = value;
            }
        }
        
        /// <summary>
        /// Vertical small-step value, forwarded unchanged in both directions like SmallChangeHorz.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [DispId(43)]
        public virtual double SmallChangeVert {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("SmallChangeVert", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.SmallChangeVert;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("SmallChangeVert", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.SmallChangeVert = value;
            }
        }
        
        /// <summary>
        /// Track is a plain boolean passthrough. Its getter and setter each hit the COM interface
        /// directly, so repeated reads each cost a COM call.
        /// </summary>
        [DispId(44)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual bool Track {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("Track", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.Track;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("Track", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.Track = value;
            }
        }
        
        /// <summary>
        /// The dispatch identifier jumps from 44 to 46 here. Identifiers need not be contiguous,
        /// and each attribute must keep the value the control assigns to that member.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [DispId(46)]
        public virtual bool ProportionalBars {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("ProportionalBars", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.ProportionalBars;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("ProportionalBars", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.ProportionalBars = value;
            }
        }
        
        /// <summary>
        /// Browsable(false) also hides ScrollLeft from the Properties window, unlike most
        /// properties in this class, which only suppress serialization. It stays fully usable from
        /// code.
        /// </summary>
        [DispId(47)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public virtual double ScrollLeft {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("ScrollLeft", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.ScrollLeft;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("ScrollLeft", AxHost.ActiveXInvokeKind.PropertySet);
                }
                // The position is forwarded as given. Whether an out-of-range value is clamped or
                // rejected is up to the COM side, since the wrapper does no check.
                this.ocx.ScrollLeft = value;
            }
        }
        
        /// <summary>
        /// Vertical scroll position. Like ScrollLeft, it is hidden both from the Properties window
        /// and from designer serialization.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        [DispId(48)]
        public virtual double ScrollTop {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("ScrollTop", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.ScrollTop;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("ScrollTop", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.ScrollTop = value;
            }
        }
        
        /// <summary>
        /// Typed as object, so the value crosses to COM as a variant. No compile-time type check
        /// applies, and a value of the wrong kind is caught, if at all, only by the control during
        /// the assignment.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [DispId(49)]
        public virtual object MarginLeft {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("MarginLeft", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                // The getter returns the boxed variant content, so callers must cast or convert
                // it. The runtime type depends on what the control returns, not on what was last
                // assigned.
                return this.ocx.MarginLeft;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("MarginLeft", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.MarginLeft = value;
            }
        }
        
        /// <summary>
        /// Same object passthrough as MarginLeft. Each of the four page margins is a separate COM
        /// property with its own dispatch identifier, from 49 to 52.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [DispId(50)]
        public virtual object MarginTop {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("MarginTop", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.MarginTop;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("MarginTop", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.MarginTop = value;
            }
        }
        
        /// <summary>
        /// Right margin, forwarded as a variant without conversion in either direction.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [DispId(51)]
        public virtual object MarginRight {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("MarginRight", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.MarginRight;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("MarginRight", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.MarginRight = value;
            }
        }
        
        /// <summary>
        /// Bottom margin completes the four-margin set. Setting all four takes four COM calls, each
        /// guarded by its own null check.
        /// </summary>
        [DispId(52)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual object MarginBottom {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("MarginBottom", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.MarginBottom;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("MarginBottom", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.MarginBottom = value;
            }
        }
        
        /// <summary>
        /// Indentation values are also object-typed variants, so they share the margins' rules: no
        /// .NET-side validation, and any rejection surfaces from the COM call.
        /// </summary>
        [DispId(53)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual object IndentLeft {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("IndentLeft", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.IndentLeft;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("IndentLeft", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.IndentLeft = value;
            }
        }
        
        /// <summary>
        /// Right indent, passed through unchanged in both directions.
        /// </summary>
        [DispId(54)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual object IndentRight {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("IndentRight", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.IndentRight;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("IndentRight", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.IndentRight = value;
            }
        }
        
        /// <summary>
        /// Forwarded like the other indents; the wrapper does not relate it to IndentLeft in any
        /// way, so any interaction between the two is handled on the COM side.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [DispId(55)]
        public virtual object IndentFirst {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("IndentFirst", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.IndentFirst;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("IndentFirst", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.IndentFirst = value;
            }
        }
        
        /// <summary>
        /// Tab indent, another unconverted variant passthrough.
        /// </summary>
        [DispId(56)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual object IndentTab {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("IndentTab", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.IndentTab;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("IndentTab", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.IndentTab = value;
            }
        }
        
        /// <summary>
        /// LineSpacing is an object as well, so the value set is handed over as is. For example, a
        /// double assigned here travels as a VT_R8 variant.
        /// </summary>
        [DispId(57)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual object LineSpacing {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("LineSpacing", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.LineSpacing;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("LineSpacing", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.LineSpacing = value;
            }
        }
        
        /// <summary>
        /// Columns is a short, so the compiler limits values to -32768 through 32767, and an int
        /// must be cast first. The wrapper adds no check for zero or negative counts.
        /// </summary>
        [DispId(58)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual short Columns {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("Columns", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.Columns;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("Columns", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.Columns = value;
            }
        }
        
        /// <summary>
        /// Column spacing travels as a variant, independent of Columns. Changing one does not touch
        /// the other on the .NET side.
        /// </summary>
        [DispId(59)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual object ColumnSpacing {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("ColumnSpacing", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.ColumnSpacing;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("ColumnSpacing", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.ColumnSpacing = value;
            }
        }
        
        /// <summary>
        /// ShowGuides uses the interop enum type, so the compiler blocks plain integers. A cast
        /// integer outside the defined members still passes through unchecked.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [DispId(60)]
        public virtual VSPrinter8Lib.ShowGuideSettings ShowGuides {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("ShowGuides", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.ShowGuides;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("ShowGuides", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.ShowGuides = value;
            }
        }
        
        /// <summary>
        /// Header margin, forwarded as a variant like the four page margins.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [DispId(61)]
        public virtual object MarginHeader {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("MarginHeader", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.MarginHeader;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("MarginHeader", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.MarginHeader = value;
            }
        }
        
        /// <summary>
        /// Footer margin, passed through unchanged.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [DispId(62)]
        public virtual object MarginFooter {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("MarginFooter", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.MarginFooter;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("MarginFooter", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.MarginFooter = value;
            }
        }
        
        /// <summary>
        /// Space-before value, sent as a variant with no conversion.
        /// </summary>
        [DispId(63)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual object SpaceBefore {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("SpaceBefore", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.SpaceBefore;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("SpaceBefore", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.SpaceBefore = value;
            }
        }
        
        /// <summary>
        /// Space-after value, forwarded the same way as SpaceBefore; the two are separate COM
        /// properties.
        /// </summary>
        [DispId(64)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual object SpaceAfter {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("SpaceAfter", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.SpaceAfter;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("SpaceAfter", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.SpaceAfter = value;
            }
        }

        /// <summary>
        /// Action has a setter but no getter, so C# rejects any read at compile time. Each
        /// assignment is a single COM call carrying the enum value, and it is hidden from both the
        /// Properties window and serialization.
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [DispId(72)]
        public virtual VSPrinter8Lib.ActionSettings Action {
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("Action", AxHost.ActiveXInvokeKind.PropertySet);
                }
                // The enum value is forwarded as is. Assigning the same value twice makes two
                // separate COM calls, because the wrapper keeps no state to skip repeats.
                this.ocx.Action = value;
            }
        }
        
        /// <summary>
        /// Draw is write-only like Action. It is also kept out of the Properties window, so it can
        /// only be used from code.
        /// </summary>
        [DispId(73)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public virtual VSPrinter8Lib.DrawSettings Draw {
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("Draw", AxHost.ActiveXInvokeKind.PropertySet);
                }
                // The enum is handed to the COM side unchanged. Any values that the draw depends
                // on, such as coordinates or pen settings, must be set on their own properties
                // before this assignment, since this setter passes only the enum.
                this.ocx.Draw = value;
            }
        }
        
        /// <summary>
        /// BrushStyle is a readable and writable enum passthrough. Unlike Draw, its current value
        /// can be read back.
        /// </summary>
        [DispId(74)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual VSPrinter8Lib.BrushStyleSettings BrushStyle {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("BrushStyle", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.BrushStyle;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("BrushStyle", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.BrushStyle = value;
            }
        }
        
        /// <summary>
        /// PenStyle works like BrushStyle: an enum typed against the interop library, with no check
        /// beyond the compiler's type check.
        /// </summary>
        [DispId(75)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual VSPrinter8Lib.PenStyleSettings PenStyle {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("PenStyle", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.PenStyle;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("PenStyle", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.PenStyle = value;
            }
        }
        
        /// <summary>
        /// PenWidth is an object-typed variant, so any numeric or other value reaches the control
        /// as given; the getter returns it boxed.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [DispId(76)]
        public virtual object PenWidth {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("PenWidth", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.PenWidth;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("PenWidth", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.PenWidth = value;
            }
        }
        
        /// <summary>
        /// X1 through Y2 are object-typed coordinates hidden from the Properties window and from
        /// serialization. Each is a separate COM property, so a coordinate pair takes two
        /// assignments.
        /// </summary>
        [DispId(77)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public virtual object X1 {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("X1", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.X1;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("X1", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.X1 = value;
            }
        }
        
        /// <summary>
        /// Y1 pairs with X1 but is set independently; the wrapper never updates both together.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        [DispId(78)]
        public virtual object Y1 {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("Y1", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.Y1;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("Y1", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.Y1 = value;
            }
        }
        
        /// <summary>
        /// X2 is the second horizontal coordinate, forwarded as a variant like X1.
        /// </summary>
        [DispId(79)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public virtual object X2 {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("X2", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.X2;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("X2", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.X2 = value;
            }
        }
        
        /// <summary>
        /// Y2 is the last coordinate. Its getter and setter follow the same guard-then-forward
        /// pattern as every accessor in this class.
        /// </summary>
        [DispId(80)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public virtual object Y2 {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("Y2", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.Y2;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("Y2", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.Y2 = value;
            }
        }
    }
}
