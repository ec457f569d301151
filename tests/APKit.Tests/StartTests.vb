Imports System.Reflection

Public Class StartTests
    <Fact>
    Public Sub TheProgramStartsOnItsMainWindowWithThreeTabsAndTheSystemReport()
        Dim lApp As New APKit.My.MyApplication
        Dim lFlags = BindingFlags.Instance Or BindingFlags.NonPublic
        ' OnCreateMainForm is non-public, so it is called through reflection. This builds the main
        ' form and stores it in MainForm without calling Run.
        GetType(APKit.My.MyApplication).GetMethod("OnCreateMainForm", lFlags).Invoke(lApp, Nothing)
        ' MainForm is declared on WindowsFormsApplicationBase and is read with the same
        ' Instance/NonPublic flags. The cast to fmMain gives the test the form's controls.
        Dim lMain = CType(GetType(Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase).GetProperty("MainForm", lFlags).GetValue(lApp), fmMain)

        Using lMain
            Assert.Equal({"系統資訊", "系統復原", "資料庫維護"}, lMain.TabPage.TabPages.Where(Function(p) p.TabVisible).Select(Function(p) p.Text))
            Assert.Equal(3, lMain.TabPage.TabCount)
            Assert.Contains("作業系統:", lMain.txtP0.Text)
            Assert.Contains("工作站代號:", lMain.txtP0.Text)
            Assert.Contains("IE瀏覽器已是連線狀態", lMain.txtP0.Text)
            Assert.Equal("2021/11/01", lMain.txtDateB.Text)

            ' lblMode is sampled first so that the loop can notice when it changes. DoEvents pumps
            ' messages so that a form timer can fire. The loop stops as soon as the text differs
            ' or after two seconds, and the regex then requires an hh:mm:ss reading.
            Dim lsClock As String = lMain.lblMode.Text
            Dim lStop = Now.AddSeconds(2)
            While lMain.lblMode.Text = lsClock AndAlso Now < lStop
                Application.DoEvents()
            End While
            Assert.Matches("^\d\d:\d\d:\d\d$", lMain.lblMode.Text)
        End Using
    End Sub
End Class
