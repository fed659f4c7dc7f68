''' <summary>
''' A folder of user profiles in a temporary folder, standing in for a Windows machine's
''' C:\Users, and a run of the built MigrateOpInfo.exe under mono on it, as the README starts it.
''' </summary>
Public Class ProfilesTree
    Implements IDisposable

    Public Shared ReadOnly Columns() As String = {"callsign", "name", "city", "state", "county", "grid", "email", "web",
        "iota", "cqz", "ituz", "qslvia", "epcnr", "tentennr", "qrzusername", "qrzpassword"}
    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())

    ''' <summary>The app folder of a profile, made with the profile.</summary>
    Public Function AppDir(ByVal profile As String) As String
        Dim dir As String = Path.Combine(Root, profile, "AppData", "Local", "Airlink Express")
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    ''' <summary>An OperatorInfo.xml text holding each given column with prefix + its name.</summary>
    Public Shared Function Xml(ByVal prefix As String, ByVal ParamArray cols() As String) As String
        Return "<?xml version=""1.0"" standalone=""yes""?><NewDataSet><Table1>" &
            String.Concat(cols.Select(Function(c) "<" & c & ">" & prefix & c & "</" & c & ">")) &
            "</Table1></NewDataSet>"
    End Function

    ''' <summary>Runs MigrateOpInfo.exe &lt;profile&gt; as the user of that profile, by default named after it.</summary>
    Public Sub Run(ByVal profile As String, Optional ByVal account As String = Nothing)
        Dim local As String = Path.Combine(Root, profile, "AppData", "Local")
        Directory.CreateDirectory(local)
        Dim baseDir As New DirectoryInfo(AppContext.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar))
        Dim exe As String = Path.Combine(baseDir.Parent.Parent.Parent.Parent.FullName,
            "src", "bin", baseDir.Parent.Name, "net48", "MigrateOpInfo.exe")
        Dim start As New Diagnostics.ProcessStartInfo("mono", {exe, profile})
        start.Environment("MONO_IOMAP") = "all"
        start.Environment("USER") = If(account, profile)
        start.Environment("HOME") = Path.Combine(Root, profile)
        start.Environment("XDG_DATA_HOME") = local
        Using p As Diagnostics.Process = Diagnostics.Process.Start(start)
            Assert.True(p.WaitForExit(60000), "MigrateOpInfo.exe did not end")
            Assert.Equal(0, p.ExitCode)
        End Using
    End Sub

    ''' <summary>The first row of a saved OperatorInfo.xml, read back with the schema it holds.</summary>
    Public Shared Function Row(ByVal file As String) As Data.DataRow
        Assert.Contains("<xs:schema", System.IO.File.ReadAllText(file))
        Dim ds As New Data.DataSet
        ds.ReadXml(file)
        Return ds.Tables(0).Rows(0)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Root, True)
    End Sub
End Class
