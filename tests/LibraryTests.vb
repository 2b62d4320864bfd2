Imports System.IO
Imports System.Windows.Forms
Imports Crm_Ixlavel.ClsWinControl
Imports Crm_Ixlavel.DataAccess
Imports Infragistics.Win.UltraWinEditors

''' <summary>
''' SearchBar (002) on the Infragistics stand-in, and mZip (001) on the C1Zip stand-in.
''' </summary>
Public Class LibraryTests

    ''' <summary>
    ''' Pairs are caption and name:type. An empty pair ends the list, so the entry after it is never
    ''' offered.
    ''' </summary>
    Private Shared ReadOnly Fields(,) As String = {{"名称", "name:system.string"}, {"日期", "day:system.datetime"}, {"", ""}, {"隐藏", "x:system.string"}}
    ''' <summary>
    ''' The operator list also ends at its empty pair.
    ''' </summary>
    Private Shared ReadOnly Ops(,) As String = {{"等于", "Tj_e"}, {"", ""}}

    <Fact>
    Public Sub SearchBarAddsAndRemovesRows()
        Dim host As New Panel
        Dim bar As New SearchBar(host)
        bar.mAddSearch(Ops, Fields)
        bar.mAddSearch({{"等于", "Tj_e"}, {"大于", "Tj_g"}}, {{"名称", "name:system.string"}, {"日期", "day:system.datetime"}})
        ' Each mAddSearch call adds a row of five controls, so two rows give 10.
        Assert.Equal(10, host.Controls.Count)
        Assert.Equal("查询条件1:", bar(1).mlb.Text)
        ' The second row's label sits at Top 40, and captions number from 1.
        Assert.Equal(40, bar(1).mlb.Top)
        ' Every list begins with a no-limit entry, so index 0 means no choice.
        Assert.Equal({"--不限--", "名称", "日期"}, bar(0).mfd.Items.Cast(Of Object)().Select(Function(i) i.ToString()))
        Assert.Equal({"--不限--", "等于"}, bar(0).mop.Items.Cast(Of Object)().Select(Function(i) i.ToString()))
        Assert.Equal({"--不限--", "名称", "日期"}, bar(1).mfd.Items.Cast(Of Object)().Select(Function(i) i.ToString()))
        Assert.Equal(0, bar(1).mfd.SelectedIndex)
        Assert.Equal({"--不限--", "等于", "大于"}, bar(1).mop.Items.Cast(Of Object)().Select(Function(i) i.ToString()))
        ' The date editor stays hidden until a date field is chosen.
        Assert.False(bar(1).mva1.Visible)
        ' Remove drops the last row and its five controls, so no control named with a trailing 1
        ' is left.
        bar.Remove()
        Assert.Equal(1, bar.Count)
        Assert.Equal(5, host.Controls.Count)
        Assert.DoesNotContain(host.Controls.Cast(Of Control)(), Function(c) c.Name.EndsWith("1"))
    End Sub

    <Fact>
    Public Sub DateFieldSwitchesToTheDateEditorAndBack()
        Dim form As New Form
        Dim bar As New SearchBar(form)
        bar.mAddSearch(Ops, Fields)
        ' The form is shown first, so Visible reports each editor's own state.
        form.Show()
        ' Index 2 is the datetime field and swaps in the date editor. Going back to index 0 leaves
        ' it shown; only the string field at index 1 swaps back.
        bar(0).mfd.SelectedIndex = 2
        Assert.False(bar(0).mva.Visible)
        Assert.True(bar(0).mva1.Visible)
        bar(0).mfd.SelectedIndex = 0
        Assert.True(bar(0).mva1.Visible)
        bar(0).mfd.SelectedIndex = 1
        Assert.True(bar(0).mva.Visible)
        Assert.False(bar(0).mva1.Visible)
        form.Close()
    End Sub

    ''' <summary>
    ''' A new folder, with its closing separator as mZip wants it.
    ''' </summary>
    Private Shared Function Folder() As String
        ' The trailing separator lets callers add file names by plain concatenation.
        Return DataAccessTests.Folder() & Path.DirectorySeparatorChar
    End Function

    <Fact>
    Public Sub ZipCreateAddAndExtract()
        Dim src As String = Folder()
        File.WriteAllText(src & "a.txt", "A")
        File.WriteAllText(src & "b.txt", "B")
        Dim zip As New mZip
        zip.mCreateZip(src & "x.zip")
        ' The missing file is skipped, so only a.txt and b.txt are stored.
        zip.mAddFile("", {src & "a.txt", src & "missing.txt", src & "b.txt"})
        ' mClose finishes the archive before another mZip opens it.
        zip.mClose()
        Dim other As New mZip
        other.mOpenZip("", src & "x.zip")
        Dim dest As String = Folder()
        Dim written As New ArrayList
        other.mExtract(dest, written)
        ' mExtract adds each written path to the list in archive order.
        Assert.Equal({dest & "a.txt", dest & "b.txt"}, written.Cast(Of String)())
        Assert.Equal("B", File.ReadAllText(dest & "b.txt"))
    End Sub

    <Fact>
    Public Sub ZipEntryOutsideTheFolderIsNotWritten()
        Dim src As String = Folder()
        ' Built with System.IO.Compression: one entry names a path in the parent folder, the other
        ' a plain name.
        Using archive As Compression.ZipArchive = Compression.ZipFile.Open(src & "evil.zip", Compression.ZipArchiveMode.Create)
            Using w As New StreamWriter(archive.CreateEntry("../evil.txt").Open())
                w.Write("x")
            End Using
            Using w As New StreamWriter(archive.CreateEntry("ok.txt").Open())
                w.Write("y")
            End Using
        End Using
        Dim zip As New mZip
        zip.mOpenZip("", src & "evil.zip")
        Dim dest As String = src & "out" & Path.DirectorySeparatorChar
        Dim written As New ArrayList
        zip.mExtract(dest, written)
        ' Only ok.txt is written. The entry that climbs above dest is skipped, so nothing appears
        ' in src.
        Assert.Equal({dest & "ok.txt"}, written.Cast(Of String)())
        Assert.False(File.Exists(src & "evil.txt"))
    End Sub

    <Fact>
    Public Sub NotAZipIsInvalid()
        Dim src As String = Folder()
        File.WriteAllText(src & "plain.txt", "not a zip")
        Dim zip As New mZip
        Dim err As String = ""
        zip.mOpenZip(err, src & "plain.txt")
        ' A file that is not an archive sets err to a fixed message.
        Assert.Equal("无效文件", err)
        ' mIsZip answers with the text False or True, not a Boolean; a freshly created archive
        ' counts as one.
        Assert.Equal("False", zip.mIsZip(src & "plain.txt"))
        zip.mCreateZip(src & "y.zip")
        Assert.Equal("True", zip.mIsZip(src & "y.zip"))
    End Sub

End Class
