' Exposes shared read-only facts about the running application: its startup folder, plus the
' assembly name, version and title from My.Application.Info. UpdateDate builds the executable's
' path from Path and EXEName, and PrevInstance looks up running processes by EXEName.
Option Compare Text
Class App
    Public Shared ReadOnly Property Path() As String
        Get
            Return System.Windows.Forms.Application.StartupPath
        End Get
    End Property
    Public Shared ReadOnly Property EXEName() As String
        Get
            Return My.Application.Info.AssemblyName
        End Get
    End Property
    Public Shared ReadOnly Property Version() As String
        Get
            Return My.Application.Info.Version.ToString
        End Get
    End Property
    Public Shared ReadOnly Property Title() As String
        Get
            Return My.Application.Info.Title
        End Get
    End Property
    Public Shared ReadOnly Property UpdateDate() As String
        Get
            Dim sPath, sFile As String
            Dim fi As System.IO.FileInfo
            sPath = Path
            sFile = EXEName
            ' Assumes the executable sits in the startup folder and is named after the assembly,
            ' so "C:\Tools" and "Kit" give "C:\Tools\Kit.exe".
            sPath &= "\" & sFile & ".exe"
            fi = New System.IO.FileInfo(sPath)
            Return Format(fi.LastWriteTime, "yyyy-MM-dd HH:mm:ss")
        End Get
    End Property
    Public Shared ReadOnly Property PrevInstance() As Boolean
        Get
            Dim sName As String
            sName = EXEName
            ' The current process is among the matches, so a count above one means another copy is
            ' running.
            If System.Diagnostics.Process.GetProcessesByName(sName).Length > 1 Then Return True
            Return False
        End Get
    End Property

End Class
