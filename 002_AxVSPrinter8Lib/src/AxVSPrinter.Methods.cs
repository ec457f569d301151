/*
 * Exposes the printing control's methods on this AxHost wrapper so Windows Forms code can call
 * them. Every method first refuses to run when ocx is null, then passes its arguments on to ocx.
 * Most members come in pairs. The long overload forwards every argument directly. The short one
 * builds an argument array as long as the full interface signature, fills the trailing slots with
 * Missing.Value and calls the IVSPrinter member through reflection. Pictures are converted between
 * System.Drawing.Image and stdole.IPictureDisp at this boundary, so callers never handle the COM
 * picture type.
 */
namespace AxVSPrinter8Lib {
using System;
using System.Drawing.Design;
using System.Windows.Forms;

public partial class AxVSPrinter: System.Windows.Forms.AxHost {

	/// <summary>
	/// Short form of the six-argument get_RetrieveText below; only left and top are supplied.
	/// Because reflection is used, errors surface differently here: GetMethod can fail on a missing
	/// name, and exceptions from the control arrive wrapped instead of directly.
	/// </summary>
	public virtual string get_RetrieveText(object left, object top) {
		// With no control attached there is nothing to call. Throwing
		// InvalidActiveXStateException, with the method name and the MethodInvoke kind, gives a
		// clear error instead of a NullReferenceException from the ocx call further down. Every
		// method in this class repeats the same guard.
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("get_RetrieveText", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		// Six slots match the interface member's parameters: left, top, right, bottom, page and
		// clientCoords. MethodInfo.Invoke requires exactly that count and throws
		// TargetParameterCountException for any other length.
		object[] paramsArray = new Object[6];
		System.Type t=typeof(VSPrinter8Lib.IVSPrinter);
		System.Reflection.MethodInfo mi ;
		String str;
		paramsArray[0]=left;
		paramsArray[1]=top;
		// Missing.Value in the slots for right, bottom, page and clientCoords marks those
		// parameters as not supplied, so the control applies its own values for them.
		paramsArray[2]=System.Reflection.Missing.Value;
		paramsArray[3]=System.Reflection.Missing.Value;
		paramsArray[4]=System.Reflection.Missing.Value;
		paramsArray[5]=System.Reflection.Missing.Value;
		 // The member is looked up by a string name, so renaming the interface member is caught
		 // only at run time. GetMethod returns null for an unknown name and throws
		 // AmbiguousMatchException if the name matches more than one member.
		 mi=t.GetMethod("get_RetrieveText");
		 // Anything the control throws comes back wrapped in TargetInvocationException, whereas
		 // the six-argument overload lets it propagate unchanged. The cast to string passes a null
		 // result through as null.
		 str = (string) mi.Invoke(ocx,paramsArray);
		return  str;
	}

	/// <summary>
	/// Full form: every argument goes straight to the control through the typed interface call,
	/// with no reflection.
	/// </summary>
	public virtual string get_RetrieveText(object left, object top, object right, object bottom, object page, object clientCoords) {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("get_RetrieveText", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		string tmp = ocx.get_RetrieveText(left, top, right, bottom, page, clientCoords);
		return tmp;
	}

	public virtual int get_FindTag(string text) {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("get_FindTag", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		// Five slots: text, then caseSensitive, startPage, endPage and startY, where the last four
		// are left as Missing.Value.
		object[] paramsArray = new Object[5];
		System.Type t=typeof(VSPrinter8Lib.IVSPrinter);
		System.Reflection.MethodInfo mi ;
		int retType;
		paramsArray[0]=text;
		paramsArray[1]=System.Reflection.Missing.Value;
		paramsArray[2]=System.Reflection.Missing.Value;
		paramsArray[3]=System.Reflection.Missing.Value;
		paramsArray[4]=System.Reflection.Missing.Value;
		 mi=t.GetMethod("get_FindTag");
		 // Unboxing with (int) succeeds only if the control returns a boxed Int32. Any other boxed
		 // numeric type throws InvalidCastException here.
		 retType = (int) mi.Invoke(ocx,paramsArray);
		return  retType;
	}

	public virtual int get_FindTag(string text, object caseSensitive, object startPage, object endPage, object startY) {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("get_FindTag", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		// The int result is returned to the caller unchanged.
		int tmp = ocx.get_FindTag(text, caseSensitive, startPage, endPage, startY);
		return tmp;
	}

	public virtual string get_RetrieveTag(object left, object top) {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("get_RetrieveTag", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		// Same layout as the short get_RetrieveText: left and top are supplied, and right, bottom,
		// page and clientCoords are marked missing.
		object[] paramsArray = new Object[6];
		System.Type t=typeof(VSPrinter8Lib.IVSPrinter);
		System.Reflection.MethodInfo mi ;
		String str;
		paramsArray[0]=left;
		paramsArray[1]=top;
		paramsArray[2]=System.Reflection.Missing.Value;
		paramsArray[3]=System.Reflection.Missing.Value;
		paramsArray[4]=System.Reflection.Missing.Value;
		paramsArray[5]=System.Reflection.Missing.Value;
		 mi=t.GetMethod("get_RetrieveTag");
		 str = (string) mi.Invoke(ocx,paramsArray);
		return  str;
	}

	public virtual string get_RetrieveTag(object left, object top, object right, object bottom, object page, object clientCoords) {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("get_RetrieveTag", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		// Full form, forwarded directly to the control.
		string tmp = ocx.get_RetrieveTag(left, top, right, bottom, page, clientCoords);
		return tmp;
	}

	public virtual void StartTag(string text) {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("StartTag", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		// Five slots: text, then left, top, right and bottom left as Missing.Value, so the tag
		// gets no explicit bounds from this call.
		object[] paramsArray = new Object[5];
		System.Type t=typeof(VSPrinter8Lib.IVSPrinter);
		System.Reflection.MethodInfo mi ;
		paramsArray[0]=text;
		paramsArray[1]=System.Reflection.Missing.Value;
		paramsArray[2]=System.Reflection.Missing.Value;
		paramsArray[3]=System.Reflection.Missing.Value;
		paramsArray[4]=System.Reflection.Missing.Value;
		 mi=t.GetMethod("StartTag");
		mi.Invoke(ocx,paramsArray);
	}

	public virtual void StartTag(string text, object left, object top, object right, object bottom) {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("StartTag", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		// Bounds are passed through as objects, so their types are checked by the control rather
		// than by the compiler.
		ocx.StartTag(text, left, top, right, bottom);
	}

	public virtual void EndTag() {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("EndTag", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		// StartTag and EndTag are independent calls to the control. This wrapper keeps no state
		// pairing them, so any nesting or ordering rule is enforced only by the control.
		ocx.EndTag();
	}

	public virtual void MovePages(int first, int last, bool bToFront) {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("MovePages", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		// The page range and bToFront flag go to the control as given; no range check happens
		// here.
		ocx.MovePages(first, last, bToFront);
	}

	public virtual System.Drawing.Image get_LoadPicture(string fileName) {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("get_LoadPicture", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		// The control returns a COM picture object. The cast throws InvalidCastException if the
		// result is not an IPictureDisp.
		stdole.IPictureDisp pic_com = (stdole.IPictureDisp) ocx.get_LoadPicture(fileName);
		// AxHost converts the COM picture into a System.Drawing.Image, so callers never touch
		// stdole types.
		return AxHost.GetPictureFromIPicture(pic_com);
	}

	public virtual void AddLink(string linkText, string linkTarget, bool formatted) {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("AddLink", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		ocx.AddLink(linkText, linkTarget, formatted);
	}

	public virtual void AddLinkTarget(string targetText, string targetName) {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("AddLinkTarget", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		ocx.AddLinkTarget(targetText, targetName);
	}

	public virtual void GetMargins() {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetMargins", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		ocx.GetMargins();
	}

	public virtual string get_ExportNavBar(short position) {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("get_ExportNavBar", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		// Getter half of an indexed pair; position selects which entry is read.
		string tmp = ocx.get_ExportNavBar(position);
		return tmp;
	}

	public virtual void set_ExportNavBar(short position, string pVal) {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("set_ExportNavBar", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		// Setter half of the same pair; position selects which entry receives pVal.
		ocx.set_ExportNavBar(position, pVal);
	}

	public virtual void AddTableArray(string format, string header, object body) {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("AddTableArray", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		// Six slots: format, header and body are supplied, and headerShade, bodyShade and append
		// are marked missing. Unlike AddTable, body here is an object rather than a string.
		object[] paramsArray = new Object[6];
		System.Type t=typeof(VSPrinter8Lib.IVSPrinter);
		System.Reflection.MethodInfo mi ;
		paramsArray[0]=format;
		paramsArray[1]=header;
		paramsArray[2]=body;
		paramsArray[3]=System.Reflection.Missing.Value;
		paramsArray[4]=System.Reflection.Missing.Value;
		paramsArray[5]=System.Reflection.Missing.Value;
		 mi=t.GetMethod("AddTableArray");
		mi.Invoke(ocx,paramsArray);
	}

	public virtual void AddTableArray(string format, string header, object body, object headerShade, object bodyShade, object append) {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("AddTableArray", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		ocx.AddTableArray(format, header, body, headerShade, bodyShade, append);
	}

	public virtual void StartTable() {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("StartTable", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		// StartTable and EndTable, like the tag and overlay pairs, hold no state in this wrapper.
		ocx.StartTable();
	}

	public virtual void EndTable() {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("EndTable", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		ocx.EndTable();
	}

	public virtual object get_TableCell(VSPrinter8Lib.TableCellSettings setting) {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("get_TableCell", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		// Five slots: setting, then row1, col1, row2 and col2 as Missing.Value, so the control
		// decides which cells the query covers.
		object[] paramsArray = new Object[5];
		System.Type t=typeof(VSPrinter8Lib.IVSPrinter);
		System.Reflection.MethodInfo mi ;
		object returnValue;
		paramsArray[0]=setting;
		paramsArray[1]=System.Reflection.Missing.Value;
		paramsArray[2]=System.Reflection.Missing.Value;
		paramsArray[3]=System.Reflection.Missing.Value;
		paramsArray[4]=System.Reflection.Missing.Value;
		 mi=t.GetMethod("get_TableCell");
		 // The cast to object changes nothing; whatever the control returns is passed back as is.
		 returnValue = (object) mi.Invoke(ocx,paramsArray);
		return  returnValue;
	}

	public virtual object get_TableCell(VSPrinter8Lib.TableCellSettings setting, object row1, object col1, object row2, object col2) {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("get_TableCell", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		object tmp = ocx.get_TableCell(setting, row1, col1, row2, col2);
		return tmp;
	}

	public virtual void let_TableCell(VSPrinter8Lib.TableCellSettings setting, object pVal) {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("let_TableCell", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		// Order matters here: the interface member's parameters are setting, row1, col1, row2,
		// col2, pVal. The value therefore goes in the last of the six slots, after the four
		// missing range slots, and not straight after setting.
		object[] paramsArray = new Object[6];
		System.Type t=typeof(VSPrinter8Lib.IVSPrinter);
		System.Reflection.MethodInfo mi ;
		paramsArray[0]=setting;
		paramsArray[1]=System.Reflection.Missing.Value;
		paramsArray[2]=System.Reflection.Missing.Value;
		paramsArray[3]=System.Reflection.Missing.Value;
		paramsArray[4]=System.Reflection.Missing.Value;
		// Slot 5 receives pVal. Placing it at index 1 would send the value as row1 and leave the
		// actual value parameter empty.
		paramsArray[5]=pVal;
		mi=t.GetMethod("let_TableCell");
		mi.Invoke(ocx,paramsArray);
	}

	public virtual void let_TableCell(VSPrinter8Lib.TableCellSettings setting, object row1, object col1, object row2, object col2, object pVal) {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("let_TableCell", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		// Full form: the cell range and value go to the let_ member directly.
		ocx.let_TableCell(setting, row1, col1, row2, col2, pVal);
	}

	public virtual void set_TableCell(VSPrinter8Lib.TableCellSettings setting, object pVal) {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("set_TableCell", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		// Same layout as the short let_TableCell, with pVal last after four missing range slots.
		// The only difference is that this call reaches the interface's set_TableCell member.
		object[] paramsArray = new Object[6];
		System.Type t=typeof(VSPrinter8Lib.IVSPrinter);
		System.Reflection.MethodInfo mi ;
		paramsArray[0]=setting;
		paramsArray[1]=System.Reflection.Missing.Value;
		paramsArray[2]=System.Reflection.Missing.Value;
		paramsArray[3]=System.Reflection.Missing.Value;
		paramsArray[4]=System.Reflection.Missing.Value;
		paramsArray[5]=pVal;
		mi=t.GetMethod("set_TableCell");
		mi.Invoke(ocx,paramsArray);
	}

	public virtual void set_TableCell(VSPrinter8Lib.TableCellSettings setting, object row1, object col1, object row2, object col2, object pVal) {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("set_TableCell", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		// Full form of set_TableCell, forwarded directly.
		ocx.set_TableCell(setting, row1, col1, row2, col2, pVal);
	}

	public virtual void LoadDoc(string fileName) {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("LoadDoc", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		// Two slots: fileName and the omitted append flag.
		object[] paramsArray = new Object[2];
		System.Type t=typeof(VSPrinter8Lib.IVSPrinter);
		System.Reflection.MethodInfo mi ;
		paramsArray[0]=fileName;
		paramsArray[1]=System.Reflection.Missing.Value;
		 mi=t.GetMethod("LoadDoc");
		mi.Invoke(ocx,paramsArray);
	}

	public virtual void LoadDoc(string fileName, object append) {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("LoadDoc", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		ocx.LoadDoc(fileName, append);
	}

	public virtual void StartOverlay(short page) {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("StartOverlay", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		// Two slots: page and the omitted preserve flag.
		object[] paramsArray = new Object[2];
		System.Type t=typeof(VSPrinter8Lib.IVSPrinter);
		System.Reflection.MethodInfo mi ;
		paramsArray[0]=page;
		paramsArray[1]=System.Reflection.Missing.Value;
		 mi=t.GetMethod("StartOverlay");
		mi.Invoke(ocx,paramsArray);
	}

	public virtual void StartOverlay(short page, object preserve) {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("StartOverlay", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		ocx.StartOverlay(page, preserve);
	}

	public virtual void EndOverlay() {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("EndOverlay", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		// EndOverlay takes no page; the wrapper does not record which page StartOverlay opened.
		ocx.EndOverlay();
	}

	public virtual void AddTable(string format, string header, string body) {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("AddTable", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		// Six slots: format, header and a string body are supplied, and headerShade, bodyShade and
		// append are marked missing.
		object[] paramsArray = new Object[6];
		System.Type t=typeof(VSPrinter8Lib.IVSPrinter);
		System.Reflection.MethodInfo mi ;
		paramsArray[0]=format;
		paramsArray[1]=header;
		paramsArray[2]=body;
		paramsArray[3]=System.Reflection.Missing.Value;
		paramsArray[4]=System.Reflection.Missing.Value;
		paramsArray[5]=System.Reflection.Missing.Value;
		 mi=t.GetMethod("AddTable");
		mi.Invoke(ocx,paramsArray);
	}

	public virtual void AddTable(string format, string header, string body, object headerShade, object bodyShade, object append) {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("AddTable", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		ocx.AddTable(format, header, body, headerShade, bodyShade, append);
	}

	public virtual double get_TextWidth(string text) {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("get_TextWidth", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		// The cast to double turns the control's measurement into the wrapper's return type; no
		// unit conversion happens here.
		double tmp = (double) ocx.get_TextWidth(text);
		return tmp;
	}

	public virtual double get_TextHeight(string text) {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("get_TextHeight", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		double tmp = (double) ocx.get_TextHeight(text);
		return tmp;
	}

	public virtual int PrintDialog(VSPrinter8Lib.PrintDialogSettings dialogType) {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("PrintDialog", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		// Returns the control's integer result from the dialog unchanged.
		int tmp = ocx.PrintDialog(dialogType);
		return tmp;
	}

	public virtual void TextBox(string text, object x, object y, object width, object height) {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("TextBox", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		// Eight slots: text, x, y, width and height are supplied, and wrap, calc and shade are
		// Missing.Value, so five supplied plus three omitted.
		object[] paramsArray = new Object[8];
		System.Type t=typeof(VSPrinter8Lib.IVSPrinter);
		System.Reflection.MethodInfo mi ;
		paramsArray[0]=text;
		paramsArray[1]=x;
		paramsArray[2]=y;
		paramsArray[3]=width;
		paramsArray[4]=height;
		paramsArray[5]=System.Reflection.Missing.Value;
		paramsArray[6]=System.Reflection.Missing.Value;
		paramsArray[7]=System.Reflection.Missing.Value;
		 mi=t.GetMethod("TextBox");
		mi.Invoke(ocx,paramsArray);
	}

	public virtual void TextBox(string text, object x, object y, object width, object height, object wrap, object calc, object shade) {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("TextBox", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		ocx.TextBox(text, x, y, width, height, wrap, calc, shade);
	}

	public virtual void Archive(string arcFileName, string fileName, VSPrinter8Lib.ArchiveSettings action) {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("Archive", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		// Direct forward; arcFileName, fileName and action are not checked here.
		ocx.Archive(arcFileName, fileName, action);
	}

	public virtual object get_ArchiveInfo(string arcFileName, VSPrinter8Lib.ArchiveInfoSettings infoType) {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("get_ArchiveInfo", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		// Three slots: arcFileName and infoType are supplied, and index is omitted.
		object[] paramsArray = new Object[3];
		System.Type t=typeof(VSPrinter8Lib.IVSPrinter);
		System.Reflection.MethodInfo mi ;
		object fileIndex;
		paramsArray[0]=arcFileName;
		paramsArray[1]=infoType;
		paramsArray[2]=System.Reflection.Missing.Value;
		 mi=t.GetMethod("get_ArchiveInfo");
		 // Despite the variable's name, it holds whatever the control returns for infoType, not
		 // only an index.
		 fileIndex = (object) mi.Invoke(ocx,paramsArray);
		return  fileIndex;
	}

	public virtual object get_ArchiveInfo(string arcFileName, VSPrinter8Lib.ArchiveInfoSettings infoType, object index) {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("get_ArchiveInfo", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		object tmp = ocx.get_ArchiveInfo(arcFileName, infoType, index);
		return tmp;
	}

	public virtual void SaveDoc(string fileName) {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SaveDoc", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		// Four slots: fileName, then compress, fromPage and toPage marked missing, so the page
		// range and compression are left to the control.
		object[] paramsArray = new Object[4];
		System.Type t=typeof(VSPrinter8Lib.IVSPrinter);
		System.Reflection.MethodInfo mi ;
		paramsArray[0]=fileName;
		paramsArray[1]=System.Reflection.Missing.Value;
		paramsArray[2]=System.Reflection.Missing.Value;
		paramsArray[3]=System.Reflection.Missing.Value;
		 mi=t.GetMethod("SaveDoc");
		mi.Invoke(ocx,paramsArray);
	}

	public virtual void SaveDoc(string fileName, object compress, object fromPage, object toPage) {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SaveDoc", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		ocx.SaveDoc(fileName, compress, fromPage, toPage);
	}

	public virtual void DrawPicture(System.Drawing.Image picture, object left, object top) {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("DrawPicture", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		// The Image is converted to a COM picture before the call, because the interface member
		// takes an IPictureDisp.
		stdole.IPictureDisp tmp0 = (stdole.IPictureDisp) AxHost.GetIPictureFromPicture(picture);
		// Seven slots: the converted picture, left and top, then width, height, align and shade
		// left missing.
		object[] paramsArray = new Object[7];
		System.Type t=typeof(VSPrinter8Lib.IVSPrinter);
		System.Reflection.MethodInfo mi ;
		paramsArray[0]=tmp0;
		paramsArray[1]=left;
		paramsArray[2]=top;
		paramsArray[3]=System.Reflection.Missing.Value;
		paramsArray[4]=System.Reflection.Missing.Value;
		paramsArray[5]=System.Reflection.Missing.Value;
		paramsArray[6]=System.Reflection.Missing.Value;
		 mi=t.GetMethod("DrawPicture");
		mi.Invoke(ocx,paramsArray);
	}

	public virtual void DrawPicture(System.Drawing.Image picture, object left, object top, object width, object height, object align, object shade) {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("DrawPicture", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		// Same Image-to-IPictureDisp conversion as the short overload, then a direct call with all
		// seven arguments.
		stdole.IPictureDisp tmp0 = (stdole.IPictureDisp) AxHost.GetIPictureFromPicture(picture);
		ocx.DrawPicture(tmp0, left, top, width, height, align, shade);
	}

	public virtual void ClientToPage(ref float x, ref float y) {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("ClientToPage", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		// Three slots: x and y are boxed into the array and page is omitted. Reflection writes the
		// by-ref results back into this array, not into the caller's variables.
		object[] paramsArray = new Object[3];
		System.Type t=typeof(VSPrinter8Lib.IVSPrinter);
		System.Reflection.MethodInfo mi ;
		paramsArray[0]=x;
		paramsArray[1]=y;
		paramsArray[2]=System.Reflection.Missing.Value;
		 mi=t.GetMethod("ClientToPage");
		mi.Invoke(ocx,paramsArray);
		// Copying slots 0 and 1 back after Invoke is what makes x and y act as ref. Without it the
		// caller would keep its original coordinates. The unboxing casts require the control to
		// return floats in those slots.
		x=(float)paramsArray[0];
		y=(float)paramsArray[1];
	}

	public virtual void ClientToPage(ref float x, ref float y, ref object page) {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("ClientToPage", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		// With the typed interface call, the ref arguments go straight through, so x, y and page
		// are updated by the control itself.
		ocx.ClientToPage(ref x, ref y, ref page);
	}

	public virtual void PageToClient(ref float x, ref float y) {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("PageToClient", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		// Only the two-coordinate form exists here, so no reflection is needed.
		ocx.PageToClient(ref x, ref y);
	}

	public virtual void EndDoc() {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("EndDoc", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		// EndDoc, KillDoc, NewPage and NewColumn are plain forwards; any order the document calls
		// need is enforced by the control, not by this class.
		ocx.EndDoc();
	}

	public virtual void KillDoc() {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("KillDoc", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		ocx.KillDoc();
	}

	public virtual void NewPage() {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("NewPage", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		ocx.NewPage();
	}

	public virtual void NewColumn() {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("NewColumn", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		ocx.NewColumn();
	}

	public virtual void PrintDoc() {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("PrintDoc", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		// All three slots, choose, fromPage and toPage, are Missing.Value, so the control uses its
		// own defaults for the whole print call.
		object[] paramsArray = new Object[3];
		System.Type t=typeof(VSPrinter8Lib.IVSPrinter);
		System.Reflection.MethodInfo mi ;
		paramsArray[0]=System.Reflection.Missing.Value;
		paramsArray[1]=System.Reflection.Missing.Value;
		paramsArray[2]=System.Reflection.Missing.Value;
		 mi=t.GetMethod("PrintDoc");
		mi.Invoke(ocx,paramsArray);
	}

	public virtual void PrintDoc(object choose, object fromPage, object toPage) {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("PrintDoc", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		// Full form with explicit choose and page range.
		ocx.PrintDoc(choose, fromPage, toPage);
	}

	public virtual void PrintFile(string fileName) {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("PrintFile", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		// The file name is passed on unchecked.
		ocx.PrintFile(fileName);
	}

	public virtual void DrawLine(object x1, object y1) {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("DrawLine", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		// Four slots: x1 and y1 are supplied, and x2 and y2 are left missing.
		object[] paramsArray = new Object[4];
		System.Type t=typeof(VSPrinter8Lib.IVSPrinter);
		System.Reflection.MethodInfo mi ;
		paramsArray[0]=x1;
		paramsArray[1]=y1;
		paramsArray[2]=System.Reflection.Missing.Value;
		paramsArray[3]=System.Reflection.Missing.Value;
		 mi=t.GetMethod("DrawLine");
		mi.Invoke(ocx,paramsArray);
	}

	public virtual void DrawLine(object x1, object y1, object x2, object y2) {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("DrawLine", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		// Full form with both end points, forwarded directly.
		ocx.DrawLine(x1, y1, x2, y2);
	}

	public virtual void DrawRectangle(object x1, object y1, object x2, object y2) {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("DrawRectangle", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		// Six slots: the four corners are supplied, and radius1 and radius2 are omitted.
		object[] paramsArray = new Object[6];
		System.Type t=typeof(VSPrinter8Lib.IVSPrinter);
		System.Reflection.MethodInfo mi ;
		paramsArray[0]=x1;
		paramsArray[1]=y1;
		paramsArray[2]=x2;
		paramsArray[3]=y2;
		paramsArray[4]=System.Reflection.Missing.Value;
		paramsArray[5]=System.Reflection.Missing.Value;
		 mi=t.GetMethod("DrawRectangle");
		mi.Invoke(ocx,paramsArray);
	}

	public virtual void DrawRectangle(object x1, object y1, object x2, object y2, object radius1, object radius2) {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("DrawRectangle", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		// Full form including both radii.
		ocx.DrawRectangle(x1, y1, x2, y2, radius1, radius2);
	}

	public virtual void DrawCircle(object centerX, object centerY, object radius) {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("DrawCircle", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		// Five slots: centre and radius are supplied, and start and end are omitted.
		object[] paramsArray = new Object[5];
		System.Type t=typeof(VSPrinter8Lib.IVSPrinter);
		System.Reflection.MethodInfo mi ;
		paramsArray[0]=centerX;
		paramsArray[1]=centerY;
		paramsArray[2]=radius;
		paramsArray[3]=System.Reflection.Missing.Value;
		paramsArray[4]=System.Reflection.Missing.Value;
		 mi=t.GetMethod("DrawCircle");
		mi.Invoke(ocx,paramsArray);
	}

	public virtual void DrawCircle(object centerX, object centerY, object radius, object start, object end) {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("DrawCircle", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		// Full form with start and end, forwarded directly.
		ocx.DrawCircle(centerX, centerY, radius, start, end);
	}

	public virtual void DrawEllipse(object x1, object y1, object x2, object y2) {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("DrawEllipse", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		// Six slots: the bounding corners are supplied, and start and end are omitted.
		object[] paramsArray = new Object[6];
		System.Type t=typeof(VSPrinter8Lib.IVSPrinter);
		System.Reflection.MethodInfo mi ;
		paramsArray[0]=x1;
		paramsArray[1]=y1;
		paramsArray[2]=x2;
		paramsArray[3]=y2;
		paramsArray[4]=System.Reflection.Missing.Value;
		paramsArray[5]=System.Reflection.Missing.Value;
		 mi=t.GetMethod("DrawEllipse");
		mi.Invoke(ocx,paramsArray);
	}

	public virtual void DrawEllipse(object x1, object y1, object x2, object y2, object start, object end) {
		if (ocx == null) {
			throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("DrawEllipse", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
		}

		// Full form with start and end, forwarded directly.
		ocx.DrawEllipse(x1, y1, x2, y2, start, end);
	}
}
}
