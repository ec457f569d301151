Option Compare Text

Partial Friend Module bmBK3
	''' <summary>
	''' Loads a comma-separated file into table InvE. The first line supplies the column names, and
	''' each later line becomes one INSERT run through goFC. It returns True and sets piRecCount to
	''' the number of rows inserted. On any error it logs through ErrorProc, returns False and
	''' leaves piRecCount unchanged.
	''' </summary>
	Public Function LoadBK3InvEFile(ByVal psFileName As String, ByRef piRecCount As Integer) As Boolean
		On Error GoTo EH

		Dim r As Boolean = True
		Dim sERRSource As String
		Dim rFile As System.IO.StreamReader
		Dim vVals As Object
		Dim ndx As Integer
		Dim sFileName As String = GetFileName(psFileName)
		Dim sFlds As String
		Dim sLine As String
		Dim iRecCt As Integer
		Dim p1 As Integer
		Dim sStNo As String
		Dim sTblName As String
		Dim lNdx As Integer
		' Fields are cut from the file name by position, e.g. "abcd12345678_42.txt" gives sDate
		' "12345678" and sStNo "42" (after ".txt" is found at position 3 of "42.txt").
		Dim sDate As String = Mid(sFileName, 5, 8)
		sDate = DateAddSep(sDate)
		sStNo = Mid(sFileName, 14)
		p1 = InStr(1, sStNo, ".txt")
		If p1 > 1 Then sStNo = Mid(sStNo, 1, p1 - 1)

		' Open the File
		rFile = New System.IO.StreamReader(psFileName, System.Text.Encoding.Default)

		sFlds = ""
		Dim sVals As String = ""
		sTblName = "InvE"
		iRecCt = 0
		' iRecCt counts every line read, header included, so the error message can point at the
		' failing line.
		Do Until rFile.EndOfStream
			' Get the First Line that defines the Fields
			If iRecCt = 0 Then
				sLine = rFile.ReadLine
				iRecCt += 1
				' An empty header line ends the load with zero rows.
				If Len(sLine) < 1 Then Exit Do
				vVals = Split(sLine, ",")
				For ndx = 0 To UBound(vVals)
					If ndx = 0 Then
						sFlds = vVals(0)
					Else
						sFlds &= "," & vVals(ndx)
					End If
				Next ndx
				lNdx = 0
			End If
			sLine = rFile.ReadLine
			' ReadLine returns Nothing at end of stream, which handles a file holding only the
			' header.
			If sLine Is Nothing Then Exit Do
			iRecCt += 1
			vVals = Split(sLine, ",")
			For ndx = 0 To UBound(vVals)
				' Field text is placed into the SQL verbatim, so the file must hold SQL literals.
				' Empty fields become NULL, and a field starting with # has every # turned into a
				' quote, e.g. "#abc#" becomes "'abc'".
				If Len(vVals(ndx)) < 1 Then vVals(ndx) = "NULL"
				If LeftFS(vVals(ndx), 1) = "#" Then vVals(ndx) = Replace(vVals(ndx), "#", "'")
				If ndx = 0 Then
					sVals = vVals(ndx)
				Else
					sVals &= "," & vVals(ndx)
				End If
			Next ndx
			lNdx += 1
			vSQL = "INSERT INTO " & sTblName
			vSQL &= " ( " & sFlds & " ) "
			vSQL &= " Values ( " & sVals & " ) "
			goFC.Execute(vSQL, 0)
		Loop
		piRecCount = lNdx
		r = True
EXITPROC:
		On Error Resume Next
		' Resume Next lets this run even when the reader was never opened.
		rFile.Close()
		Return r
EH:
		sERRSource = "LoadInvEfile_" & sFileName & "_ERR> Line: " & iRecCt & ", Rec: " & lNdx
		ErrorProc(sERRSource)
		r = False
		GoTo EXITPROC
	End Function
End Module

''' <summary>
''' Each property reads or writes the InvE column of the same name through the base class Item.
''' </summary>
Public Class InvE
	Inherits FitsData

	Public Sub New()
		MyBase.New("InvE")
	End Sub

	Public Sub New(ByVal pCnt As FitsConnection)
		MyBase.New("InvE", pCnt)
	End Sub

	Public Sub New(ByVal pRS As FitsRS)
		MyBase.New("InvE", pRS)
	End Sub

	Public Property OPDate() As String
		Get
			' Blank or non-date values return "". Otherwise the value is reformatted with
			' gCalendar, and GetOPDate gives the raw value.
			Dim r As String = Item("OPDate")
			If r = "" Then Return ""
			If Not IsDate(r) Then Return ""
			Return Format(CVDate(r), gCalendar)
		End Get
		Set(value As String)
			Item("OPDate") = value
		End Set
	End Property
	Public Function GetOPDate() As String
		Return Item("OPDate")
	End Function

	Public Property InvNo() As String
		Get
			Return Item("InvNo")
		End Get
		Set(value As String)
			Item("InvNo") = value
		End Set
	End Property

	Public Property ListNo() As Long
		Get
			' Val returns 0 for text that does not start with a number.
			Return Val(Item("ListNo"))
		End Get
		Set(value As Long)
			Item("ListNo") = value
		End Set
	End Property

	Public Property LineType() As String
		Get
			Return Item("LineType")
		End Get
		Set(value As String)
			Item("LineType") = value
		End Set
	End Property

	Public Property LineText() As String
		Get
			Return Item("LineText")
		End Get
		Set(value As String)
			Item("LineText") = value
		End Set
	End Property

	Public Property POSID() As String
		Get
			Return Item("POSID")
		End Get
		Set(value As String)
			Item("POSID") = value
		End Set
	End Property

	Public Property StoreID() As String
		Get
			Return Item("StoreID")
		End Get
		Set(value As String)
			Item("StoreID") = value
		End Set
	End Property

End Class
