''' <summary>
''' Tests the migration tool end to end. Each test builds a throwaway profiles tree, writes
''' OperatorInfo.xml files into profile app folders, runs the tool once for a named profile, then
''' reads the rewritten files back as data rows. The named profile is converted from its Old copy,
''' the other profiles checked here have their current file saved into Old first, and profiles that
''' cannot be converted are left as they were.
''' </summary>
Public Class MigrationTests

    ' Makes the app folder of op1, the named profile, with a full current file and the given Old file.
    Private Shared Function NamedProfile(ByVal tree As ProfilesTree, ByVal old As String) As String
        Dim dir As String = tree.AppDir("op1")
        Directory.CreateDirectory(Path.Combine(dir, "Old"))
        ' The current file holds new_ values, so the asserts can tell that the result came from
        ' the Old file instead.
        File.WriteAllText(Path.Combine(dir, "OperatorInfo.xml"), ProfilesTree.Xml("new_", ProfilesTree.Columns))
        File.WriteAllText(Path.Combine(dir, "Old", "OperatorInfo.xml"), old)
        Return dir
    End Function

    <Fact>
    Public Sub NamedProfileGetsTheValuesOfItsOldFile()
        Using tree As New ProfilesTree
            Dim old As String = ProfilesTree.Xml("old_", ProfilesTree.Columns)
            Dim dir As String = NamedProfile(tree, old)

            tree.Run("op1")

            Dim row As Data.DataRow = ProfilesTree.Row(Path.Combine(dir, "OperatorInfo.xml"))
            For Each c As String In ProfilesTree.Columns
                ' Every column must carry its old_ value; a new_ value here would mean the Old
                ' file was ignored.
                Assert.Equal("old_" & c, CStr(row(c)))
            Next
            ' The named profile gets no backup: its Old file is read, not overwritten.
            Assert.Equal(old, File.ReadAllText(Path.Combine(dir, "Old", "OperatorInfo.xml")))
            ' Only the converted file may remain in the app folder, so no backup or temporary file
            ' is left beside it.
            Assert.Equal({"OperatorInfo.xml"}, Directory.GetFiles(dir).Select(AddressOf Path.GetFileName))
        End Using
    End Sub

    <Fact>
    Public Sub OtherProfileIsBackedUpIntoOldThenConverted()
        Using tree As New ProfilesTree
            tree.AppDir("op1")
            Dim dir As String = tree.AppDir("op2")
            Dim current As String = ProfilesTree.Xml("cur_", ProfilesTree.Columns)
            File.WriteAllText(Path.Combine(dir, "OperatorInfo.xml"), current)

            ' The account name need not be the name of its profile folder.
            tree.Run("op1", "operator")

            ' Old must hold the exact text from before the run, and the converted file keeps the
            ' cur_ values.
            Assert.Equal(current, File.ReadAllText(Path.Combine(dir, "Old", "OperatorInfo.xml")))
            Dim row As Data.DataRow = ProfilesTree.Row(Path.Combine(dir, "OperatorInfo.xml"))
            For Each c As String In ProfilesTree.Columns
                Assert.Equal("cur_" & c, CStr(row(c)))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub MissingOldColumnArrivesAsDefaultAndEmptyFieldStaysEmpty()
        Using tree As New ProfilesTree
            ' The Old file has only callsign and city, with an empty name element put first inside
            ' Table1.
            Dim dir As String = NamedProfile(tree,
                ProfilesTree.Xml("old_", "callsign", "city").Replace("<Table1>", "<Table1><name></name>"))

            tree.Run("op1")

            Dim row As Data.DataRow = ProfilesTree.Row(Path.Combine(dir, "OperatorInfo.xml"))
            Assert.Equal("old_callsign", CStr(row("callsign")))
            Assert.Equal("", CStr(row("name")))
            ' qrzusername is absent from the Old file, so it arrives as its default, username,
            ' while name stays an empty string and takes no default.
            Assert.Equal("username", CStr(row("qrzusername")))
        End Using
    End Sub

    <Fact>
    Public Sub ProfilesThatCannotBeConvertedAreLeftWhileOthersConvert()
        Using tree As New ProfilesTree
            tree.AppDir("op1")
            Dim unreadable As String = tree.AppDir("bad1")
            File.WriteAllText(Path.Combine(unreadable, "OperatorInfo.xml"), "not xml")
            Dim lacking As String = tree.AppDir("bad2")
            ' bad2 lacks only the tentennr column, and that alone must stop its conversion.
            Dim lackingXml As String = ProfilesTree.Xml("b_", ProfilesTree.Columns.Where(Function(c) c <> "tentennr").ToArray())
            File.WriteAllText(Path.Combine(lacking, "OperatorInfo.xml"), lackingXml)
            ' This profile has no app folder, so the run must create nothing under its Local
            ' folder.
            Directory.CreateDirectory(Path.Combine(tree.Root, "nofolder", "AppData", "Local"))
            Dim good As String = tree.AppDir("good")
            File.WriteAllText(Path.Combine(good, "OperatorInfo.xml"), ProfilesTree.Xml("g_", ProfilesTree.Columns))

            tree.Run("op1")

            ' Both failed profiles keep their exact text, and the good profile still converts
            ' alongside them.
            Assert.Equal("not xml", File.ReadAllText(Path.Combine(unreadable, "OperatorInfo.xml")))
            Assert.Equal(lackingXml, File.ReadAllText(Path.Combine(lacking, "OperatorInfo.xml")))
            Assert.Empty(Directory.GetFileSystemEntries(Path.Combine(tree.Root, "nofolder", "AppData", "Local")))
            Assert.Equal("g_city", CStr(ProfilesTree.Row(Path.Combine(good, "OperatorInfo.xml"))("city")))
        End Using
    End Sub
End Class
