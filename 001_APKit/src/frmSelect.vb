' Runs a modal picker over a grid wrapper bound to fgList. Each public entry point loads rows from
' a recordset, a SQL query run through goFC, a string list or FitsData items, then sets the
' caption and the OK button's visibility and blocks in ShowDialog. cmdOK_Click copies the current
' row's first two cells into PickCode and PickDscp, may store a key in _selectKey, clears mvCancel
' and closes with OK; cmdExit clears the picks and closes with Cancel. While mbMultiple is True,
' grid clicks toggle RowData "S", and the PickList overloads collect those rows after the dialog
' closes; Option Compare Text makes these string tests case-insensitive.
Option Compare Text
Imports ADODB
Public Class frmSelect
    ''' <summary>
    ''' Created in the constructor; PickList(2) and PickRST create it again only if it is Nothing.
    ''' </summary>
    Private _grid As FitsGrid = Nothing
    ''' <summary>
    ''' Filled by cmdOK_Click from _selectCol or _selectName, and returned to callers of the
    ''' recordset ShowSelect.
    ''' </summary>
    Private _selectKey As String = ""
    ''' <summary>
    ''' -1 means no key by column index; ShowList and the FitsData ShowSelect set it to 0.
    ''' </summary>
    Private _selectCol As Integer = -1
    Private _selectName As String = "" 'return column name
    Public PickCode As Object
    Public PickDscp As Object
    ''' <summary>
    ''' Set to True before each PickList/PickRST dialog and set to False only by cmdOK_Click, so
    ''' closing the form any other way counts as a cancel.
    ''' </summary>
    Private mvCancel As Object
    ''' <summary>
    ''' Grid row numbers of the rows marked "S", starting at 1 because row 0 is the header.
    ''' </summary>
    Private mSelectedRows As New List(Of Integer)
    ''' <summary>
    ''' Gates the row toggling in fgList_Click; the PickList overloads reset it to False when they
    ''' leave.
    ''' </summary>
    Private mbMultiple As Boolean = False

    Public ReadOnly Property SelectedRows() As List(Of Integer)
        Get
            Return mSelectedRows
        End Get
    End Property

    ''' <summary>
    ''' Default property, so callers can read a cell as form(row, col); row 0 is the header.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal piRow As Integer, ByVal piCol As Integer) As String
        Get
            Return _grid(piRow, piCol)
        End Get
    End Property

    ''' <summary>
    ''' The result ignores how the dialog closed and only reports whether the recordset gave data
    ''' rows. For example, 3 records make Rows 4, which returns True; an empty set leaves Rows at 1,
    ''' which returns False.
    ''' </summary>
    Public Function ShowRST(ByVal pData As FitsRS, ByVal psFieldTitles As String, Optional ByVal psTitle As String = "") As Boolean
        On Error GoTo ErrorHandler
        Dim lsMsg As String = ""

        Dim lsCallStr As String = ""

        _grid.FormatString = psFieldTitles
        _grid.Rows = 1
        _grid.FixedCols = 0

        ' Only a caller-supplied title is also shown in txtInfo.
        If psTitle = "" Then
            psTitle = "資料選擇視窗"
        Else
            txtInfo.Text = psTitle
            txtInfo.Visible = True
        End If

        Me.Text = _T(psTitle, "")

        _selectCol = -1
        _selectName = ""
        cmdOK.Visible = False
        _grid.LoadRecordSet(pData, False)
        _grid.AutoSize(0, -1)

        _grid.Row = 0

        If Me.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
        End If

        If _grid.Rows > 1 Then
            Return True
        Else
            Return False
        End If
        Exit Function
' After ErrorProc the function ends and returns its default False.
ErrorHandler:
        ErrorProc("ShowSelect")
    End Function

    ''' <summary>
    ''' Loads no data: it shows whatever rows the grid already holds and gathers rows whose RowData
    ''' is "S".
    ''' </summary>
    Public Function PickList(Optional ByVal psTitle As String = "") As Boolean
        Const EVENT_NAME As String = "frmSelect_PickList(1)"
        On Error GoTo ErrorHandler
        Dim lbRet As Boolean = False 'return value

        Dim lsMsg As String = ""

        mSelectedRows.Clear()

        ' With mbMultiple False, clicks do not toggle rows, so only "S" marks already set on the
        ' grid are collected.
        mbMultiple = False

        PickCode = ""
        PickDscp = ""

        _grid.AutoSize(0, -1)

        _grid.Row = 0

        If psTitle = "" Then
            psTitle = _T("資料選擇視窗", "")
        End If

        Me.Text = _T(psTitle, "")

        Me.WindowState = FormWindowState.Normal

        CCenterForm(Me)

        mvCancel = True
        ' Pending window messages are processed before the modal loop starts.
        DoEvents()

        Me.ShowDialog()

        If mvCancel = True Then
            GoTo ExitProc
        Else

            Dim liIdx As Integer

            ' The loop starts at 1 so the header row is never collected.
            For liIdx = 1 To _grid.LastRow
                Select Case _grid.RowData(liIdx)
                    Case "S"

                        mSelectedRows.Add(liIdx)

                    Case Else
                End Select
            Next liIdx

            lbRet = True
        End If

' Reached on cancel, on success and through Resume after an error, so toggling is always switched
' off again.
ExitProc:
        mbMultiple = False

        Return lbRet

ErrorHandler:
        ErrorProc(EVENT_NAME)
        Resume ExitProc
    End Function

    ''' <summary>
    ''' Runs psSQL through goFC.Execute. An empty or missing result shows a message and returns
    ''' False without opening the dialog. pbSingleButton hides OK, which leaves Exit as the only
    ''' button.
    ''' </summary>
    Public Function PickList(ByRef psSQL As String, psHead As String, Optional ByVal psTitle As String = "", Optional pbSingleButton As Boolean = False) As Boolean
        Const EVENT_NAME As String = "frmSelect_PickList_2"
        On Error GoTo ErrorHandler
        Dim lbRet As Boolean = False

        Dim lsMsg As String = ""

        Dim lRst As FitsRS

        Dim liIdx As Integer

        mSelectedRows.Clear()

        ' Lets fgList_Click mark and unmark rows while this dialog is open.
        mbMultiple = True

        PickCode = ""
        PickDscp = ""

        If IsNothing(_grid) Then
            _grid = New FitsGrid(fgList)
        End If

        _grid.FormatString = psHead
        _grid.Rows = 1
        _grid.FixedCols = 0

        lRst = goFC.Execute(psSQL, 0)
        If lRst Is Nothing OrElse lRst.EOF Then
            lsMsg = _T("查不到資料", "")
            frmMsg.ShowMsg(lsMsg, "", False)
            GoTo ExitProc
        End If

        _grid.LoadRecordSet(lRst, False)

        _grid.AutoSize(0, -1)

        _grid.Row = 0

        If psTitle = "" Then
            psTitle = _T("資料選擇視窗", "")
        End If

        Me.Text = _T(psTitle, "")

        If pbSingleButton Then
            cmdOK.Visible = False
        Else
            cmdOK.Visible = True
        End If

        Me.WindowState = FormWindowState.Normal

        CCenterForm(Me)

        mvCancel = True
        DoEvents()

        Me.ShowDialog()

        If mvCancel = True Then
            GoTo ExitProc
        Else
            For liIdx = 1 To _grid.LastRow
                Select Case _grid.RowData(liIdx)
                    Case "S"

                        mSelectedRows.Add(liIdx)

                    Case Else
                End Select
            Next liIdx

            lbRet = True
        End If

ExitProc:
        mbMultiple = False

        Return lbRet

ErrorHandler:
        ErrorProc(EVENT_NAME)
        Resume ExitProc
        Return lbRet
    End Function

    ''' <summary>
    ''' Single-pick variant on a caller's recordset. It returns True only when OK was pressed, and
    ''' it neither clears nor fills SelectedRows. A piRowHeight above 0 sets the grid's minimum row
    ''' height.
    ''' </summary>
    Public Function PickRST(ByRef pRST As FitsRS, psHead As String, Optional ByVal psTitle As String = "", Optional pbSingleButton As Boolean = False, Optional piRowHeight As Integer = 0) As Boolean
        Const EVENT_NAME As String = "frmSelect_PickRST"
        On Error GoTo ErrorHandler
        Dim lbRet As Boolean = False

        PickCode = ""
        PickDscp = ""

        If IsNothing(_grid) Then
            _grid = New FitsGrid(fgList)
        End If

        _grid.FormatString = psHead
        _grid.Rows = 1
        _grid.FixedCols = 0

        If piRowHeight > 0 Then
            _grid.Grid.RowHeightMin = piRowHeight
        End If

        _grid.LoadRecordSet(pRST, False)

        _grid.AutoSize(0, -1)

        _grid.Row = 0

        If psTitle = "" Then
            psTitle = _T("資料選擇視窗", "")
        End If

        Me.Text = _T(psTitle, "")

        If pbSingleButton Then
            cmdOK.Visible = False
        Else
            cmdOK.Visible = True
        End If

        Me.WindowState = FormWindowState.Normal

        CCenterForm(Me)

        mvCancel = True
        DoEvents()

        Me.ShowDialog()

        If mvCancel = True Then
            Return lbRet
        Else
            lbRet = True
        End If
        Return lbRet

' An error is reported and then False is returned.
ErrorHandler:
        ErrorProc(EVENT_NAME)
        Return lbRet
    End Function

    Private Sub cmdOK_Click(sender As System.Object, e As System.EventArgs) Handles cmdOK.Click
        On Error GoTo ErrorHandler
        Dim liRow As Integer

        Dim lsMsg As String = ""

        Dim lsCallStr As String = ""

        liRow = _grid.Row

        ' Row 0 is the header, so any row below 1 or past LastRow means no data row is chosen and
        ' the dialog stays open.
        If liRow < 1 OrElse liRow > _grid.LastRow Then
            lsMsg = _T("請選擇一筆資料, 或按[取消]", "")
            frmMsg.ShowMsg(lsMsg, "", False)
            Exit Sub
        End If

        mvCancel = False

        PickCode = _grid(liRow, 0)
        PickDscp = _grid(liRow, 1)

        ' A column-index key is read first, and a non-empty _selectName then overrides it. For
        ' example, the recordset ShowSelect with field "CODE" sets _selectCol -1 and _selectName
        ' "CODE", so the key is read by name.
        If _selectCol >= 0 Then
            _selectKey = _grid(liRow, _selectCol)
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        End If

        If _selectName <> "" Then
            _selectKey = _grid(liRow, _selectName)
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Else
            ' Setting DialogResult ends ShowDialog; callers that check mvCancel see the pick.
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        End If

        Exit Sub
ErrorHandler:
        ErrorProc("cmdOK_Click")
    End Sub

    ''' <summary>
    ''' Cancels: it clears the picks and leaves mvCancel at True, so the PickList and PickRST
    ''' callers report no choice.
    ''' </summary>
    Private Sub cmdExit_Click(sender As System.Object, e As System.EventArgs) Handles cmdExit.Click
        PickCode = ""
        PickDscp = ""
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Read-only display with no result. Each string becomes one row through AddRow, OK is hidden
    ''' and the Exit button is relabelled.
    ''' </summary>
    Public Sub ShowList(ByVal pData As List(Of String), ByVal psFieldTiltes As String, Optional ByVal psTitle As String = "")
        Dim liRow As Integer

        _grid.FormatString = psFieldTiltes
        _grid.Rows = 1
        _grid.FixedCols = 0

        If psTitle = "" Then
            psTitle = _T("資料視窗", "")
        End If

        Me.Text = _T(psTitle, "")

        _selectCol = 0
        _selectName = ""
        cmdOK.Visible = False
        cmdExit.Text = _T("離開", "")

        For liRow = 0 To pData.Count - 1
            _grid.AddRow(pData(liRow))
        Next liRow

        _grid.AutoSize(0, -1)

        _grid.Row = 0

        Me.ShowDialog()
    End Sub

    ''' <summary>
    ''' Cells are filled by matching each grid column name from psFieldNames against the item's
    ''' fields, and columns with an empty name stay blank. piIndex is the grid row, so picking
    ''' pData(2) returns 3. With pbReturn False the OK button is hidden.
    ''' </summary>
    Public Function ShowSelect(ByRef piIndex As Integer, ByVal pData As List(Of FitsData), ByVal psFieldTiltes As String, ByVal psFieldNames As String, Optional ByVal psTitle As String = "", Optional ByVal pbReturn As Boolean = True) As Boolean
        Dim liRow As Integer
        Dim liCol As Integer
        Dim lsName As String

        _grid.FormatString = psFieldTiltes
        _grid.ColNames = psFieldNames
        _grid.Rows = 1
        _grid.FixedCols = 0

        If psTitle = "" Then
            psTitle = "資料選擇視窗"
        End If

        Me.Text = _T(psTitle, "")

        _selectCol = 0
        _selectName = ""
        If pbReturn = False Then
            cmdOK.Visible = False
        Else
            cmdOK.Visible = True
        End If

        For liRow = 0 To pData.Count - 1
            ' An empty row is appended first so that LastRow points at it while its cells are
            ' filled.
            _grid.AddRow("")
            For liCol = 0 To _grid.LastCol
                lsName = _grid.ColumnName(liCol)
                If lsName <> "" Then
                    _grid(_grid.LastRow, liCol) = pData(liRow).Item(lsName)
                End If
            Next liCol
        Next liRow

        _grid.AutoSize(0, -1)

        _grid.Row = 0

        If Me.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            piIndex = _grid.Row
            Return True
        End If

        Return False
    End Function

    Public Function ShowSelect(ByRef psKey As String, ByVal pData As FitsRS, ByVal psFieldTitles As String, Optional ByVal psTitle As String = "", Optional ByVal psReturnFieldName As String = "") As Boolean
        On Error GoTo ErrorHandler
        Dim lsMsg As String = ""

        Dim lsCallStr As String = ""

        _grid.FormatString = psFieldTitles
        _grid.Rows = 1
        _grid.FixedCols = 0

        If psTitle = "" Then
            psTitle = "資料選擇視窗"
        End If

        Me.Text = _T(psTitle, "")

        _selectCol = -1
        _selectName = psReturnFieldName
        ' OK is shown only when a return field is named, because otherwise there would be no key
        ' to hand back.
        If _selectName = "" Then
            cmdOK.Visible = False
        Else
            cmdOK.Visible = True
        End If
        _grid.LoadRecordSet(pData, False)
        _grid.AutoSize(0, -1)

        _grid.Row = 0

        If Me.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            psKey = _selectKey
            Return True
        End If

        Return False
        Exit Function
ErrorHandler:
        ErrorProc("ShowSelect")
    End Function


    ''' <summary>
    ''' Runs the query and delegates to the recordset overload, passing psKey through ByRef.
    ''' Exceptions are logged and give False.
    ''' </summary>
    Public Function ShowSelect(ByRef psKey As String, ByVal psSQL As String, ByVal psFieldTiltes As String, Optional ByVal psTitle As String = "", Optional ByVal piReturnFieldName As String = "") As Boolean
        Dim lRst As FitsRS
        Try
            lRst = goFC.Execute(psSQL, 0)

            ShowSelect = ShowSelect(psKey, lRst, psFieldTiltes, psTitle, piReturnFieldName)
        Catch ex As Exception
            WriteErr(ex, "fmSelect.ShowSelect(sql)")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Shows the grid with its current contents and returns True only when the dialog closes with
    ''' OK.
    ''' </summary>
    Public Function ShowForm(Optional ByVal psTitle As String = "") As Boolean
        If psTitle = "" Then
            psTitle = _T("資料瀏覽視窗", "")
        End If

        Me.Text = _T(psTitle, "")

        _selectCol = -1
        _selectName = ""

        If Me.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            Return True
        End If

        Return False
    End Function

    Private Sub fmSelect_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub fgList_Click(sender As System.Object, e As System.EventArgs) Handles fgList.Click
        On Error GoTo ErrorHandler
        ' Toggling works only while a multi-select PickList is running.
        If mbMultiple = False Then
            Exit Sub
        End If
        Dim liRow As Integer

        Dim lsDat As String

        liRow = _grid.Row

        ' Clicks on the header row or outside the data rows change nothing.
        If liRow < 1 OrElse liRow > _grid.LastRow Then
            Exit Sub
        End If

        lsDat = CStr(_grid.RowData(liRow))

        Select Case lsDat

            Case "S"
                ' The colour (255,255,192) marks an unselected row and PowderBlue marks a selected
                ' one; RowData holds the actual state.
                _grid.SetRowBackColor(liRow, Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer)))
                lsDat = ""
            Case Else
                _grid.SetRowBackColor(liRow, Color.PowderBlue)
                lsDat = "S"
        End Select

        _grid.RowData(liRow) = lsDat

        Exit Sub
ErrorHandler:
        ErrorProc("frmSelect.fgList_Click")
    End Sub

    ''' <summary>
    ''' The grid wrapper must be built after InitializeComponent, because that call creates fgList.
    ''' </summary>
    Public Sub New()

        ' 此為設計工具所需的呼叫。
        InitializeComponent()

        ' 在 InitializeComponent() 呼叫之後加入任何初始設定。
        _grid = New FitsGrid(fgList)
    End Sub
End Class
