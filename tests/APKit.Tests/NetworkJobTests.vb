''' <summary>The network jobs against the local FTP server and connection-test server (tests/run.sh starts them).</summary>
Public Class NetworkJobTests
    ''' <summary>
    ''' Root folder of the local FTP server. The tests read and write the server's files here
    ''' directly to set up and check each transfer.
    ''' </summary>
    Private Const FtpRoot As String = "/tmp/apkit-ftp"

    ''' <summary>The vendor's server address the jobs read points at this machine.</summary>
    Public Sub New()
        ' xUnit builds a fresh instance for each test, so every test starts with the jobs pointed
        ' at the local servers.
        APKit.My.Settings("ServerIP") = "127.0.0.1"
    End Sub

    <Fact>
    Public Sub UploadCustPutsThePickedFileInCustUpload()
        Dim lsFile As String = Path.Combine(Path.GetTempPath(), "cust-upload.zip")
        ' The bytes are written to a local file first, so the upload can be compared byte for byte
        ' afterwards.
        File.WriteAllBytes(lsFile, {80, 75, 3, 4, 0, 255})
        ' Removing any earlier copy on the server makes the comparison at the end prove that this
        ' run uploaded the file.
        File.Delete(Path.Combine(FtpRoot, "download", "CustUpload", "cust-upload.zip"))
        Using lMain As New fmMain, lDialogs As New Dialogs
            ' The upload asks for confirmation with frmSure before the file dialog, so the answers
            ' are queued in that order.
            lDialogs.Answer(Of frmSure)(Sub(f) f.cmdOK.PerformClick()).AnswerFile(lsFile)
            Press(lMain.cmdUploadCust)
            Assert.EndsWith("上傳OK:download/CustUpload/cust-upload.zip" & vbCrLf, lMain.txtP0.Text)
        End Using
        Assert.Equal(File.ReadAllBytes(lsFile), File.ReadAllBytes(Path.Combine(FtpRoot, "download", "CustUpload", "cust-upload.zip")))
    End Sub

    ''' <summary>
    ''' 版本更新 as its handler calls it, without the automatic end: the program file it names
    ''' (APKit.EXE; the build here writes APKit.exe, and Linux tells the two apart) is kept as .bak and
    ''' the server's copy takes its name.
    ''' </summary>
    <Fact>
    Public Sub UpdateProgKeepsTheProgramAndPutsTheNewOneInItsPlace()
        Dim lsName As String = App.EXEName & ".EXE"
        Dim lsProgram As String = Path.Combine(App.Path, lsName)
        Dim lsBackup As String = Path.Combine(App.Path, App.EXEName & ".bak")
        ' The local program file and the server's copy get different contents, so the swap and the
        ' backup can each be told apart.
        File.WriteAllText(lsProgram, "old program")
        File.WriteAllText(Path.Combine(FtpRoot, "store", lsName), "new program")
        ' The Finally block removes both files even if an assertion fails, so later tests do not
        ' see a stray program or backup.
        Try
            Using lDialogs As New Dialogs
                ' One MsgBox is expected during the update. Dispose fails the test if it never
                ' appears.
                lDialogs.AnswerMsgBox()
                Assert.True(FTPUpdateProg(lsName, False))
            End Using
            Assert.Equal("new program", File.ReadAllText(lsProgram))
            Assert.Equal("old program", File.ReadAllText(lsBackup))
        Finally
            File.Delete(lsProgram)
            File.Delete(lsBackup)
        End Try
    End Sub

    <Fact>
    Public Sub TheFtpFunctionsFailWhenTheFileIsMissingOnTheServerOrNoLoginSucceeds()
        Using lDialogs As New Dialogs
            lDialogs.AnswerMsgBox()
            Assert.False(FTPUpdateProg("NoSuchProgram.EXE", False))
        End Using
        ' A failed download must leave no temporary file behind in the program folder.
        Assert.False(File.Exists(Path.Combine(App.Path, "NoSuchProgram.tmp")))

        Dim lsFile As String = Path.Combine(Path.GetTempPath(), "cust-upload.zip")
        File.WriteAllText(lsFile, "x")
        APKit.My.Settings("ServerIP") = "127.0.0.2"
        Assert.False(FTPUploadFits(lsFile))
        APKit.My.Settings("ServerIP") = "127.0.0.1"
        ' The failure shows up only in the log, which is read in the system's default encoding.
        Assert.Contains("無法登入FTP:127.0.0.2/127.0.0.2", File.ReadAllText(Path.Combine(App.Path, "APKit.LOG"), Text.Encoding.Default))
    End Sub

    <Fact>
    Public Sub InternetTestShowsTheAddressTheServerSawOrTheFailure()
        Using lMain As New fmMain
            Press(lMain.cmdInternetTest)
            Assert.Contains("對外IP:127.0.0.1", lMain.txtP0.Text)

            ' Pointing the test at an address with no connection-test server makes the second
            ' press fail.
            APKit.My.Settings("ServerIP") = "127.0.0.2"
            Press(lMain.cmdInternetTest)
            APKit.My.Settings("ServerIP") = "127.0.0.1"
            Assert.EndsWith("Connect DrataTec 失敗" & vbCrLf, lMain.txtP0.Text)
        End Using
    End Sub

    ''' <summary>SockSendRecv frames a request with ETX and returns the reply up to its ETX; a reply cut off before its ETX fails.</summary>
    <Fact>
    Public Sub SockSendRecvFramesTheRequestAndTheReplyWithETX()
        ' Port 3501 is the local connection-test server. Its reply echoes the request's header and
        ' reports the address it saw.
        Using lClient As New Net.Sockets.TcpClient("127.0.0.1", 3501)
            Dim lsReply As String = ""
            Assert.True(SockSendRecv(lClient.GetStream(), "BK35ECHOSV001111", lsReply))
            Assert.Equal("BK35ECHOSV00000001127.0.0.1", lsReply)
        End Using

        ' Port 0 lets the system pick a free port for a one-off fake server.
        Dim lListener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        lListener.Start()
        ' The fake server reads the request and answers with two bytes and no ETX, then closes, so
        ' the reply ends before its terminator.
        Dim lServer = Threading.Tasks.Task.Run(Sub()
                                                   Using lPeer As Net.Sockets.TcpClient = lListener.AcceptTcpClient()
                                                       lPeer.GetStream().Read(New Byte(99) {}, 0, 100)
                                                       lPeer.GetStream().Write({66, 75}, 0, 2)
                                                   End Using
                                               End Sub)
        Using lClient As New Net.Sockets.TcpClient("127.0.0.1", CType(lListener.LocalEndpoint, Net.IPEndPoint).Port)
            Assert.False(SockSendRecv(lClient.GetStream(), "BK35ECHOSV001111", ""))
        End Using
        ' Waiting on the task surfaces any exception thrown by the fake server in this test.
        lServer.Wait()
        lListener.Stop()
    End Sub
End Class
