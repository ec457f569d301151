' Holds shared helpers: Win32 interop structures, process lookup and termination, recursive
' clearing and locking of form controls, an HTTP GET/POST call, card-type detection from the card
' number, and conversion of integers to eight formal digit characters. Option Compare Text makes
' every "=", InStr and Select Case string comparison in the module case-insensitive, which the
' prefix checks below rely on. Most routines trap errors with On Error, report them through
' ErrorProc or ErrorSave, and then resume at errExit, returning a default value instead of
' throwing.
Option Compare Text

Imports System.Text

Partial Module bmBase

   ''' <summary>
   ''' Mirrors the Win32 serial-port DCB layout field by field; fBitFields packs the individual flag
   ''' bits into one Integer, so the field order and sizes must not change.
   ''' </summary>
   Private Structure DCB
      Dim DCBlength As Integer
      Dim BaudRate As Integer
      Dim fBitFields As Integer ' See Comments in Win32API.txt                          
      Dim wReserved As Short
      Dim XonLim As Short
      Dim XoffLim As Short
      Dim ByteSize As Byte
      Dim Parity As Byte
      Dim StopBits As Byte
      Dim XonChar As Byte
      Dim XoffChar As Byte
      Dim ErrorChar As Byte
      Dim EofChar As Byte
      Dim EvtChar As Byte
      Dim wReserved1 As Short ' Unused                     
   End Structure

   Private Structure COMMTIMEOUTS
      Dim ReadIntervalTimeout As Integer
      Dim ReadTotalTimeoutMultiplier As Integer
      Dim ReadTotalTimeoutConstant As Integer
      Dim WriteTotalTimeoutMultiplier As Integer
      Dim WriteTotalTimeoutConstant As Integer
   End Structure

   Private Structure FILETIME
      Dim dwLowDateTime As Integer
      Dim dwHighDateTime As Integer
   End Structure

   Private Structure WIN32_FIND_DATA
      Dim dwFileAttributes As Integer
      Dim ftCreationTime As FILETIME
      Dim ftLastAccessTime As FILETIME
      Dim ftLastWriteTime As FILETIME
      Dim nFileSizeHigh As Integer
      Dim nFileSizeLow As Integer
      Dim dwReserved0 As Integer
      Dim dwReserved1 As Integer
      ''' <summary>
      ''' The fixed lengths match the Win32 buffers: 260 characters (MAX_PATH) for the full name and
      ''' 14 for the 8.3 alternate name.
      ''' </summary>
      <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=260)> Public cFileName As String
      <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=14)> Public cAlternate As String
   End Structure

   ''' <summary>
   ''' Sequential Unicode layout with LPWStr fields marshals each string as a pointer to a wide
   ''' string, as the wide-character print-spooler DOCINFO structure requires.
   ''' </summary>
   <Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, CharSet:=Runtime.InteropServices.CharSet.Unicode)>
   Public Structure DOCINFOW
      <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPWStr)> Public pDocName As String
      <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPWStr)> Public pOutputFile As String
      <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPWStr)> Public pDataType As String
   End Structure


   Public Enum DBTYPE
      OTHER = 0
      MSSQL = 1
      MDB = 2
      POSTGRES = 3
      SQLITE = 4
   End Enum

   ''' <summary>
   ''' Checks from strict to loose: first the exact process name, then the name with ".exe"
   ''' appended, then a substring match against every running process. The substring pass is
   ''' case-insensitive, so "note" matches "notepad". An empty name also matches there, because
   ''' InStr returns 1 for an empty search string. On error the function returns False.
   ''' </summary>
   Public Function IsProcessRunning(ByVal FileName As String) As Boolean
      On Error GoTo errHandle
      Dim bytRtn As Boolean = False
      Dim sFile As String

      sFile = FileName

      If System.Diagnostics.Process.GetProcessesByName(sFile).Length > 0 Then Return True
      If System.Diagnostics.Process.GetProcessesByName(sFile & ".exe").Length > 0 Then Return True

      For Each p As System.Diagnostics.Process In System.Diagnostics.Process.GetProcesses
         If InStr(p.ProcessName, sFile) > 0 Then Return True
      Next
errExit:
      Return bytRtn
errHandle:
      Call ErrorProc("IsProcessRunning")
      Resume errExit
   End Function

   ''' <summary>
   ''' Writes every process name to both the log and the console; useful for finding the exact name
   ''' to pass to IsProcessRunning.
   ''' </summary>
   Public Sub ListProcessRunning()
      On Error GoTo errHandle
      bmBase.WriteLog("ListProcessRunning")
      For Each p As System.Diagnostics.Process In System.Diagnostics.Process.GetProcesses
         bmBase.WriteLog(p.ProcessName)
         System.Console.WriteLine("ProcessName=>" & p.ProcessName)
      Next
errExit:
      Exit Sub
errHandle:
      Call ErrorProc("ListProcessRunning")
      Resume errExit
   End Sub

   ''' <summary>
   ''' Builds a forced taskkill by image name. For example, "notepad" becomes ` /F /IM
   ''' "NOTEPAD.EXE"`. The result is True once StartProg has been called, not once the process has
   ''' actually ended.
   ''' </summary>
   Public Function KillProcessFS(ByVal psFileName As String) As Boolean
      On Error GoTo errHandle
      Dim lRetC As Boolean = False
      Dim sPath, sExe, sCmd, sScript As String
      sExe = ""
      sScript = ""
      lRetC = False
      sExe = UCase(psFileName)
      ' The name has already been upper-cased, so this ordinal Contains still finds a ".exe" the
      ' caller typed in lowercase.
      If Not sExe.Contains(".EXE") Then sExe = sExe & ".EXE"
      sPath = "taskkill"
      sCmd = " /F /IM """ & Replace(sExe, """", "") & """"
      ' Only the program name is logged, not the arguments.
      Call bmBase.WriteLog("Kill CMD:" & sPath)

      Call bmBase.StartProg(sPath, sCmd, 0)

      lRetC = True
errExit:
      Return lRetC
errHandle:
      Call ErrorProc("KillProcessFS")
      Resume errExit
   End Function

   ''' <summary>
   ''' Cuts by byte position in the system default ANSI code page, not by character, with a 1-based
   ''' piStart. In a double-byte code page, "AB" followed by one wide character gives four bytes, so
   ''' CutField(s, 3, 2) returns just that wide character. There is no error handler: a range past
   ''' the last byte throws IndexOutOfRangeException.
   ''' </summary>
   Public Function CutField(ByVal psText As String, ByVal piStart As Integer, ByVal piLen As Integer) As String
      If psText = "" Then Return ""
      Dim btU, btD As Byte()
      Dim btCut(piLen - 1) As Byte
      btU = System.Text.Encoding.Unicode.GetBytes(psText)
      btD = System.Text.Encoding.Convert(System.Text.Encoding.Unicode, System.Text.Encoding.Default, btU)
      For ii As Integer = 0 To piLen - 1
         btCut(ii) = btD(piStart + ii - 1)
      Next
      btU = System.Text.Encoding.Convert(System.Text.Encoding.Default, System.Text.Encoding.Unicode, btCut)
      Return System.Text.Encoding.Unicode.GetString(btU)
   End Function

   ''' <summary>
   ''' Clears controls whose names start with "txt" or "cbo", and recurses into any control that has
   ''' children so nested panels and group boxes are cleared too.
   ''' </summary>
   Public Sub ClearForm(ByRef container As Control)
      On Error GoTo errHandle
      Dim ctrl As Control
      For Each ctrl In container.Controls
         Select Case LeftFS(ctrl.Name, 3)
            Case "txt", "cbo"
               ctrl.Text = ""
         End Select

         If ctrl.Controls.Count > 0 Then
            Call ClearForm(ctrl)
         End If
      Next
errExit:
      Exit Sub
errHandle:
      Call ErrorProc("ClearForm")
      Resume errExit
   End Sub

   ''' <summary>
   ''' Check boxes and option buttons are only disabled; text boxes and combo boxes are also greyed
   ''' with WhiteSmoke so the locked state is visible.
   ''' </summary>
   Public Sub LockForm(ByRef container As Control)
      On Error GoTo errHandle
      Dim ctrl As Control
      For Each ctrl In container.Controls
         Select Case LeftFS(ctrl.Name, 3)
            Case "chk", "opt"
               ctrl.Enabled = False
            Case "txt", "cbo"
               ctrl.Enabled = False
               ctrl.BackColor = Color.WhiteSmoke
         End Select
         If ctrl.Controls.Count > 0 Then
            Call LockForm(ctrl)
         End If
      Next
errExit:
      Exit Sub
errHandle:
      Call ErrorProc("LockForm")
      Resume errExit
   End Sub

   ''' <summary>
   ''' TabStop decides editability. Controls with TabStop become enabled with a LemonChiffon
   ''' background. Without it, a combo box is disabled and grey, a check box or option button is
   ''' left unchanged, and a text box stays enabled but read-only, so its text can still be
   ''' selected.
   ''' </summary>
   Public Sub UnlockForm(ByRef container As Control)
      On Error GoTo errHandle
      Dim ctrl As Control
      Dim txt As TextBox

      For Each ctrl In container.Controls
         Select Case LeftFS(ctrl.Name, 3)
            Case "chk", "opt"
               If ctrl.TabStop Then
                  ctrl.Enabled = True
               End If
            Case "cbo"
               If (Not ctrl.TabStop) Then
                  ctrl.Enabled = False
                  ctrl.BackColor = Color.WhiteSmoke
               Else
                  ctrl.Enabled = True
                  ctrl.BackColor = Color.LemonChiffon
               End If
            Case "txt"
               If (Not ctrl.TabStop) Then
                  ctrl.Enabled = True
                  txt = TryCast(ctrl, TextBox)
                  If txt IsNot Nothing Then txt.ReadOnly = True
                  ctrl.BackColor = Color.WhiteSmoke
               Else
                  ctrl.Enabled = True
                  ctrl.BackColor = Color.LemonChiffon
               End If
         End Select
         If ctrl.Controls.Count > 0 Then
            Call UnlockForm(ctrl)
         End If
      Next
errExit:
      Exit Sub
errHandle:
      Call ErrorProc("UnlockForm")
      Resume errExit
   End Sub


   ''' <summary>
   ''' Sends a GET when POSTdata is empty and a form-urlencoded UTF-8 POST otherwise. It returns the
   ''' body only for status 200 and "" in every other case, including errors, which are passed to
   ''' ErrorSave.
   ''' </summary>
   Public Function CallHttp(ByVal URL As String, Optional ByVal POSTdata As String = "") As String
      On Error GoTo errHandle
      Dim valReturn As String = ""
      Dim sReturn As String = ""

      ' 透過 HttpWebRequest 連接 Web 服務，取得 HttpWebResponse
      Dim request As System.Net.HttpWebRequest = System.Net.HttpWebRequest.Create(URL)
      request.Accept = "*/*"
      ' The 3000 ms limit covers getting the response; a slow server ends up in errHandle and the
      ' call returns "".
      request.Timeout = 3000
      Dim proxy As System.Net.WebProxy = Nothing
      ' A Nothing proxy makes the request connect directly, bypassing the system default proxy.
      request.Proxy = proxy

      If POSTdata = "" Then
         request.Method = "GET"
      Else
         request.Method = "POST"
      End If

      If request.Method = "POST" Then
         ' 命令發出時所要傳入的資料。
         request.ContentType = "application/x-www-form-urlencoded"
         ' 使用UTF8編碼將要傳遞的字串轉換成位元組陣列。
         Dim encoding As System.Text.UTF8Encoding = New System.Text.UTF8Encoding()
         Dim postByteArray() As Byte = encoding.GetBytes(POSTdata)
         ' Send the request to the server
         request.ContentLength = postByteArray.Length
         Dim dataStream As System.IO.Stream = request.GetRequestStream()
         dataStream.Write(postByteArray, 0, postByteArray.Length)
         dataStream.Close()
      End If

      ' 取得 HttpWebResponse
      Dim response As System.Net.HttpWebResponse = request.GetResponse()

      ' 如果連接是正常的話
      If response.StatusCode = System.Net.HttpStatusCode.OK Then
         ' 讀取資料
         Dim sr As System.IO.StreamReader = New System.IO.StreamReader(response.GetResponseStream())
         sReturn = sr.ReadToEnd()
      End If
      response.Close()

      valReturn = sReturn


errExit:
      Return valReturn
errHandle:
      Call ErrorSave("CallHttp", "")
      ' response is still Nothing when the failure happens before GetResponse, which is why it is
      ' tested here.
      If response IsNot Nothing Then response.Close()
      Resume errExit
   End Function

   ''' <summary>
   ''' Classifies by length plus leading digits and returns "" when nothing matches or the number is
   ''' shorter than 13 characters. Prefixes are read from the trimmed number, but lengths from the
   ''' raw string. For example, 16 characters starting "4" give "VISA", and 15 starting "37" give
   ''' "AE".
   ''' </summary>
   Public Function GetCreditCardType(ByVal psCardNo As String) As String
      On Error GoTo errHandle
      Dim lsCard As String = ""
      Dim ValidCard As String = ""

      If psCardNo = "" Then GoTo errExit

      If Len(Trim(psCardNo)) < 13 Then GoTo errExit

      If Len(psCardNo) = 13 And Left(Trim(psCardNo), 1) = "4" Then
         ValidCard = "VISA"
         GoTo errExit
      End If

      If Len(psCardNo) = 16 And Left(Trim(psCardNo), 1) = "4" Then
         ValidCard = "VISA"
         GoTo errExit
      Else
         If Len(psCardNo) = 16 Then
            ' The first two digits are compared as a number, so any prefix from 51 through 55
            ' counts as Master.
            If ValFS(Left(Trim(psCardNo), 2)) >= 51 And ValFS(Left(Trim(psCardNo), 2)) <= 55 Then
               ValidCard = "Master"
               GoTo errExit
            End If
         End If
         If Len(psCardNo) = 15 Then
            If Left(Trim(psCardNo), 2) = "34" Or Left(Trim(psCardNo), 2) = "37" Then
               ValidCard = "AE"
               GoTo errExit
            End If
         End If
         If Len(psCardNo) = 14 And Left(Trim(psCardNo), 2) = "36" Then
            ValidCard = "Diners"
         Else
            If Len(psCardNo) = 15 And Left(Trim(psCardNo), 4) = "1800" Then
               ValidCard = "JCB"
            Else
               If Len(psCardNo) = 15 And Left(Trim(psCardNo), 4) = "2131" Then
                  ValidCard = "JCB"
               Else
                  If Len(psCardNo) = 16 And Left(Trim(psCardNo), 2) = "35" Then
                     ValidCard = "JCB"
                  Else
                     If Len(psCardNo) = 16 And Left(Trim(psCardNo), 2) = "62" Then
                        ValidCard = "UC"
                     End If
                  End If
               End If
            End If
         End If
      End If
errExit:
      lsCard = ValidCard
      Return lsCard
errHandle:
      Call ErrorProc("basBase_getCreditCardType")
      Resume errExit
   End Function

   ''' <summary>
   ''' Returns "" for empty or non-numeric text. CInt rounds half to even, so "12.5" becomes 12, and
   ''' values beyond the Integer range throw, because there is no error handler.
   ''' </summary>
   Public Function Num2Cstr8(ByVal psNum As String) As String
      If psNum = "" Then
         Return ""
      End If

      If IsNumeric(psNum) = False Then
         Return ""
      End If

      Return Num2Cstr8(CInt(psNum))
   End Function

   Public Function Num2Cstr8(ByVal piNum As Integer) As String
      Dim lsTemp As String = CStr(piNum)
      Dim strTemp, strTemp1 As String
      Dim iLoop As Integer
      strTemp = ""
      strTemp1 = ""
      ' Pads on the left so the result is eight characters for non-negative numbers up to eight
      ' digits; a longer number makes the count negative and the constructor throws.
      strTemp1 = New String(CChar(_T("零", "")), 8 - Len(lsTemp))

      ' Each decimal digit is replaced in order by its _T-mapped character. For example, 1234
      ' gives four padding characters followed by the characters for 1, 2, 3 and 4. A minus sign
      ' matches no case and is dropped, but it was still counted in the padding, so -12 yields
      ' seven characters.
      For iLoop = 1 To Len(lsTemp)
         strTemp = Mid(lsTemp, iLoop, 1)
         Select Case strTemp
            Case "1"
               strTemp1 = strTemp1 & _T("壹", "")

            Case "2"
               strTemp1 = strTemp1 & _T("貳", "")

            Case "3"
               strTemp1 = strTemp1 & _T("參", "")

            Case "4"
               strTemp1 = strTemp1 & _T("肆", "")

            Case "5"
               strTemp1 = strTemp1 & _T("伍", "")

            Case "6"
               strTemp1 = strTemp1 & _T("陸", "")

            Case "7"
               strTemp1 = strTemp1 & _T("柒", "")

            Case "8"
               strTemp1 = strTemp1 & _T("捌", "")

            Case "9"
               strTemp1 = strTemp1 & _T("玖", "")

            Case "0"
               strTemp1 = strTemp1 & _T("零", "")

         End Select
      Next iLoop

      Return strTemp1

   End Function

End Module
