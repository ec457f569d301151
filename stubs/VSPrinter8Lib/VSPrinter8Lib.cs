// Stand-in for the VSPrinter8 control's COM interop assembly (VSPrinter8Lib), which is not to be
// had here. The control itself is a renderer and print driver: this holds its types and nothing
// more. IVSPrinter has the properties and methods the AxVSPrinter wrapper calls (one method per
// name; the wrapper's short overloads find theirs by name), _IVSPrinterEvents the methods its
// event sink implements, and the enums it names carry no values known here.
using System.Runtime.InteropServices;

namespace VSPrinter8Lib
{
    /// <summary>
    /// Unlike the interfaces tlbimp generates in a COM interop assembly, this one carries no
    /// ComImport, Guid or InterfaceType attributes, and its members carry no DispId. It is a plain
    /// .NET interface: a managed object or a proxy can stand behind it, but a real VSPrinter COM
    /// object cannot be cast to it.
    /// </summary>
    public interface IVSPrinter
    {
        string AbortCaption { get; set; }
        string AbortTextButton { get; set; }
        string AbortTextDevice { get; set; }
        string AbortTextPage { get; set; }
        bool AbortWindow { get; set; }
        AbortWindowPosSettings AbortWindowPos { get; set; }
        string AccessibleDescription { get; set; }
        string AccessibleName { get; set; }
        object AccessibleRole { get; set; }
        string AccessibleValue { get; set; }
        ActionSettings Action { set; }
        AppearanceSettings Appearance { get; set; }
        bool AutoLinkNavigate { get; set; }
        uint BackColor { get; set; }
        BorderStyleSettings BorderStyle { get; set; }
        uint BrushColor { get; set; }
        BrushStyleSettings BrushStyle { get; set; }
        string CalcTextRTF { set; }
        CollateSettings Collate { get; set; }
        ColorModeSettings ColorMode { get; set; }
        object ColumnSpacing { get; set; }
        short Columns { get; set; }
        short Copies { get; set; }
        short DPI { get; }
        bool DefaultDevice { get; set; }
        string Device { get; set; }
        string DocName { get; set; }
        DrawSettings Draw { set; }
        string Driver { get; }
        DuplexSettings Duplex { get; set; }
        uint EmptyColor { get; set; }
        bool Enabled { get; set; }
        PrinterErrorSettings Error { get; }
        string ErrorDescription { get; }
        string ExportFile { get; set; }
        ExportFormatSettings ExportFormat { get; set; }
        string ExportRaw { set; }
        string FileName { get; set; }
        stdole.IFontDisp Font { get; set; }
        bool FontBold { get; set; }
        bool FontItalic { get; set; }
        string FontName { get; set; }
        float FontSize { get; set; }
        bool FontStrikethru { get; set; }
        bool FontUnderline { get; set; }
        uint HdrColor { get; set; }
        object IndentFirst { get; set; }
        object IndentLeft { get; set; }
        object IndentRight { get; set; }
        object IndentTab { get; set; }
        double LargeChangeHorz { get; set; }
        double LargeChangeVert { get; set; }
        object LineSpacing { get; set; }
        object MarginBottom { get; set; }
        object MarginFooter { get; set; }
        object MarginHeader { get; set; }
        object MarginLeft { get; set; }
        object MarginRight { get; set; }
        object MarginTop { get; set; }
        stdole.IPictureDisp MouseIcon { get; set; }
        MousePointerSettings MousePointer { get; set; }
        short NDevices { get; }
        short NPorts { get; }
        NavBarSettings NavBar { get; set; }
        uint NavBarColor { get; set; }
        string NavBarMenuText { get; set; }
        string NavBarText { get; set; }
        NavigationSettings Navigation { get; set; }
        OrientationSettings Orientation { get; set; }
        string OutputFileName { get; set; }
        double PageHeight { get; set; }
        double PageWidth { get; set; }
        stdole.IPictureDisp PalettePicture { get; set; }
        PaperBinSettings PaperBin { get; set; }
        float PaperHeight { get; set; }
        PaperSizeSettings PaperSize { get; set; }
        float PaperWidth { get; set; }
        uint PenColor { get; set; }
        PenStyleSettings PenStyle { get; set; }
        object PenWidth { get; set; }
        bool PhysicalPage { get; set; }
        stdole.IPictureDisp Picture { get; set; }
        string Port { get; set; }
        PrintQualitySettings PrintQuality { get; set; }
        bool ProportionalBars { get; set; }
        ReadyStateSettings ReadyState { get; }
        short ScaleOutput { get; set; }
        double ScrollLeft { get; set; }
        double ScrollTop { get; set; }
        ShowGuideSettings ShowGuides { get; set; }
        double SmallChangeHorz { get; set; }
        double SmallChangeVert { get; set; }
        object SpaceAfter { get; set; }
        object SpaceBefore { get; set; }
        VSPrinterStyle Styles { get; }
        object TablePen { get; set; }
        object TablePenLR { get; set; }
        object TablePenTB { get; set; }
        uint TextColor { get; set; }
        bool Track { get; set; }
        TrueTypeSettings TrueType { get; set; }
        string URL { get; set; }
        short Version { get; set; }
        object X1 { get; set; }
        object X2 { get; set; }
        object Y1 { get; set; }
        object Y2 { get; set; }
        double Zoom { get; set; }
        ZoomModeSettings ZoomMode { get; set; }
        int hWnd { get; }
        void About();
        void AddLink(string linkText, string linkTarget, bool formatted);
        void AddLinkTarget(string targetText, string targetName);
        void AddTable(string format, string header, string body, [Optional] object headerShade, [Optional] object bodyShade, [Optional] object append);
        void AddTableArray(string format, string header, object body, [Optional] object headerShade, [Optional] object bodyShade, [Optional] object append);
        void Archive(string arcFileName, string fileName, ArchiveSettings action);
        void Clear();
        void ClientToPage(ref float x, ref float y, [Optional] ref object page);
        void DrawCircle(object centerX, object centerY, object radius, [Optional] object start, [Optional] object end);
        void DrawEllipse(object x1, object y1, object x2, object y2, [Optional] object start, [Optional] object end);
        void DrawLine(object x1, object y1, [Optional] object x2, [Optional] object y2);
        void DrawPicture(stdole.IPictureDisp picture, object left, object top, [Optional] object width, [Optional] object height, [Optional] object align, [Optional] object shade);
        void DrawRectangle(object x1, object y1, object x2, object y2, [Optional] object radius1, [Optional] object radius2);
        void EndDoc();
        void EndOverlay();
        void EndTable();
        void EndTag();
        void GetMargins();
        void KillDoc();
        void LoadDoc(string fileName, [Optional] object append);
        void MovePages(int first, int last, bool bToFront);
        void NewColumn();
        void NewPage();
        void PageToClient(ref float x, ref float y);
        int PrintDialog(PrintDialogSettings dialogType);
        void PrintDoc([Optional] object choose, [Optional] object fromPage, [Optional] object toPage);
        void PrintFile(string fileName);
        void Refresh();
        void SaveDoc(string fileName, [Optional] object compress, [Optional] object fromPage, [Optional] object toPage);
        void ScrollIntoView(object left, object top, [Optional] object right, [Optional] object bottom);
        void StartDoc();
        void StartOverlay(short page, [Optional] object preserve);
        void StartTable();
        void StartTag(string text, [Optional] object left, [Optional] object top, [Optional] object right, [Optional] object bottom);
        void TextBox(string text, object x, object y, object width, object height, [Optional] object wrap, [Optional] object calc, [Optional] object shade);
        object get_ArchiveInfo(string arcFileName, ArchiveInfoSettings infoType, [Optional] object index);
        string get_Devices(ref short i);
        string get_ExportNavBar(short position);
        int get_FindTag(string text, [Optional] object caseSensitive, [Optional] object startPage, [Optional] object endPage, [Optional] object startY);
        int get_FindText(string text, [Optional] object caseSensitive, [Optional] object startPage, [Optional] object endPage, [Optional] object startY);
        stdole.IPictureDisp get_LoadPicture(string fileName);
        bool get_PaperBins(PaperBinSettings paperBin);
        bool get_PaperSizes(PaperSizeSettings paperSize);
        string get_Ports(ref short i);
        string get_RetrieveTag(object left, object top, [Optional] object right, [Optional] object bottom, [Optional] object page, [Optional] object clientCoords);
        string get_RetrieveText(object left, object top, [Optional] object right, [Optional] object bottom, [Optional] object page, [Optional] object clientCoords);
        object get_TableCell(TableCellSettings setting, [Optional] object row1, [Optional] object col1, [Optional] object row2, [Optional] object col2);
        double get_TextHeight(string text);
        double get_TextWidth(string text);
        void let_TableCell(TableCellSettings setting, [Optional] object row1, [Optional] object col1, [Optional] object row2, [Optional] object col2, [Optional] object pVal);
        void set_ExportNavBar(short position, string pVal);
        void set_TableCell(TableCellSettings setting, [Optional] object row1, [Optional] object col1, [Optional] object row2, [Optional] object col2, [Optional] object pVal);

    }

    /// <summary>
    /// An interop assembly marks the control's event interface as a dispatch interface with a Guid
    /// and gives each method a DispId. This stub has none of these, so the control could not call a
    /// sink through it by dispatch ID.
    /// </summary>
    public interface _IVSPrinterEvents
    {
        void AfterUserScroll();
        void BeforeTableCell(int row, int col, ref string text, ref bool keepFiring);
        void AfterTableCell(int row, int col, double left, double top, double right, double bottom, ref string text, ref bool keepFiring);
        void LayoutThumbnails(ref short pagesX);
        void MouseLink(ref string link, bool clicked, ref short cancel);
        void Click();
        void DblClick();
        void MouseDown(short button, short shift, float x, float y);
        void MouseMove(short button, short shift, float x, float y);
        void MouseUp(short button, short shift, float x, float y);
        void KeyDown(ref short keyCode, short shift);
        void KeyPress(ref short keyAscii);
        void KeyUp(ref short keyCode, short shift);
        void StartDoc();
        void NewLine();
        void NewColumn();
        void NewPage();
        void EndPage();
        void EndDoc();
        void Error();
        void ResetDC();
        void SavingDoc(short page, short of, ref bool cancel);
        void LoadingDoc(short page, short of, ref bool cancel);
        void BeforeHeader();
        void BeforeFooter();
        void AfterHeader();
        void AfterFooter();
        void ReadyStateChange(int readyState);
        void BeforeUserZoom(ref short newZoom);
        void AfterUserZoom();
        void BeforeUserPage(ref short newPage);
        void AfterUserPage();
        void BeforeUserScroll(ref bool cancel);
    }

    public interface VSPrinterStyle
    {
    }

    public enum AbortWindowPosSettings { }
    public enum ActionSettings { }
    public enum AppearanceSettings { }
    public enum ArchiveInfoSettings { }
    public enum ArchiveSettings { }
    public enum BorderStyleSettings { }
    public enum BrushStyleSettings { }
    public enum CollateSettings { }
    public enum ColorModeSettings { }
    public enum DrawSettings { }
    public enum DuplexSettings { }
    public enum ExportFormatSettings { }
    public enum MousePointerSettings { }
    public enum NavBarSettings { }
    public enum NavigationSettings { }
    public enum OrientationSettings { }
    public enum PaperBinSettings { }
    public enum PaperSizeSettings { }
    public enum PenStyleSettings { }
    public enum PrintDialogSettings { }
    public enum PrintQualitySettings { }
    public enum PrinterErrorSettings { }
    public enum ReadyStateSettings { }
    public enum ShowGuideSettings { }
    public enum TableCellSettings { }
    public enum TrueTypeSettings { }
    public enum ZoomModeSettings { }
}
