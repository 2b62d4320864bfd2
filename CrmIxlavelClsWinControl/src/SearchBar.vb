' Builds and removes rows of search-condition controls on a host control, and keeps one Con per
' row in the inherited list. mAddSearch lays out a label, a field combo, an operator combo, a text
' box and a hidden date editor on one line, with each row 20 pixels below the previous one. Remove
' takes away only the last row. Choosing a field raises ClickHandler, which finds the row from the
' digits in the combo's name and shows either the text box or the date editor, depending on the
' field's type.
Imports Microsoft.VisualBasic
Imports System.Drawing
Imports System.Windows.Forms
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win

Public Class SearchBar
    Inherits CollectionBase

    ''' <summary>
    ''' This is late-bound, so the object passed to New must expose a Controls collection, or the
    ''' Add and Remove calls fail at run time.
    ''' </summary>
    Private ReadOnly HostControl As Object

    ''' <summary>
    ''' Returns a copy of the stored Con, but its fields point to the same controls, so changes made
    ''' through the copy show on the screen.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Index As Integer) As Con
        Get
            Return CType(List.Item(Index), Con)
        End Get
    End Property

    ''' <summary>
    ''' Top offset of the first row; each row already present adds 20 more.
    ''' </summary>
    Public minitHeight As Integer = 20 '初始高度
    Public Structure Con
        Public mlb As Label
        Public mfd As UltraComboEditor
        Public mop As UltraComboEditor
        Public mva As TextBox
        Public mva1 As UltraDateTimeEditor
    End Structure

#Region "初始化字段list"

    ''' <summary>
    ''' Fills the combo with a "--不限--" entry whose value is "-1", then adds one entry per array row
    ''' (column 0 shown, column 1 stored). It stops at the first row with empty display text and
    ''' selects the first entry.
    ''' </summary>
    Private Sub minitfd(ByVal mop As UltraComboEditor, ByVal marr(,) As String)
        mop.Items.Clear()
        Dim i As Integer
        Dim v As New ValueListItem
        v.DisplayText = "--不限--"
        v.DataValue = "-1"
        mop.Items.Add(v)
        For i = 0 To marr.GetUpperBound(0)
            If marr(i, 0) = "" Then Exit For
            v = New ValueListItem
            v.DisplayText = marr(i, 0)
            v.DataValue = marr(i, 1)
            mop.Items.Add(v)
        Next
        mop.SelectedIndex = 0
    End Sub

    Private Sub minitop(ByVal mop As UltraComboEditor, ByVal marr(,) As String)
        mop.Items.Clear()
        Dim i As Integer
        Dim v As New ValueListItem
        v.DisplayText = "--不限--"
        v.DataValue = "-1"
        mop.Items.Add(v)
        For i = 0 To marr.GetUpperBound(0)
            If marr(i, 0) = "" Then Exit For
            v = New ValueListItem
            v.DisplayText = marr(i, 0)
            v.DataValue = marr(i, 1)
            mop.Items.Add(v)
        Next
        mop.SelectedIndex = 0
    End Sub

#End Region

    ''' <summary>
    ''' The row number used in every control name is Count before this row is added, so it matches
    ''' the row's index in the list.
    ''' </summary>
    Public Sub mAddSearch(ByVal mop(,) As String, ByVal mfd(,) As String)
        Dim htmpname As String = Count.ToString
        Dim tmplb As Label
        Dim tmpfd As UltraComboEditor
        Dim tmpop As UltraComboEditor
        Dim tmpva As TextBox
        Dim tmplv, tmps As Integer
        Dim tmpcm As UltraDateTimeEditor
        ' For example, with minitHeight 20 and two rows already added, tmplv = 2 * 20 + 20 = 60.
        If Count = 0 Then
            tmplv = minitHeight
        Else
            tmplv = Count * 20 + minitHeight
        End If
        Dim tmpcon As Con
        tmps = 10
        tmplb = New Label
        tmplb.Name = "lb" & htmpname
        tmplb.Left = tmps
        tmplb.Top = tmplv
        tmplb.Text = "查询条件" & Count.ToString & ":"
        tmplb.BackColor = Color.Transparent
        tmplb.AutoSize = True
        ' Each control starts 10 pixels after the right edge of the previous one.
        tmps = tmps + tmplb.Width + 10
        HostControl.Controls.Add(tmplb)
        tmpcon.mlb = tmplb
        tmpfd = New UltraComboEditor
        tmpfd.Name = "fd" & htmpname
        tmpfd.Left = tmps
        tmpfd.Top = tmplv
        tmps = tmps + tmpfd.Width + 10
        minitfd(tmpfd, mfd)
        HostControl.Controls.Add(tmpfd)
        tmpcon.mfd = tmpfd
        AddHandler tmpfd.ValueChanged, AddressOf ClickHandler
        tmpop = New UltraComboEditor
        tmpop.Name = "op" & htmpname
        tmpop.Left = tmps
        tmpop.Width = 80
        tmps = tmps + tmpop.Width + 10
        tmpop.Top = tmplv
        minitop(tmpop, mop)
        HostControl.Controls.Add(tmpop)
        tmpcon.mop = tmpop
        tmpva = New TextBox
        tmpva.Name = "va" & htmpname
        tmpva.Left = tmps
        tmpva.Top = tmplv
        HostControl.Controls.Add(tmpva)
        tmpcon.mva = tmpva
        ' Sits at the text box's position and stays hidden until ClickHandler sees a date field,
        ' so only one of the two value inputs shows at a time.
        tmpcm = New UltraDateTimeEditor
        tmpcm.Name = "va" & htmpname
        tmpcm.Left = tmps
        tmpcm.Top = tmplv
        tmpcm.Visible = False
        tmpcm.MaskInput = "{LOC}yyyy/mm/dd hh:mm:ss tt"
        tmpcm.SpinButtonDisplayStyle = ButtonDisplayStyle.Always
        tmpcm.Width = 220
        HostControl.Controls.Add(tmpcm)
        tmpcon.mva1 = tmpcm
        List.Add(tmpcon)
    End Sub


    ''' <summary>
    ''' Rows are removed only from the end, which keeps the digits in each field combo's name equal
    ''' to its list index.
    ''' </summary>
    Public Sub Remove()
        If Count > 0 Then
            With Me(Count - 1)
                HostControl.Controls.Remove(.mfd)
                HostControl.Controls.Remove(.mop)
                HostControl.Controls.Remove(.mlb)
                HostControl.Controls.Remove(.mva)
                HostControl.Controls.Remove(.mva1)
            End With
            List.RemoveAt(Count - 1)
        End If
    End Sub

    ''' <summary>
    ''' Expects the field value as "text:type". For "x:System.DateTime", temp(1) lowers to
    ''' "system.datetime" and the date editor replaces the text box. With no colon, visibility is
    ''' left unchanged.
    ''' </summary>
    Public Sub ClickHandler(ByVal sender As Object, ByVal e As EventArgs)
        Dim otmp As String = CType(CType(sender, UltraComboEditor).Value, String)
        Dim temp() As String = otmp.Split(":"c)
        Dim tmpindex As String
        tmpindex = CType(sender, UltraComboEditor).Name
        ' The name "fd3" becomes "3", the row's index in the list.
        tmpindex = Replace(tmpindex, "fd", "")
        Dim tmpcg As Con
        tmpcg = Me(CType(tmpindex, Integer))
        If temp.Length > 1 Then
            Dim tmptype As String = temp(1).ToLower
            If tmptype = "system.datetime" Then
                tmpcg.mva.Visible = False
                tmpcg.mva1.Visible = True
            Else
                tmpcg.mva.Visible = True
                tmpcg.mva1.Visible = False
            End If

        End If
    End Sub

    Public Sub New(ByVal host As Object)
        HostControl = host
    End Sub

End Class
