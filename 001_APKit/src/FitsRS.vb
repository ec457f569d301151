' Wraps an ADO Recordset so that rows can be read as formatted strings, fields can be found by
' name without regard to case, the cursor can be moved, and rows can be exported to a delimited
' text file. The constructor builds a lowercase name-to-ordinal dictionary once; IndexOf reads
' that dictionary, and Item formats each value by the category GetFieldType picks from the ADO
' type. WriteToFile writes an optional table marker line and a header of field names, then calls
' WriteToLine and MoveNext in turn from the current row until EOF, so the cursor is left at EOF.
' Backward moves need the pbClient flag, and most members first check IsNull, which logs whenever
' the recordset is missing.
Option Compare Text

Imports ADODB

Public Class FitsRS
    Implements IRecordSetBase

    Private _recordSet As Recordset = Nothing 'ADO Recordset
    ''' <summary>
    ''' Filled only in the constructor, keyed by the lowercased field name. Field names that differ
    ''' only by case would make Dictionary.Add throw there.
    ''' </summary>
    Private _dict As New Dictionary(Of String, Integer)  'Access Table欄位名稱

    Private _tableName As String = "" 'Access tabke Name

    ''' <summary>
    ''' When False, MoveFirst, MoveLast and MovePrevious throw before touching the recordset; only
    ''' MoveNext is allowed.
    ''' </summary>
    Dim mbClient As Boolean = False


#Region "内部属性、方法"
    ''' <summary>
    ''' 基础的ADO RecordSet
    ''' </summary>
    ''' <param name="pRS"></param>
    ''' <param name="psTableName"></param>
    ''' <param name="pbClient"></param>
    ''' <remarks></remarks>
    Public Sub New(pRS As Recordset, Optional psTableName As String = "", Optional pbClient As Boolean = False)
        _recordSet = pRS
        _dict.Clear()
        _tableName = psTableName
        mbClient = pbClient
        ' With no recordset the dictionary stays empty, so every IndexOf call returns -1.
        If IsNull Then Exit Sub

        For liIndex As Integer = 0 To pRS.Fields.Count - 1
            _dict.Add(_recordSet.Fields(liIndex).Name.ToLower, liIndex)
        Next
    End Sub

#End Region


#Region "Filed"

    ''' <summary>
    ''' The name of the Field
    ''' </summary>
    ''' <param name="piIndex">Field Index</param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property FieldName(piIndex As Integer) As String
        Get
            If IsNull Then Return ""

            ' -1 is what IndexOf returns for an unknown name, so a lookup by a missing field name
            ' logs here and yields an empty string.
            If piIndex = -1 OrElse piIndex > _recordSet.Fields.Count - 1 Then
                WriteLog(_T("索引值超出範圍:", "") & piIndex)
                Return ""
            End If

            Return _recordSet.Fields(piIndex).Name

        End Get
    End Property


    ''' <summary>
    ''' 欄位數
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property FieldCount As Integer Implements IRecordSetBase.FieldCount
        Get
            If IsNull Then Return 0
            Return _recordSet.Fields.Count
        End Get
    End Property

    ''' <summary>
    ''' 返回指定欄位的值
    ''' </summary>
    ''' <param name="piIndex">欄位索引</param>
    ''' <remarks></remarks>
    Default Public ReadOnly Property Item(piIndex As Integer) As String Implements IRecordSetBase.Item
        Get
            Dim lsText As String

            If IsNull() Then Return ""

            If piIndex = -1 OrElse piIndex > _recordSet.Fields.Count - 1 Then
                WriteLog(_T("索引值超出範圍:", "") & piIndex)
                Return ""
            End If

            ' Appending "" turns a null field value into an empty string. Empty dates and numbers
            ' then go through the branches below as "".
            lsText = _recordSet.Fields(piIndex).Value & ""
            If GetFieldType(piIndex) = FitsDataType.DateTime Then
                ' A value longer than 10 characters is taken to carry a time, so it gets gCalendar
                ' plus " HH:mm:ss". A value of 8 to 10 characters gets the date format only.
                ' Shorter values, including "", are returned unchanged.
                If lsText.Length > 10 Then
                    lsText = FormatFS(CVDate(lsText), gCalendar & " HH:mm:ss")
                ElseIf lsText.Length >= 8 Then
                    lsText = FormatFS(CVDate(lsText), gCalendar)
                End If
            End If

            ' Whole numbers lose their fraction. For example, "12.00" gives ValFS 12, which equals
            ' Int 12, so the result is "12", while "12.5" is kept as is. A value ValFS reads as 0
            ' becomes "0".
            If GetFieldType(piIndex) = FitsDataType.Numeric Then
                If ValFS(lsText) = 0 Then
                    lsText = "0"
                ElseIf ValFS(lsText) = Int(lsText) Then
                    lsText = Int(lsText) & ""
                End If
            End If
            Return lsText
        End Get
    End Property

    ''' <summary>
    ''' 返回指定欄位的值
    ''' </summary>
    ''' <param name="psFieldName">欄位名</param>
    ''' <remarks></remarks>
    Default Public ReadOnly Property Item(psFieldName As String) As String Implements IRecordSetBase.Item
        Get
            ' An unknown or blank name gives -1, which the integer overload logs before returning
            ' "".
            Dim liIndex As Integer = IndexOf(psFieldName)
            Return Item(liIndex)
        End Get
    End Property

    ''' <summary>
    ''' 欄位的資料類別
    ''' </summary>
    ''' <param name="piIndex">欄位索引</param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property DataType(piIndex As Integer) As FitsDataType Implements IRecordSetBase.DataType
        Get
            If IsNull Then Return FitsDataType.Unknown
            Return GetFieldType(piIndex)
        End Get
    End Property

    ''' <summary>
    ''' 取得欄位的資料類別
    ''' </summary>
    ''' <param name="piIndex">index</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetFieldType(piIndex As Integer) As FitsDataType

        ' Neither IsNull nor the index range is checked here, so callers must pass a valid ordinal
        ' on a live recordset.
        Dim ladoDataType As ADODB.DataTypeEnum = _recordSet.Fields(piIndex).Type

        If ladoDataType = DataTypeEnum.adDate Or _
            ladoDataType = DataTypeEnum.adDBDate Or _
            ladoDataType = DataTypeEnum.adDBTime Or _
            ladoDataType = DataTypeEnum.adDBTimeStamp Or ladoDataType = DataTypeEnum.adFileTime Then
            Return FitsDataType.DateTime
        End If

        ' Every integer, floating, currency and decimal ADO type maps to Numeric, which drives the
        ' integer trimming in Item and ValFS in WriteToLine.
        If ladoDataType = DataTypeEnum.adBigInt Or
            ladoDataType = DataTypeEnum.adCurrency Or
            ladoDataType = DataTypeEnum.adDecimal Or
            ladoDataType = DataTypeEnum.adDouble Or
            ladoDataType = DataTypeEnum.adInteger Or
            ladoDataType = DataTypeEnum.adNumeric Or
            ladoDataType = DataTypeEnum.adSingle Or
            ladoDataType = DataTypeEnum.adSmallInt Or
            ladoDataType = DataTypeEnum.adTinyInt Or
            ladoDataType = DataTypeEnum.adUnsignedSmallInt Or
            ladoDataType = DataTypeEnum.adUnsignedBigInt Or
            ladoDataType = DataTypeEnum.adUnsignedInt Or
            ladoDataType = DataTypeEnum.adUnsignedTinyInt Or
            ladoDataType = DataTypeEnum.adUnsignedBigInt Or
            ladoDataType = DataTypeEnum.adVarNumeric Then
            Return FitsDataType.Numeric
        End If

        ' Only character types count as Text and get quoted on export. Types matched by none of
        ' the lists, such as boolean or binary, are Unknown and are written unquoted, just as Item
        ' returns them.
        If ladoDataType = DataTypeEnum.adChar Or
            ladoDataType = DataTypeEnum.adLongVarChar Or
            ladoDataType = DataTypeEnum.adVarChar Or
            ladoDataType = DataTypeEnum.adVarWChar Or
            ladoDataType = DataTypeEnum.adWChar Then
            Return FitsDataType.Text
        End If

        Return FitsDataType.Unknown

    End Function

    ''' <summary>
    ''' 取得string欄位的index
    ''' </summary>
    ''' <param name="psFieldName">欄位名</param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IndexOf(psFieldName As String) As Integer Implements IRecordSetBase.IndexOf
        Get
            If IsNull Then Return -1

            ' Blank or whitespace-only names return -1 without a dictionary lookup.
            If psFieldName.Trim = "" Then
                Return -1
            End If

            If Not _dict.ContainsKey(psFieldName.ToLower) Then Return -1

            Return _dict(psFieldName.ToLower)

        End Get
    End Property

#End Region

#Region "Row"
    ''' <summary>
    ''' 此電腦連Local DB失敗
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsNull As Boolean Implements IRecordSetBase.IsNull
        Get
            ' The log entry is written on every call, and members such as Item and FieldName call
            ' this each time they run.
            If _recordSet Is Nothing Then
                WriteLog(_T("底層物件ADO.Recordset不存在", ""))
                Return True '會造成下面程式無作用，可以想其他的方法
            End If
            Return False
        End Get
    End Property

    ''' <summary>
    ''' 是不是最後一個Row
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property EOF As Boolean Implements IRecordSetBase.EOF
        Get
            If IsNull Then Return True
            Return _recordSet.EOF
        End Get
    End Property

    ''' <summary>
    ''' 是否為開頭
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property BOF As Boolean
        Get
            If IsNull Then Return True
            Return _recordSet.BOF
        End Get
    End Property

    ''' <summary>
    ''' 下一個Row
    ''' </summary>
    ''' <returns>還有沒有下一個</returns>
    ''' <remarks></remarks>
    Public Function MoveNext() As Boolean Implements IRecordSetBase.MoveNext
        ' Returns True while a current row remains after the move. WriteToFile ignores the result
        ' and tests the EOF property instead.
        If _recordSet Is Nothing Then Return False

        _recordSet.MoveNext()
        Return Not _recordSet.EOF
    End Function

    ''' <summary>
    ''' 移動到最後一筆
    ''' </summary>
    ''' <returns>成功與否</returns>
    ''' <remarks>EOF為True的話，代表失敗了</remarks>
    Public Function MoveLast() As Boolean Implements IRecordSetBase.MoveLast
        If _recordSet IsNot Nothing Then
            If Not mbClient Then
                Throw New Exception(_T("此RecordSet不支援MoveLast功能", ""))
            End If
            _recordSet.MoveLast()
            ' The result is the EOF state after the move, so True means no row was reached, as on
            ' an empty set.
            Return _recordSet.EOF
        End If
        Return False
    End Function

    ''' <summary>
    ''' 移動到第一筆
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function MoveFirst() As Boolean Implements IRecordSetBase.MoveFirst
        If _recordSet IsNot Nothing Then
            If Not mbClient Then
                Throw New Exception(_T("此RecordSet不支援MoveFirst功能", ""))
            End If
            _recordSet.MoveFirst()
            ' Returns BOF after the move, so True again means no current row.
            Return _recordSet.BOF
        End If
        Return False
    End Function

    ''' <summary>
    ''' 移動上一筆
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function MovePrevious() As Boolean Implements IRecordSetBase.MovePrevious
        If _recordSet IsNot Nothing Then
            If Not mbClient Then
                Throw New Exception(_T("此RecordSet不支援MovePrevious功能", ""))
            End If
            _recordSet.MovePrevious()
            ' Unlike MoveFirst, this returns True when a row was reached and False once the cursor
            ' passes the first row.
            Return Not _recordSet.BOF
        End If
        Return False
    End Function

    ''' <summary>
    ''' 將資料寫入檔案
    ''' </summary>
    ''' <param name="psFileName"></param>
    ''' <param name="psTableName"></param>
    ''' <param name="pbAppend"></param>
    ''' <param name="pbQuot"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' 寫入秦白的開頭，Import的程式就會自動判別寫入到哪個Table Name
    ''' </remarks>
    Public Function WriteToFile(psFileName As String, Optional psTableName As String = "", Optional pbAppend As Boolean = False, Optional pbQuot As Boolean = True, Optional psSeparator As String = ",") As Boolean Implements IRecordSetBase.WriteToFile
        ' Delegates with the system default encoding; all other arguments pass through unchanged.
        Return WriteToFile(psFileName, System.Text.Encoding.Default, psTableName, pbAppend, pbQuot, psSeparator)
    End Function

    ''' <summary>
    ''' 將資料轉換成文字，寫入檔案
    ''' </summary>
    ''' <param name="psSeparator">欄位之間的分隔</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function WriteToLine(Optional pbQuot As Boolean = True, Optional psSeparator As String = ",") As String Implements IRecordSetBase.WriteToLine

        If _recordSet Is Nothing Then Return ""
        ' Returns "" at EOF, so an empty string can mean either no row or a row whose fields are
        ' all empty.
        If _recordSet.EOF Then Return ""

        Dim liFieldType As FitsDataType
        Dim lsLine As String = ""
        Dim lsItem As String = ""

        ' A field named "rno" is skipped here just as in the header written by WriteToFile, which
        ' keeps the data columns aligned with the header names.
        For i As Integer = 0 To Me.FieldCount - 1
            liFieldType = Me.DataType(i)
            lsItem = Me.Item(i)

            If Me.FieldName(i).ToLower = "rno" Then
                '什麼都不做
            Else
                Select Case liFieldType
                    Case APKit.FitsDataType.DateTime
                        If lsItem = "" Then
                            ' An empty date is written as the bare word NULL, never quoted, even
                            ' when pbQuot is True.
                            lsItem = "NULL"
                        Else
                            '有時間的話，就要輸出時間
                            If lsItem.Length > 10 Then
                                ' Item has already formatted the date, and the same length rule is
                                ' applied again so that the time is kept only when one is present.
                                lsItem = FormatFS(CVDate(lsItem), gCalendar & " HH:mm:ss")
                            Else
                                lsItem = FormatFS(CVDate(lsItem), gCalendar)
                            End If
                            If pbQuot Then
                                lsItem = QuotStr(lsItem, False)
                            End If
                        End If
                    Case APKit.FitsDataType.Numeric
                        ' Each number is written unquoted, as its ValFS result converted back to a
                        ' string.
                        lsItem = ValFS(lsItem)
                    Case APKit.FitsDataType.Text
                        If pbQuot Then
                            lsItem = QuotStr(lsItem, False)
                        End If
                End Select
                ' Each item is prefixed with the separator, and the leading one is cut off after
                ' the loop.
                lsLine &= psSeparator & lsItem
            End If

        Next

        ' Removes the first separator. For example, with "," and items a and b, ",a,b" becomes
        ' "a,b", and with a two-character separator Mid starts at position 3.
        lsLine = Mid(lsLine, psSeparator.Length + 1)
        Return lsLine
    End Function


    ''' <summary>
    ''' 將資料寫入CSV檔案
    ''' </summary>
    ''' <param name="psFileName"></param>
    ''' <param name="psTableName"></param>
    ''' <param name="pbAppend"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function WriteToCSV(psFileName As String, Optional psTableName As String = "", Optional pbAppend As Boolean = False) As Boolean Implements IRecordSetBase.WriteToCSV
        ' CSV output means comma separated with text and dates quoted, in the default encoding.
        Return WriteToFile(psFileName, psTableName, pbAppend, True, ",")
    End Function

#End Region

#Region "其它"
    ''' <summary>
    ''' 基礎的ADO Recordset
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ADORecordset() As Recordset
        Get
            ' Moves made directly on this object change the position that EOF, Item and
            ' WriteToFile see through the wrapper.
            Return _recordSet
        End Get
    End Property


    ''' <summary>
    ''' 關閉Row Set
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Close()
        Try
            ' Errors from Close are swallowed. The reference is kept, so IsNull stays False
            ' afterward.
            If _recordSet IsNot Nothing Then _recordSet.Close()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' 將資料寫入檔案
    ''' </summary>
    ''' <param name="psFileName"></param>
    ''' <param name="pEncoding"></param>
    ''' <param name="psTableName"></param>
    ''' <param name="pbAppend"></param>
    ''' <param name="pbQuot"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function WriteToFile(psFileName As String, pEncoding As System.Text.Encoding, Optional psTableName As String = "", Optional pbAppend As Boolean = False, Optional pbQuot As Boolean = True, Optional psSeparator As String = ",") As Boolean Implements IRecordSetBase.WriteToFile
        If IsNull Then Return False

        ' When not appending, an existing file is deleted first; if the delete fails, False is
        ' returned before any writer is opened.
        If Not pbAppend Then '如果不是接續的話，表示可以刪除就的檔案
            If FileExists(psFileName) Then
                Try
                    My.Computer.FileSystem.DeleteFile(psFileName)
                Catch ex As Exception
                    WriteLog(_T("刪除檔案失敗:", "") & psFileName)
                    Return False
                End Try
            End If
        End If

        Dim lwFile As System.IO.StreamWriter = Nothing

        Try

            Dim lediEncoding As System.Text.Encoding
            lediEncoding = pEncoding

            ' A Nothing encoding falls back to the system default.
            If lediEncoding Is Nothing Then lediEncoding = System.Text.Encoding.Default

            ' The append flag is passed through to the StreamWriter, so with pbAppend the header
            ' and rows are added after the existing content.
            lwFile = New System.IO.StreamWriter(psFileName, pbAppend, lediEncoding)

            Dim li As Integer = -1 'Field索引
            Dim lsField As String = ""
            Dim lsLine As String = ""

            ' The marker line is written only when a table name is given, and it comes before the
            ' header.
            If psTableName.Trim <> "" Then
                '[TABLE:,這樣的記錄]，這個記錄下的資料就寫到TABLE中
                lsField = "TABLECSV_" & psTableName
                lwFile.WriteLine(lsField)
            End If
            lsField = ""

            For liFieldIndex As Integer = 0 To Me.FieldCount - 1
                lsField = Me.FieldName(liFieldIndex)
                If lsField.ToLower = "rno" Then
                    '暫時先解決開頭為rno的問題
                Else
                    lsLine = lsLine & psSeparator & lsField
                End If
            Next
            ' The header is trimmed the same way as data lines so that its leading separator is
            ' removed.
            lsLine = Mid(lsLine, psSeparator.Length + 1)
            lwFile.WriteLine(lsLine)

            ' Export starts from the current row, not the first one, so rows already passed are
            ' not written. When it finishes the cursor is at EOF.
            While Not EOF
                lsLine = WriteToLine(pbQuot, psSeparator)
                lwFile.WriteLine(lsLine)
                MoveNext()
            End While
        Catch ex As Exception
            ' Exceptions raised while writing are reported through ErrorProc, and False is
            ' returned.
            ErrorProc("FitsRS.WriteToFile")
            ' The writer is closed so that the partly written file is released after an error.
            If lwFile IsNot Nothing Then lwFile.Close()
            Return False
        End Try

        ' The writer is closed here, or in the Catch, so a partly written file is still
        ' released after an error.
        If lwFile IsNot Nothing Then lwFile.Close()
        Return True

    End Function
#End Region

End Class
