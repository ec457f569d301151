''' <summary>
''' These tests check the program's pick dialogs, frmSelect, frmCombo and frmDate, by queueing
''' Dialogs answers before the call or button that opens each one. Each answer acts on the dialog in
''' order: it picks a row, sets a date, or presses OK or Exit. The test then reads the dialog's Pick
''' values, the text boxes it filled, or the messages kept in Seen. Refusals are shown with frmMsg,
''' so a refused pick is answered by closing the message and then picking again.
''' </summary>
Public Class PickerTests
    ''' <summary>frmSelect lists Reg files through FitsGrid, as the restore jobs fill it.</summary>
    <Fact>
    Public Sub TheRegFilePickerGivesThePickedRowAndRefusesTheHeaderRow()
        Using lForm As New frmSelect, lDialogs As New Dialogs
            ' Setting Rows to 1 leaves only the header row before the two Reg files are added.
            lForm.fgList.Rows = 1
            FGSetHeader(lForm.fgList, "檔案名稱|修改日期")
            lForm.fgList.AddItem("Reg_POS01.txt" & vbTab & "2024/01/01")
            lForm.fgList.AddItem("Reg_POS02.txt" & vbTab & "2024/01/02")

            ' The first OK is pressed while the header row is current and is refused with a
            ' message. After that message closes, the list is shown again and row 2 is picked, so
            ' PickList still returns True.
            lDialogs.Answer(Of frmSelect)(Sub(f) f.cmdOK.PerformClick()) _
                    .Answer(Of frmMsg)(Sub(f) f.cmdExit.PerformClick()) _
                    .Answer(Of frmSelect)(Sub(f)
                                              f.fgList.Row = 2
                                              f.cmdOK.PerformClick()
                                          End Sub)
            Assert.True(lForm.PickList("請選擇要使用的Reg檔"))

            Assert.Equal("Reg_POS02.txt", lForm.PickCode)
            Assert.Equal("2024/01/02", lForm.PickDscp)
            ' Only the refusal text is kept in Seen, because frmSelect itself is neither a frmMsg
            ' nor a frmSure.
            Assert.Equal({"請選擇一筆資料, 或按[取消]"}, lDialogs.Seen)
        End Using
    End Sub

    <Fact>
    Public Sub AShownListMarksNoRowsAndCancelGivesNothing()
        Using lForm As New frmSelect, lDialogs As New Dialogs
            lDialogs.Answer(Of frmSelect)(Sub(f)
                                              ' Three rows means the header plus one row for each
                                              ' of the two names. The header text given to
                                              ' ShowList lands in row 0.
                                              Assert.Equal(3, f.fgList.Rows)
                                              Assert.Equal("Reg_A.txt", f.fgList(1, 0))
                                              Assert.Equal("名稱", f.fgList(0, 0))
                                              f.cmdExit.PerformClick()
                                          End Sub)
            lForm.ShowList(New List(Of String) From {"Reg_A.txt", "Reg_B.txt"}, "名稱")
            ' Pressing Exit leaves PickCode empty.
            Assert.Equal("", lForm.PickCode)
        End Using
    End Sub

    ''' <summary>cmdRestoreInvE asks the port with frmCombo; the blank first choice is refused.</summary>
    <Fact>
    Public Sub ThePortPickerOffersThePortsAndABlankPickIsRefused()
        Using lMain As New fmMain, lDialogs As New Dialogs
            Dim lsPorts As String() = Nothing
            lDialogs.Answer(Of frmSure)(Sub(f) f.cmdOK.PerformClick()) _
                    .Answer(Of frmCombo)(Sub(f)
                                             ' Column 0 is read for rows 1 to Rows - 1, skipping
                                             ' the header, to collect every port offered.
                                             lsPorts = Enumerable.Range(1, f.fgCode.Rows - 1).Select(Function(r) f.fgCode(r, 0)).ToArray()
                                             ' Row 1 holds the blank first choice, so OK is
                                             ' refused with a message that is answered next.
                                             f.fgCode.Row = 1
                                             f.cmdOK.PerformClick()
                                         End Sub) _
                    .Answer(Of frmMsg)(Sub(f) f.cmdExit.PerformClick())
            Press(lMain.cmdRestoreInvE)

            ' The check covers the first three ports and then everything from the fifth on. The
            ' fourth entry is not compared.
            Assert.Equal({"", "COM1", "COM2"}, lsPorts.Take(3))
            Assert.Equal({"NIP", "..."}, lsPorts.Skip(4))
            Assert.Equal("需指定連接埠", lDialogs.Seen.Last())
        End Using
    End Sub

    <Fact>
    Public Sub CancellingTheDatabasePickChecksNothing()
        ' Deleting the script first means its absence afterwards proves that cancelling wrote
        ' nothing.
        File.Delete(Path.Combine(App.Path, "CheckDB.sql"))
        Using lMain As New fmMain, lDialogs As New Dialogs
            Dim lsNames As String() = Nothing
            lDialogs.Answer(Of frmCombo)(Sub(f)
                                             lsNames = Enumerable.Range(1, f.fgCode.Rows - 1).Select(Function(r) f.fgCode(r, 0)).ToArray()
                                             ' The second column is hidden, so only the database
                                             ' names are shown.
                                             Assert.True(f.fgCode.ColHidden(1))
                                             f.cmdExit.PerformClick()
                                         End Sub)
            Press(lMain.cmdCheckDB)

            Assert.Equal({"BKSQL", "BK35MENU", "BTR", "BTRMENU", "FIBO", "FIBOMENU"}, lsNames)
            Assert.False(File.Exists(Path.Combine(App.Path, "CheckDB.sql")))
        End Using
    End Sub

    <Fact>
    Public Sub DoubleClickingTheStartDatePicksItFromTheCalendar()
        Using lMain As New fmMain, lDialogs As New Dialogs
            lDialogs.Answer(Of frmDate)(Sub(f)
                                            f.calDate.SetDate(#1/5/2026#)
                                            f.cmdOK.PerformClick()
                                        End Sub)
            Press(lMain.txtDateB, "OnDoubleClick")
            Assert.Equal("2026/01/05", lMain.txtDateB.Text)

            ' Exit on the calendar must leave the date picked before unchanged.
            lDialogs.Answer(Of frmDate)(Sub(f) f.cmdExit.PerformClick())
            Press(lMain.txtDateB, "OnDoubleClick")
            Assert.Equal("2026/01/05", lMain.txtDateB.Text)
        End Using
    End Sub
End Class
