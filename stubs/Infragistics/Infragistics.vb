' Stand-in for Infragistics (Infragistics.Win, UltraWinEditors, UltraWinGrid): no registry here
' serves it. The editors and the grid sit on the Windows Forms ComboBox, DateTimePicker and
' DataGridView, with only the members that SearchBar and UsbKeyMain use.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace Infragistics.Win

    Public Enum ButtonDisplayStyle
        Always
    End Enum
    Public Enum UIElementBorderStyle
        Solid
        Dotted
    End Enum
    Public Enum DefaultableBoolean
        [Default]
        [True]
        [False]
    End Enum
    Public Enum GradientStyle
        Vertical
        Horizontal
    End Enum
    Public Enum GradientAlignment
        Element
    End Enum
    Public Enum TextTrimming
        EllipsisCharacter
    End Enum
    Public Enum HAlign
        Left
    End Enum
    Public Enum HeaderStyle
        WindowsXPCommand
    End Enum

    ''' <summary>
    ''' An item of a drop-down list: DisplayText is shown, DataValue is kept.
    ''' </summary>
    Public Class ValueListItem
        Public Property DisplayText As String
        Public Property DataValue As Object
        Public Overrides Function ToString() As String
            Return DisplayText
        End Function
    End Class

    ''' <summary>
    ''' Look settings that the designer sets; kept as plain values.
    ''' </summary>
    Public Class Appearance
        Public Property BackColor As Color
        Public Property BackColor2 As Color
        Public Property BorderColor As Color
        Public Property ForeColor As Color
        Public Property BackGradientStyle As GradientStyle
        Public Property BackGradientAlignment As GradientAlignment
        Public Property TextTrimming As TextTrimming
        Public Property TextHAlign As HAlign
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinEditors

    ''' <summary>
    ''' A drop-down list of ValueListItems; Value is the selected item's DataValue.
    ''' </summary>
    Public Class UltraComboEditor
        Inherits ComboBox

        Public Event ValueChanged As EventHandler

        Public Sub New()
            DropDownStyle = ComboBoxStyle.DropDownList
        End Sub

        ''' <summary>
        ''' Value is read-only in this stub and gives the selected item's DataValue; in
        ''' Infragistics, Value can also be set to select an item.
        ''' </summary>
        Public ReadOnly Property Value As Object
            Get
                If SelectedItem Is Nothing Then Return Nothing
                Return CType(SelectedItem, ValueListItem).DataValue
            End Get
        End Property

        Protected Overrides Sub OnSelectedIndexChanged(ByVal e As EventArgs)
            MyBase.OnSelectedIndexChanged(e)
            RaiseEvent ValueChanged(Me, e)
        End Sub
    End Class

    ''' <summary>
    ''' A date and time editor; Text gives the date it shows.
    ''' </summary>
    Public Class UltraDateTimeEditor
        Inherits DateTimePicker

        ''' <summary>
        ''' MaskInput and SpinButtonDisplayStyle are stored but change nothing here, as the display
        ''' always follows the fixed custom format set below. In Infragistics, MaskInput sets the
        ''' mask the editor shows and accepts.
        ''' </summary>
        Public Property MaskInput As String
        Public Property SpinButtonDisplayStyle As ButtonDisplayStyle

        Public Sub New()
            Format = DateTimePickerFormat.Custom
            CustomFormat = "yyyy/MM/dd HH:mm:ss"
        End Sub
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinGrid

    Public Enum CellClickAction
        EditAndSelectText
    End Enum
    Public Enum HeaderClickAction
        SortMulti
    End Enum
    Public Enum ScrollBounds
        ScrollToFill
    End Enum
    Public Enum ScrollStyle
        Immediate
    End Enum
    Public Enum ViewStyleBand
        OutlookGroupBy
    End Enum

    Public Class DoubleClickCellEventArgs
        Inherits EventArgs
        Public ReadOnly Property Cell As UltraGridCell
        Public Sub New(ByVal cell As UltraGridCell)
            Me.Cell = cell
        End Sub
    End Class

    ''' <summary>
    ''' A table grid on DataGridView: shows DataSource + DataMember, raises DoubleClickCell with the
    ''' double-clicked row made active. Cells are not edited in place, so that a second double-click
    ''' on the active cell reaches the grid and not an editing box.
    ''' </summary>
    Public Class UltraGrid
        Inherits DataGridView

        Public Event DoubleClickCell As EventHandler(Of DoubleClickCellEventArgs)
        Public ReadOnly Property DisplayLayout As UltraGridLayout

        Public Sub New()
            DisplayLayout = New UltraGridLayout(Me)
            AllowUserToAddRows = False
            [ReadOnly] = True
        End Sub

        ''' <summary>
        ''' Each read wraps the current row in a new UltraGridRow, so two reads give different
        ''' objects. In Infragistics, ActiveRow returns the grid's own row object.
        ''' </summary>
        Public ReadOnly Property ActiveRow As UltraGridRow
            Get
                If CurrentRow Is Nothing Then Return Nothing
                Return New UltraGridRow(CurrentRow)
            End Get
        End Property

        Protected Overrides Sub OnCellDoubleClick(ByVal e As DataGridViewCellEventArgs)
            MyBase.OnCellDoubleClick(e)
            If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Exit Sub
            CurrentCell = Rows(e.RowIndex).Cells(e.ColumnIndex)
            RaiseEvent DoubleClickCell(Me, New DoubleClickCellEventArgs(New UltraGridCell(CurrentCell)))
        End Sub
    End Class

    Public Class UltraGridRow
        Private ReadOnly mRow As DataGridViewRow
        Public Sub New(ByVal row As DataGridViewRow)
            mRow = row
        End Sub
        Public ReadOnly Property Cells(ByVal index As Integer) As UltraGridCell
            Get
                Return New UltraGridCell(mRow.Cells(index))
            End Get
        End Property
    End Class

    Public Class UltraGridCell
        Private ReadOnly mCell As DataGridViewCell
        Public Sub New(ByVal cell As DataGridViewCell)
            mCell = cell
        End Sub
        Public Property Value As Object
            Get
                Return mCell.Value
            End Get
            Set(ByVal value As Object)
                mCell.Value = value
                mCell.DataGridView.InvalidateCell(mCell)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Bands(0).Columns(i) reaches the grid's column i; the other settings are kept as plain values.
    ''' </summary>
    Public Class UltraGridLayout
        Private ReadOnly mGrid As DataGridView
        Public Sub New(ByVal grid As DataGridView)
            mGrid = grid
        End Sub
        ''' <summary>
        ''' The index is ignored here and every band reaches the grid's one set of columns. In
        ''' Infragistics, Bands(i) is the i-th band, and an index past the last band throws.
        ''' </summary>
        Public ReadOnly Property Bands(ByVal index As Integer) As UltraGridBand
            Get
                Return New UltraGridBand(mGrid)
            End Get
        End Property
        Public Property Appearance As Infragistics.Win.Appearance
        Public Property BorderStyle As Infragistics.Win.UIElementBorderStyle
        Public Property CaptionVisible As Infragistics.Win.DefaultableBoolean
        Public ReadOnly Property GroupByBox As New GroupByBox
        Public Property MaxColScrollRegions As Integer
        Public Property MaxRowScrollRegions As Integer
        Public ReadOnly Property Override As New UltraGridOverride
        Public Property ScrollBounds As ScrollBounds
        Public Property ScrollStyle As ScrollStyle
        Public Property ViewStyleBand As ViewStyleBand
    End Class

    Public Class UltraGridBand
        Private ReadOnly mGrid As DataGridView
        Public Sub New(ByVal grid As DataGridView)
            mGrid = grid
        End Sub
        Public ReadOnly Property Columns(ByVal index As Integer) As UltraGridColumn
            Get
                Return New UltraGridColumn(mGrid.Columns(index))
            End Get
        End Property
    End Class

    Public Class UltraGridColumn
        Private ReadOnly mColumn As DataGridViewColumn
        Public Sub New(ByVal column As DataGridViewColumn)
            mColumn = column
        End Sub
        Public Property Hidden As Boolean
            Get
                Return Not mColumn.Visible
            End Get
            Set(ByVal value As Boolean)
                mColumn.Visible = Not value
            End Set
        End Property
        Public ReadOnly Property Header As New ColumnHeader(Me)
        Public Class ColumnHeader
            Private ReadOnly mOwner As UltraGridColumn
            Public Sub New(ByVal owner As UltraGridColumn)
                mOwner = owner
            End Sub
            Public Property Caption As String
                Get
                    Return mOwner.mColumn.HeaderText
                End Get
                Set(ByVal value As String)
                    mOwner.mColumn.HeaderText = value
                End Set
            End Property
        End Class
    End Class

    ''' <summary>
    ''' None of these settings has any effect here, as the grid has no group-by area. In
    ''' Infragistics, they style or hide the box above the grid where rows are grouped.
    ''' </summary>
    Public Class GroupByBox
        Public Property Appearance As Infragistics.Win.Appearance
        Public Property BandLabelAppearance As Infragistics.Win.Appearance
        Public Property PromptAppearance As Infragistics.Win.Appearance
        Public Property BorderStyle As Infragistics.Win.UIElementBorderStyle
        Public Property Hidden As Boolean
    End Class

    Public Class UltraGridOverride
        Public Property ActiveCellAppearance As Infragistics.Win.Appearance
        Public Property ActiveRowAppearance As Infragistics.Win.Appearance
        Public Property CardAreaAppearance As Infragistics.Win.Appearance
        Public Property CellAppearance As Infragistics.Win.Appearance
        Public Property GroupByRowAppearance As Infragistics.Win.Appearance
        Public Property HeaderAppearance As Infragistics.Win.Appearance
        Public Property RowAppearance As Infragistics.Win.Appearance
        Public Property TemplateAddRowAppearance As Infragistics.Win.Appearance
        Public Property BorderStyleCell As Infragistics.Win.UIElementBorderStyle
        Public Property BorderStyleRow As Infragistics.Win.UIElementBorderStyle
        Public Property CellClickAction As CellClickAction
        Public Property CellPadding As Integer
        Public Property HeaderClickAction As HeaderClickAction
        Public Property HeaderStyle As Infragistics.Win.HeaderStyle
        Public Property RowSelectors As Infragistics.Win.DefaultableBoolean
    End Class

End Namespace
