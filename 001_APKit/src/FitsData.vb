Option Compare Text

Imports System
Imports System.Collections.Generic

''' <summary>
''' Holds one table row as pairs of lowercase column name and string value in _data, plus a map of
''' column types in _schema that is filled once from an empty query on the table. AddNew, Update and
''' CreateInsertSQL each call GetSchema, then walk _schema, read each value from _data and format it
''' by type into SQL text. The "rno" entry is the row key: 0 marks an unsaved row, Save picks insert
''' or update from it, and an insert writes the new key back. Option Compare Text makes the literal
''' column-name tests here ignore case.
''' </summary>
Public Class FitsData

	'產生此物件時必須讀入 schema 資料
	'然後依序檢查 schema 中的 filed 與 key 的 data type
	'然後再做 mapping. 根據

	Private _tableName As String = ""
	''' <summary>
	''' Row values keyed by lowercased column name. Every value is a string, and a key that is not
	''' present reads as "" through Item.
	''' </summary>
	Private _data As New Dictionary(Of String, String)
	''' <summary>
	''' Maps each lowercased column name to its FitsDataType. Once it has any entry, later GetSchema
	''' calls leave it unchanged, so the first structure read stays for the object's lifetime.
	''' </summary>
	Private _schema As New Dictionary(Of String, FitsDataType)

	''' <summary>
	''' Sets the "rno" entry to "0" so Save treats the object as a new row. No schema is read until
	''' a database method runs.
	''' </summary>
	Public Sub New(ByVal psTableName As String)
		_tableName = psTableName
		RNo = 0
	End Sub
	''' <summary>
	''' The schema is read before "rno" is set, so the row data starts with only the "rno" entry.
	''' </summary>
	Public Sub New(ByVal psTableName As String, ByRef pCnt As FitsConnection)
		_tableName = psTableName
		GetSchema(pCnt)
		RNo = 0
	End Sub

	Public Sub New(ByVal psTableName As String, ByRef pCnt As RMDB)
		_tableName = psTableName
		GetSchema(pCnt)
		RNo = 0
	End Sub


	''' <summary>
	''' Values come from the recordset's current row, and RNo comes from its "rno" column when the
	''' row has one.
	''' </summary>
	Public Sub New(ByVal psTableName As String, ByRef pRecordset As FitsRS)
		_tableName = psTableName
		GetData(pRecordset)
	End Sub

	Public Sub New(ByVal psTableName As String, ByRef pRecordset As ADODB.Recordset)
		_tableName = psTableName
		GetData(pRecordset)
	End Sub


	''' <summary>
	''' Replaces the target's table name and values with this object's. The target keeps its own
	''' _schema, which may describe another table.
	''' </summary>
	Public Sub CopyItem(ByVal pTaget As FitsData)
		Dim sFld As String

		pTaget._tableName = _tableName
		pTaget._data.Clear()

		For Each sFld In _data.Keys
			pTaget._data.Add(sFld, _data(sFld))
		Next
	End Sub

	''' <summary>
	''' Chooses a format by length. Over 10 characters keeps the time, so "2021/03/04 05:06:07" gets
	''' the gCalendar pattern plus " HH:mm:ss". 8 to 10 characters get the date-only pattern.
	''' Shorter strings, including "", come back unchanged.
	''' </summary>
	Private Function FormatDate(ByVal psDate As String) As String
		FormatDate = psDate
		If psDate.Length > 10 Then
			FormatDate = bmBase.FormatFS(bmBase.CVDate(psDate), gCalendar & " HH:mm:ss")
		ElseIf psDate.Length >= 8 Then
			FormatDate = bmBase.FormatFS(bmBase.CVDate(psDate), gCalendar)
		End If
	End Function

	''' <summary>
	''' Builds, but does not run, an INSERT like the one AddNew sends, except that "upddate" is left
	''' out and "filedate" takes the local clock through QuotDate. Returns "" when the table name is
	''' empty or the connection is Nothing.
	''' </summary>
	Public Function CreateInsertSQL(ByRef pCnt As ADODB.Connection) As String
		' A runtime error jumps to L1, which logs it and resumes after the failing statement, so
		' the method still returns whatever SQL was built.
		On Error GoTo L1

		Dim sSQL As String = ""
		Dim sFld As String
		Dim sVal As String
		Dim dt As FitsDataType
		Dim sFldName, sFldVal As String

		If _tableName = "" Then
			GoTo L0
		End If

		If pCnt Is Nothing Then
			GoTo L0
		End If


		GetSchema(pCnt)

		sFldName = ""
		sFldVal = ""
		' The column list and the value list grow in the same pass, so their entries stay paired.
		' Columns of Unknown type are skipped in both. Example: a schema of rno, name (Text) and
		' filedate (DateTime), with name = "A", gives "INSERT INTO t ( name,filedate ) values ("
		' then QuotStr of "A", a comma, the quoted current time and ")".
		For Each sFld In _schema.Keys
			If sFld = "" Then Continue For
			If sFld = "upddate" Then Continue For '一律不處理
			' The key column is never written; its value is left to the database.
			If sFld = "rno" Then Continue For

			sVal = Me.Item(sFld)

			dt = Me.DataType(sFld)

			Select Case dt
				Case FitsDataType.DateTime
					If sFld = "filedate" Then '建檔日期存為資料庫時間
						sVal = QuotDate$(FormatFS(Now, gCalendar & " HH:mm:ss"), "")
					ElseIf sVal = "" Then
						sVal = "NULL"
					Else
						sVal = QuotDate$(sVal, "")
					End If

				Case FitsDataType.Numeric
					' Numeric text goes through ValFS and CStr, so it is written unquoted as a
					' number.
					sVal = CStr(ValFS(sVal))
				Case FitsDataType.Text
					sVal = QuotStr(sVal, False)
				Case Else
					Continue For
			End Select

			If sFldName <> "" Then sFldName = sFldName & ","
			If sFldVal <> "" Then sFldVal = sFldVal & ","

			sFldName = sFldName & sFld
			sFldVal = sFldVal & sVal

		Next

		sSQL = "INSERT INTO " & _tableName & " ( " & sFldName & " ) values (" & sFldVal & ")"

' Also the target of the early exits, which leave sSQL as "".
L0:
		On Error Resume Next
		CreateInsertSQL = sSQL

		Exit Function

L1:
		ErrorProc("CreateInsertSQL")
		Resume Next
	End Function

	''' <summary>
	''' Inserts the row over an ADO connection and then reads back the new key. Unlike
	''' CreateInsertSQL, this includes "upddate" and fills "filedate" with gGetDate.
	''' </summary>
	Public Function AddNew(ByRef pCnt As ADODB.Connection) As Boolean

		Dim sSQL As String = ""
		Dim sFld As String
		Dim sVal As String
		Dim dt As FitsDataType
		Dim sFldName, sFldVal As String


		If _tableName = "" Then
			Return False
		End If

		If pCnt Is Nothing Then
			Return False
		End If


		GetSchema(pCnt)

		sFldName = ""
		sFldVal = ""
		For Each sFld In _schema.Keys
			If sFld = "" Then Continue For
			If sFld = "rno" Then Continue For

			sVal = Me.Item(sFld)

			dt = Me.DataType(sFld)

			Select Case dt
				Case FitsDataType.DateTime
					If sFld = "filedate" Then '建檔日期存為資料庫時間
						sVal = gGetDate
					ElseIf sVal = "" Then
						sVal = "NULL"
					Else
						sVal = QuotDate$(sVal, "")
					End If

				Case FitsDataType.Numeric
					sVal = CStr(ValFS(sVal))
				Case FitsDataType.Text
					sVal = QuotStr(sVal, False)
				Case Else
					Continue For
			End Select

			If sFldName <> "" Then sFldName = sFldName & ","
			If sFldVal <> "" Then sFldVal = sFldVal & ","

			sFldName = sFldName & sFld
			sFldVal = sFldVal & sVal

		Next

		sSQL = "INSERT INTO " & _tableName & " ( " & sFldName & " ) values (" & sFldVal & ")"


		' A failed INSERT is logged together with its SQL and returns False, leaving RNo
		' unchanged.
		Try
			pCnt.Execute(sSQL)
		Catch ex As Exception
			WriteErr(ex, sSQL)
			Return False
		End Try


		' The gGetNEWRNO query supplies the new key. A Null result becomes "", and Val("") gives
		' 0. If the read throws, RNo becomes -1 but the method still returns True, since the row
		' was inserted. A later Save then takes the Update path.
		Try
			Dim rs As ADODB.Recordset
			Dim sRNO As String
			sRNO = ""
			rs = pCnt.Execute(gGetNEWRNO)
			sRNO = rs.Fields(0).Value & ""
			rs.Close()
			RNo = Val(sRNO)
		Catch ex As Exception
			WriteErr(ex)
			RNo = -1
		End Try

		Return True
	End Function

	''' <summary>
	''' Same steps as the ADO overload, but the connection supplies the date quoting, the current
	''' time and the new key. The SQL is also written to the console before it runs.
	''' </summary>
	Public Function AddNew(ByRef pCnt As FitsConnection) As Boolean

		Dim sSQL As String = ""
		Dim sFld As String
		Dim sVal As String
		Dim dt As FitsDataType
		Dim sFldName, sFldVal As String


		If _tableName = "" Then
			Return False
		End If

		If pCnt Is Nothing Then
			Return False
		End If


		GetSchema(pCnt)

		sFldName = ""
		sFldVal = ""
		For Each sFld In _schema.Keys
			If sFld = "" Then Continue For
			If sFld = "rno" Then Continue For

			sVal = Me.Item(sFld)

			dt = Me.DataType(sFld)

			Select Case dt
				Case FitsDataType.DateTime
					If sFld = "filedate" Then '建檔日期存為資料庫時間
						sVal = pCnt.GetDateString
					ElseIf sVal = "" Then
						sVal = "NULL"
					Else
						sVal = pCnt.QuotDate(sVal)
					End If

				Case FitsDataType.Numeric
					sVal = CStr(ValFS(sVal))
				Case FitsDataType.Text
					sVal = QuotStr(sVal, False)
				Case Else
					Continue For
			End Select

			If sFldName <> "" Then sFldName = sFldName & ","
			If sFldVal <> "" Then sFldVal = sFldVal & ","

			sFldName = sFldName & sFld
			sFldVal = sFldVal & sVal

		Next

		sSQL = "INSERT INTO " & _tableName & " ( " & sFldName & " ) values (" & sFldVal & ")"
		Console.WriteLine(sSQL)

		Try
			pCnt.Execute(sSQL, 0)
		Catch ex As Exception
			WriteErr(ex, sSQL)
			Return False
		End Try


		Try
			RNo = pCnt.GetNewRNo()
		Catch ex As Exception
			WriteErr(ex)
			RNo = -1
		End Try

		Return True
	End Function

	''' <summary>
	''' Differs from AddNew(FitsConnection) only in giving "filedate" no special value. It is stored
	''' from the object's data like any other date, or as NULL when empty.
	''' </summary>
	Public Function AddNew_KA(ByRef pCnt As FitsConnection) As Boolean

		Dim sSQL As String = ""
		Dim sFld As String
		Dim sVal As String
		Dim dt As FitsDataType
		Dim sFldName, sFldVal As String


		If _tableName = "" Then
			Return False
		End If

		If pCnt Is Nothing Then
			Return False
		End If


		GetSchema(pCnt)

		sFldName = ""
		sFldVal = ""
		For Each sFld In _schema.Keys
			If sFld = "" Then Continue For
			If sFld = "rno" Then Continue For

			sVal = Me.Item(sFld)

			dt = Me.DataType(sFld)

			Select Case dt
				Case FitsDataType.DateTime
					If sVal = "" Then
						sVal = "NULL"
					Else
						sVal = pCnt.QuotDate(sVal)
					End If

				Case FitsDataType.Numeric
					sVal = CStr(ValFS(sVal))
				Case FitsDataType.Text
					sVal = QuotStr(sVal, False)
				Case Else
					Continue For
			End Select

			If sFldName <> "" Then sFldName = sFldName & ","
			If sFldVal <> "" Then sFldVal = sFldVal & ","

			sFldName = sFldName & sFld
			sFldVal = sFldVal & sVal

		Next

		sSQL = "INSERT INTO " & _tableName & " ( " & sFldName & " ) values (" & sFldVal & ")"
		Console.WriteLine(sSQL)

		Try
			pCnt.Execute(sSQL, 0)
		Catch ex As Exception
			WriteErr(ex, sSQL)
			Return False
		End Try


		Try
			RNo = pCnt.GetNewRNo()
		Catch ex As Exception
			WriteErr(ex)
			RNo = -1
		End Try

		Return True
	End Function

	''' <summary>
	''' Leaves "upddate" out of the insert, as CreateInsertSQL does, and fills "filedate" with
	''' pCnt.GetDateString.
	''' </summary>
	Public Function AddNew(ByRef pCnt As RMDB) As Boolean

		Dim sSQL As String = ""
		Dim sFld As String
		Dim sVal As String
		Dim dt As FitsDataType
		Dim sFldName, sFldVal As String


		If _tableName = "" Then
			Return False
		End If

		If pCnt Is Nothing Then
			Return False
		End If


		GetSchema(pCnt)

		sFldName = ""
		sFldVal = ""
		For Each sFld In _schema.Keys
			If sFld = "" Then Continue For
			If sFld = "upddate" Then Continue For
			If sFld = "rno" Then Continue For

			sVal = Me.Item(sFld)

			dt = Me.DataType(sFld)

			Select Case dt
				Case FitsDataType.DateTime
					If sFld = "filedate" Then '建檔日期存為資料庫時間
						sVal = pCnt.GetDateString
					ElseIf sVal = "" Then
						sVal = "NULL"
					Else
						sVal = pCnt.QuotDate(sVal)
					End If

				Case FitsDataType.Numeric
					sVal = CStr(ValFS(sVal))
				Case FitsDataType.Text
					sVal = QuotStr(sVal, False)
				Case Else
					Continue For
			End Select

			If sFldName <> "" Then sFldName = sFldName & ","
			If sFldVal <> "" Then sFldVal = sFldVal & ","

			sFldName = sFldName & sFld
			sFldVal = sFldVal & sVal

		Next

		sSQL = "INSERT INTO " & _tableName & " ( " & sFldName & " ) values (" & sFldVal & ")"

		Try
			pCnt.Execute(sSQL, 0)
		Catch ex As Exception
			WriteErr(ex, sSQL)
			Return False
		End Try


		Try
			RNo = pCnt.GetNewRNo()
		Catch ex As Exception
			WriteErr(ex)
			RNo = -1
		End Try

		Return True
	End Function

	''' <summary>
	''' Rewrites every typed column of the row whose rno equals RNo. A column absent from _data is
	''' written from an empty value, which for a date means NULL, so such a value is cleared in the
	''' table.
	''' </summary>
	Public Function Update(ByRef pCnt As ADODB.Connection) As Boolean
		'除主檔時間與建檔時間不能改變外，其他資料欄位全部更新
		Dim sSQL As String = ""
		Dim sFld As String
		Dim sVal As String
		Dim dt As FitsDataType
		Dim sFldValues As String

		If _tableName = "" Then
			Update = False
			Exit Function
		End If

		If pCnt Is Nothing Then Return False

		GetSchema(pCnt)

		sFldValues = ""
		For Each sFld In _schema.Keys
			If sFld = "" Then Continue For
			' The creation time and the key are never changed by an update.
			If sFld = "filedate" Then Continue For '一律不處理
			If sFld = "rno" Then Continue For

			sVal = ""
			If _data.ContainsKey(sFld) Then
				sVal = _data(sFld)
			End If

			dt = Me.DataType(sFld)

			Select Case dt
				Case FitsDataType.DateTime
					' The update time is stamped from gGetDate whatever value the object holds.
					If sFld = "upddate" Then
						sVal = gGetDate
					ElseIf sVal = "" Then
						sVal = "NULL"
					Else
						sVal = QuotDate$(sVal, "")

					End If

				Case FitsDataType.Numeric
					sVal = CStr(ValFS(sVal))
				Case FitsDataType.Text
					sVal = QuotStr(sVal, False)
				Case Else
					Continue For
			End Select


			If sFldValues <> "" Then sFldValues = sFldValues & ","
			sFldValues = sFldValues & sFld & "=" & sVal

		Next

		' The WHERE clause uses the key held in the "rno" entry when the method is called.
		sSQL = " update " & _tableName & " set " & sFldValues & " where rno = " & CStr(RNo)

		Try
			pCnt.Execute(sSQL)
			Update = True
		Catch ex As Exception
			WriteErr(ex, sSQL)
			Update = False
		End Try

	End Function
	''' <summary>
	''' Same columns and rules as the ADO overload. The connection supplies the timestamp and the
	''' date quoting.
	''' </summary>
	Public Function Update(ByRef pCnt As FitsConnection) As Boolean
		'除主檔時間與建檔時間不能改變外，其他資料欄位全部更新
		Dim sSQL As String = ""
		Dim sFld As String
		Dim sVal As String
		Dim dt As FitsDataType
		Dim sFldValues As String

		If _tableName = "" Then
			Update = False
			Exit Function
		End If

		If pCnt Is Nothing Then Return False

		GetSchema(pCnt)

		sFldValues = ""
		For Each sFld In _schema.Keys
			If sFld = "" Then Continue For
			If sFld = "filedate" Then Continue For '一律不處理
			If sFld = "rno" Then Continue For

			sVal = ""
			If _data.ContainsKey(sFld) Then
				sVal = _data(sFld)
			End If

			dt = Me.DataType(sFld)

			Select Case dt
				Case FitsDataType.DateTime
					If sFld = "upddate" Then
						sVal = pCnt.GetDateString
					ElseIf sVal = "" Then
						sVal = "NULL"
					Else
						sVal = pCnt.QuotDate(sVal)

					End If

				Case FitsDataType.Numeric
					sVal = CStr(ValFS(sVal))
				Case FitsDataType.Text
					sVal = QuotStr(sVal, False)
				Case Else
					Continue For
			End Select


			If sFldValues <> "" Then sFldValues = sFldValues & ","
			sFldValues = sFldValues & sFld & "=" & sVal

		Next

		sSQL = " update " & _tableName & " set " & sFldValues & " where rno = " & CStr(RNo)

		Try
			pCnt.Execute(sSQL, 0)
			Update = True
		Catch ex As Exception
			WriteErr(ex, sSQL)
			Update = False
		End Try

	End Function

	''' <summary>
	''' Same as the FitsConnection overload, run through an RMDB connection.
	''' </summary>
	Public Function Update(ByRef pCnt As RMDB) As Boolean
		'除主檔時間與建檔時間不能改變外，其他資料欄位全部更新
		Dim sSQL As String = ""
		Dim sFld As String
		Dim sVal As String
		Dim dt As FitsDataType
		Dim sFldValues As String

		If _tableName = "" Then
			Update = False
			Exit Function
		End If

		If pCnt Is Nothing Then Return False

		GetSchema(pCnt)

		sFldValues = ""
		For Each sFld In _schema.Keys
			If sFld = "" Then Continue For
			If sFld = "filedate" Then Continue For '一律不處理
			If sFld = "rno" Then Continue For

			sVal = ""
			If _data.ContainsKey(sFld) Then
				sVal = _data(sFld)
			End If

			dt = Me.DataType(sFld)

			Select Case dt
				Case FitsDataType.DateTime
					If sFld = "upddate" Then
						sVal = pCnt.GetDateString
					ElseIf sVal = "" Then
						sVal = "NULL"
					Else
						sVal = pCnt.QuotDate(sVal)
					End If

				Case FitsDataType.Numeric
					sVal = CStr(ValFS(sVal))
				Case FitsDataType.Text
					sVal = QuotStr(sVal, False)
				Case Else
					Continue For
			End Select


			If sFldValues <> "" Then sFldValues = sFldValues & ","
			sFldValues = sFldValues & sFld & "=" & sVal

		Next

		sSQL = " update " & _tableName & " set " & sFldValues & " where rno = " & CStr(RNo)

		Try
			pCnt.Execute(sSQL, 0)
			Update = True
		Catch ex As Exception
			WriteErr(ex, sSQL)
			Update = False
		End Try

	End Function

	''' <summary>
	''' RNo of 0 means the row was never stored, so it is inserted. Any other value, including the
	''' -1 left by a failed key read, updates the row with that key.
	''' </summary>
	Public Function Save(ByRef pCnt As FitsConnection) As Boolean
		If RNo = 0 Then
			Return AddNew(pCnt)
		Else : Return Update(pCnt)
		End If
	End Function

	Public Function Save(ByRef pCnt As RMDB) As Boolean
		If RNo = 0 Then
			Return AddNew(pCnt)
		Else : Return Update(pCnt)
		End If
	End Function

	Public ReadOnly Property TableName() As String
		Get
			Return _tableName
		End Get

	End Property

	''' <summary>
	''' Kept as text in the "rno" entry, so CopyItem, GetData, Clear and FillToGrid treat it like
	''' any other field.
	''' </summary>
	Public Property RNo() As Long
		Get
			Return CLng(ValFS(Me.Item("rno")))
		End Get
		Set(ByVal value As Long)
			Item("rno") = CStr(value)
		End Set
	End Property


	Public Property Remark() As String
		Get
			Return Item("remark")
		End Get
		Set(ByVal value As String)
			Item("remark") = value
		End Set
	End Property


	''' <summary>
	''' This value reaches the database only through AddNew_KA. The other inserts substitute the
	''' current time, and updates skip the column.
	''' </summary>
	Public Property FileDate() As String
		Set(ByVal value As String)
			Item("filedate") = value
		End Set
		Get
			Return Item("filedate")
		End Get
	End Property

	''' <summary>
	''' The Update overloads always stamp this column. AddNew(ADODB), AddNew(FitsConnection) and
	''' AddNew_KA insert the value held here. CreateInsertSQL and AddNew(RMDB) omit it.
	''' </summary>
	Public Property UpdDate() As String
		Set(ByVal value As String)
			Item("upddate") = value
		End Set
		Get
			Return Item("upddate")
		End Get
	End Property

	Public Property UserID() As String
		Get
			Return Item("userid")
		End Get
		Set(ByVal value As String)
			Item("userid") = value
		End Set
	End Property


	'將 ADO 的 datatype 轉換為 fitsdatatype
	Private Function GetFieldType(ByVal piIndex As Integer, ByVal pRecordset As ADODB.Recordset) As FitsDataType
		' Types outside these lists, such as adBoolean, adLongVarWChar or binary types, map to
		' Unknown, and the SQL builders then skip those columns.
		Select Case pRecordset.Fields(piIndex).Type
			Case ADODB.DataTypeEnum.adDate, ADODB.DataTypeEnum.adDBDate, ADODB.DataTypeEnum.adFileTime, ADODB.DataTypeEnum.adDBTime, ADODB.DataTypeEnum.adDBTimeStamp
				Return (FitsDataType.DateTime)

			Case ADODB.DataTypeEnum.adSmallInt, ADODB.DataTypeEnum.adInteger, _
				 ADODB.DataTypeEnum.adUnsignedSmallInt, ADODB.DataTypeEnum.adUnsignedBigInt, _
				 ADODB.DataTypeEnum.adUnsignedTinyInt, ADODB.DataTypeEnum.adTinyInt, _
				 ADODB.DataTypeEnum.adUnsignedInt, ADODB.DataTypeEnum.adSingle, _
				 ADODB.DataTypeEnum.adDouble, ADODB.DataTypeEnum.adDecimal, _
				 ADODB.DataTypeEnum.adNumeric, ADODB.DataTypeEnum.adCurrency, _
				 ADODB.DataTypeEnum.adVarNumeric, ADODB.DataTypeEnum.adBigInt

				Return (FitsDataType.Numeric)

			Case ADODB.DataTypeEnum.adChar, ADODB.DataTypeEnum.adWChar, _
				 ADODB.DataTypeEnum.adVarChar, ADODB.DataTypeEnum.adLongVarChar, _
				 ADODB.DataTypeEnum.adVarWChar

				Return (FitsDataType.Text)

			Case Else
				Return (FitsDataType.Unknown)
		End Select
	End Function

	''' <summary>
	''' The "where 1 &lt;&gt; 1" query returns no rows but still carries the column list, which is
	''' all the schema needs. An error is logged and leaves _schema as it was, so an unread schema
	''' yields empty column lists in the SQL.
	''' </summary>
	Private Sub GetSchema(ByRef pCnt As ADODB.Connection)

		Dim sSQL As String
		Dim pRst As ADODB.Recordset

		Try
			sSQL = "select * from " & Me._tableName & " " & _
					" where 1 <> 1 "

			pRst = pCnt.Execute(sSQL)
			Call GetSchema(pRst)
			pRst.Close()
		Catch ex As Exception
			WriteErr(ex, sSQL)
		End Try

	End Sub


	''' <summary>
	''' Same empty query sent through RMDB, with its result read as an IRecordSetBase.
	''' </summary>
	Private Sub GetSchema(ByRef pCnt As RMDB)

		Dim sSQL As String
		Dim pRst As RMRST

		Try
			sSQL = "select * from " & Me._tableName & " " & _
					" where 1 <> 1 "

			pRst = pCnt.Execute(sSQL, 0)
			Call GetSchema(pRst)
		Catch ex As Exception
			WriteErr(ex, sSQL)
		End Try

	End Sub


	''' <summary>
	''' Same empty query sent through FitsConnection. The schema is read from the underlying ADO
	''' recordset.
	''' </summary>
	Private Sub GetSchema(ByRef pCnt As FitsConnection)

		Dim sSQL As String
		Dim pRst As FitsRS

		Try
			sSQL = "select * from " & Me._tableName & " " & _
					" where 1 <> 1 "

			pRst = pCnt.Execute(sSQL, 0)
			Call GetSchema(pRst.ADORecordset)
		Catch ex As Exception
			WriteErr(ex, sSQL)
		End Try

	End Sub

	''' <summary>
	''' Types come from the recordset's own DataType mapping rather than from GetFieldType.
	''' </summary>
	Private Sub GetSchema(ByVal pRecordset As IRecordSetBase)
		Dim lIndex As Integer
		Dim sColName As String
		Dim sDataType As FitsDataType

		' The schema is read only once. Later calls, even through another connection type, reuse
		' it.
		If _schema.Count > 0 Then
			Exit Sub
		End If

		_schema.Clear()

		For lIndex = 0 To pRecordset.FieldCount - 1
			sColName = pRecordset(lIndex)
			sDataType = pRecordset.DataType(lIndex)
			' Two columns whose lowercase names match make Add throw. The connection-level callers
			' catch and log that.
			_schema.Add(sColName.ToLower(), sDataType)
		Next
	End Sub

	''' <summary>
	''' Types come from GetFieldType, so ADO types outside its lists are stored as Unknown.
	''' </summary>
	Private Sub GetSchema(ByVal pRecordset As ADODB.Recordset)

		Dim lIndex As Integer
		Dim sColName As String
		Dim sDataType As FitsDataType

		If _schema.Count > 0 Then
			Exit Sub
		End If

		_schema.Clear()

		For lIndex = 0 To pRecordset.Fields.Count - 1
			sColName = pRecordset.Fields(lIndex).Name
			sDataType = GetFieldType(lIndex, pRecordset)
			_schema.Add(sColName.ToLower(), sDataType)
		Next
	End Sub

	''' <summary>
	''' Reads only the current row and does not move the cursor. _data is cleared first, so a
	''' Nothing or EOF recordset leaves the object with no values.
	''' </summary>
	Public Sub GetData(ByVal pRecordset As ADODB.Recordset)
		Dim lIndex As Integer
		Dim sColName As String, sValue As String

		_data.Clear()

		If pRecordset Is Nothing Then Exit Sub
		If pRecordset.EOF Then Exit Sub

		For lIndex = 0 To pRecordset.Fields.Count - 1
			sColName = pRecordset.Fields(lIndex).Name
			' Concatenating "" turns a Null field into an empty string.
			sValue = pRecordset.Fields(lIndex).Value & ""
			If GetFieldType(lIndex, pRecordset) = FitsDataType.DateTime Then
				' Date columns are normalized through FormatDate, so they hold display text in the
				' gCalendar pattern rather than the provider's format.
				sValue = FormatDate(sValue)
			End If
			' Add throws if two columns share a lowercase name.
			_data.Add(sColName.ToLower(), sValue)
		Next

	End Sub
	''' <summary>
	''' Same as the ADO overload, but each column's type comes from the recordset's DataType
	''' mapping.
	''' </summary>
	Public Sub GetData(ByVal pRecordset As IRecordSetBase)
		Dim lIndex As Integer
		Dim sColName As String, sValue As String

		_data.Clear()

		If pRecordset Is Nothing Then Exit Sub
		If pRecordset.EOF Then Exit Sub

		For lIndex = 0 To pRecordset.FieldCount - 1
			sColName = pRecordset(lIndex)
			sValue = pRecordset.Item(lIndex)
			If pRecordset.DataType(lIndex) = FitsDataType.DateTime Then
				sValue = FormatDate(sValue)
			End If
			_data.Add(sColName.ToLower(), sValue)
		Next

	End Sub
	''' <summary>
	''' Removes values only. The schema and table name stay, and the "rno" entry is gone, so
	''' Item("rno") reads "".
	''' </summary>
	Public Sub Clear()
		_data.Clear()
	End Sub

	''' <summary>
	''' Writes each named grid column from the field of the same name. A negative piRow means the
	''' grid's last row. Unnamed columns are skipped, and fields the object lacks are written as "".
	''' </summary>
	Public Sub FillToGrid(ByRef pGrid As FitsGrid, Optional ByVal piRow As Integer = -1)
		Dim lIndex As Integer
		Dim sField As String

		If pGrid Is Nothing Then Exit Sub
		If piRow < 0 Then
			piRow = pGrid.LastRow
		End If

		For lIndex = 0 To pGrid.LastCol
			sField = pGrid.ColumnName(lIndex)
			If sField Is Nothing Then Continue For
			If sField = "" Then Continue For
			pGrid.Item(piRow, lIndex) = Me.Item(sField)
		Next
	End Sub

	''' <summary>
	''' Default property, so obj("name") returns a column type, with the name matched in any case.
	''' It returns Unknown for columns not in the schema or before the schema is read.
	''' </summary>
	Default Public ReadOnly Property DataType(ByVal psKey As String) As FitsDataType
		Get
			If _schema.ContainsKey(psKey.ToLower()) Then
				Return (_schema(psKey.ToLower()))
			End If

			Return FitsDataType.Unknown
		End Get
	End Property

	''' <summary>
	''' Keys are lowercased for both reading and writing, so "Name" and "name" are one entry.
	''' Reading a missing key returns "", and writing a missing key adds it.
	''' </summary>
	Public Property Item(ByVal psKey As String) As String
		Get

			If _data.ContainsKey(psKey.ToLower()) Then
				Return (_data(psKey.ToLower()))
			End If
			Return ""

		End Get
		Set(ByVal Value As String)
			If _data.ContainsKey(psKey.ToLower()) Then
				_data(psKey.ToLower()) = Value
			Else
				_data.Add(psKey.ToLower(), Value)
			End If
		End Set
	End Property

	''' <summary>
	''' Stores the dictionary that GetRecord returns rather than copying its entries. Keys keep the
	''' case they are supplied in, so Item, which lowercases, finds them only if they are already
	''' lowercase or the dictionary ignores case. A Nothing result returns False and leaves _data as
	''' it was.
	''' </summary>
	Public Function GetDataByRM(ByVal pRST As RMRST) As Boolean
		Dim cRow As Dictionary(Of String, String)

		cRow = pRST.GetRecord()

		If cRow Is Nothing Then
			Return False
		End If

		_data = cRow
		Return True
	End Function


End Class
