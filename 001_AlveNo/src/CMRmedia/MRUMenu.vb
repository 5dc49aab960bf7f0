Namespace CMRmedia
''' <summary>
''' Keeps the recently used files in a ComboBox, newest first and at most MaxItems. The ComboBox
''' items have FilePath, which is also its SelectedValue. A context menu on the ComboBox lists the
''' files (a click raises mruItemClick) and "Clear Recent Items". Load and Save keep the list in
''' My.Settings.
''' </summary>
Public Class MRUMenu
    Private Const CLEAR_ITEM As String = "Clear Recent Items"

    Public Class mruItem
        Public Property FilePath As String

        Public Overrides Function ToString() As String
            Return FilePath
        End Function
    End Class

    Private ReadOnly p_comboBox As ComboBox
    Private ReadOnly p_items As New BindingList(Of mruItem)
    Private ReadOnly p_menu As New ContextMenuStrip
    Private ReadOnly p_clear As New ToolStripMenuItem(CLEAR_ITEM)

    Public Event mruItemClick(mruPath As String)

    Public Property MaxItems As Integer = 10

    ''' <summary>
    ''' owner is the form that holds the ComboBox.
    ''' </summary>
    Public Sub New(comboBox As ComboBox, owner As Form)
        p_comboBox = comboBox
        p_comboBox.DisplayMember = "FilePath"
        p_comboBox.ValueMember = "FilePath"
        p_comboBox.DataSource = p_items
        AddHandler p_clear.Click, Sub() setPaths(New String() {})
        p_comboBox.ContextMenuStrip = p_menu
        refreshMenu()
    End Sub

    ''' <summary>
    ''' Switches an entry of the context menu ("Clear Recent Items" or a file path) on or off.
    ''' </summary>
    Default Public Property Item(caption As String) As Boolean
        Get
            Return p_menu.Items.Cast(Of ToolStripItem).First(Function(i) i.Text = caption).Available
        End Get
        Set(value As Boolean)
            p_menu.Items.Cast(Of ToolStripItem).First(Function(i) i.Text = caption).Available = value
        End Set
    End Property

    ''' <summary>
    ''' Puts the path on top (moving it there if it is listed) and selects it.
    ''' </summary>
    Public Sub AddItem(path As String)
        setPaths({path}.Concat(p_items.Select(Function(i) i.FilePath).Where(Function(p) p <> path)))
        p_comboBox.SelectedIndex = 0
    End Sub

    Public Sub Load()
        Dim saved = My.Settings.MRUList
        setPaths(If(saved Is Nothing, New String() {}, saved.Cast(Of String)()))
    End Sub

    Public Sub Save()
        Dim list As New Specialized.StringCollection
        list.AddRange(p_items.Select(Function(i) i.FilePath).ToArray)
        My.Settings.MRUList = list
    End Sub

    Private Sub setPaths(paths As IEnumerable(Of String))
        Dim kept = paths.Take(MaxItems).ToList
        p_items.Clear()
        kept.ForEach(Sub(p) p_items.Add(New mruItem With {.FilePath = p}))
        refreshMenu()
    End Sub

    Private Sub refreshMenu()
        p_menu.Items.Clear()
        For Each i In p_items
            Dim path = i.FilePath
            p_menu.Items.Add(path, Nothing, Sub() RaiseEvent mruItemClick(path))
        Next
        p_menu.Items.Add(New ToolStripSeparator)
        p_menu.Items.Add(p_clear)
    End Sub
End Class
End Namespace
