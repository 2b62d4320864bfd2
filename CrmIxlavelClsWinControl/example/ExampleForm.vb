' Example of Crm_Ixlavel.ClsWinControl: a SearchBar with a text field and a date field on a form.
' 添加 adds a row of conditions, 删除 removes the last; choosing 日期 shows the date editor.
Imports System.Windows.Forms
Imports Crm_Ixlavel.ClsWinControl

Public Class ExampleForm
    Inherits Form
    Private ReadOnly mSearch As SearchBar

    <STAThread>
    Public Shared Sub Main()
        Application.Run(New ExampleForm)
    End Sub

    Public Sub New()
        Text = "SearchBar"
        Width = 640
        Height = 300
        Dim host As New GroupBox With {.Text = "查询", .Dock = DockStyle.Fill}
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 36}
        Dim add As New Button With {.Text = "添加"}
        Dim remove As New Button With {.Text = "删除"}
        buttons.Controls.AddRange({add, remove})
        Controls.Add(host)
        Controls.Add(buttons)
        mSearch = New SearchBar(host)
        Dim fields(,) As String = {{"名称", "name:system.string"}, {"日期", "day:system.datetime"}, {"", ""}}
        Dim ops(,) As String = {{"等于", "Tj_e"}, {"包含", "Tj_c"}, {"", ""}}
        AddHandler add.Click, Sub() mSearch.mAddSearch(ops, fields)
        AddHandler remove.Click, Sub() mSearch.Remove()
        mSearch.mAddSearch(ops, fields)
    End Sub
End Class
