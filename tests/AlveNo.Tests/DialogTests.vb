Imports AlveNo.CMRmedia
Imports AlveNo.ShearWalls

''' <summary>
''' Part 001: the WinForms dialogs, shown without waiting (needs an X display).
''' </summary>
Public Class DialogTests
    ''' <summary>
    ''' Finds the control by name anywhere in the form's tree; Single throws if none or several
    ''' match, and DirectCast throws if it is of another type.
    ''' </summary>
    Private Shared Function control(Of T As Control)(form As Form, name As String) As T
        Return DirectCast(form.Controls.Find(name, True).Single, T)
    End Function

    <Fact>
    Public Sub MruListKeepsNewestFirstUpToMaxItemsAcrossSaveAndLoad()
        Using form As New Form, combo As New ComboBox
            form.Controls.Add(combo)
            form.Show()
            Dim mru As New MRUMenu(combo, form) With {.MaxItems = 3}
            ' Traced with MaxItems 3: a; b a; c b a; the repeated a moves to the front instead of
            ' adding a copy (a c b); then d pushes out b, leaving d a c.
            For Each file In {"a.dxf", "b.dxf", "c.dxf", "a.dxf", "d.dxf"}
                mru.AddItem(file)
            Next
            Assert.Equal("d.dxf", combo.SelectedValue)
            ' The combo holds mruItem objects, so the paths are read through FilePath, and the
            ' newest one is also the selected value.
            Assert.Equal({"d.dxf", "a.dxf", "c.dxf"}, combo.Items.Cast(Of MRUMenu.mruItem).Select(Function(i) i.FilePath).ToArray)
            mru.Save()
            mru.Item("Clear Recent Items") = False
            Assert.False(mru.Item("Clear Recent Items"))

            Dim combo2 As New ComboBox
            form.Controls.Add(combo2)
            ' This menu has no MaxItems set and a fresh combo, so the three entries can only come
            ' from what Save stored for the earlier menu.
            Dim again As New MRUMenu(combo2, form)
            again.Load()
            ' Items are read as Object and FilePath is bound late, which needs Option Strict Off.
            Assert.Equal({"d.dxf", "a.dxf", "c.dxf"}, combo2.Items.Cast(Of Object).Select(Function(i) CStr(i.FilePath)).ToArray)
        End Using
    End Sub

    <Fact>
    Public Sub NewLoadCaseRefusesEmptyAndExistingNames()
        ' A name is refused by leaving DialogResult at None rather than closing; the checks below
        ' expect trimming before both the empty test and the duplicate test.
        Using dialog As New Form_LoadCaseNew With {.loadCaseKeys = {"LC1", "LC2"}, .loadCaseName = "LC3"}
            dialog.Show()
            Dim ok = control(Of Button)(dialog, "Button_OK")
            dialog.loadCaseName = "  "
            ok.PerformClick()
            Assert.Equal(DialogResult.None, dialog.DialogResult)
            dialog.loadCaseName = "LC2"
            ok.PerformClick()
            Assert.Equal(DialogResult.None, dialog.DialogResult)
            ' A refused duplicate is reported by name in Label_Message.
            Assert.Contains("LC2", control(Of Label)(dialog, "Label_Message").Text)
            dialog.loadCaseName = " Wind 1 "
            ok.PerformClick()
            Assert.Equal(DialogResult.OK, dialog.DialogResult)
            ' The accepted name is stored trimmed.
            Assert.Equal("Wind 1", dialog.loadCaseName)
        End Using
    End Sub

    <Fact>
    Public Sub WallsDialogWritesEditedRowBack()
        Dim s As New Storey
        s.addWall(0, 0, 4, 0)
        s.addWall(0, 0, 0, 3)
        Using dialog As New Form_Walls With {.storey = s}
            dialog.Show()
            Dim grid = control(Of DataGridView)(dialog, "Grid_Walls")
            Assert.Equal(2, grid.Rows.Count)
            ' Column 1 holds the caption and column 5 the length; the edit reaches the storey only
            ' when OK is clicked, and the untouched first row keeps its 4 m.
            grid.Rows(1).Cells(1).Value = "Ost"
            grid.Rows(1).Cells(5).Value = 5
            control(Of Button)(dialog, "Button_OK").PerformClick()
        End Using
        Assert.Equal("Ost", s.walls(1).caption)
        Assert.Equal(5.0, s.walls(1).length)
        Assert.Equal(4, s.walls(0).length)
    End Sub

    <Fact>
    Public Sub LoadCaseDialogOkWritesListBack()
        Dim s As New Storey
        s.addWall(0, 0, 4, 0)
        s.addWall(0, 3, 4, 3)
        s.addWall(0, 0, 0, 3)
        s.loadcases.Add("LC1", New loadcase(1, 1, 10, 0, 0))
        s.loadcases.Add("LC2", New loadcase(1, 1, 0, 10, 0))
        Using dialog As New Form_LoadCase With {.storey = s}
            dialog.Show()
            Dim cases = control(Of ComboBox)(dialog, "ComboBox_Loadcases")
            cases.SelectedIndex = 1
            ' Button2 acts on the selected case; the keys checked below are what the dialog's list
            ' held at OK, and they replace the two the storey started with.
            control(Of Button)(dialog, "Button2").PerformClick()
            control(Of Button)(dialog, "Button_OK").PerformClick()
        End Using
        Assert.Equal({"-", "LC2"}, s.loadcases.Keys.ToArray)
    End Sub

    <Fact>
    Public Sub LoadCaseDialogSuggestsANewNameForEveryAddedCase()
        Dim s As New Storey
        s.addWall(0, 0, 4, 0)
        s.addWall(0, 3, 4, 3)
        s.addWall(0, 0, 0, 3)
        s.loadcases.Add("LC1", New loadcase(1, 1, 10, 0, 0))
        ' Accepts the suggested name in each "Neuer Lastfall" dialog as it opens.
        Using dialog As New Form_LoadCase With {.storey = s}, accept As New Timer With {.Interval = 50}
            AddHandler accept.Tick, Sub()
                                        ' ToArray copies OpenForms first, since clicking OK closes
                                        ' the form and changes the collection being enumerated.
                                        For Each named In System.Windows.Forms.Application.OpenForms.OfType(Of Form_LoadCaseNew).ToArray
                                            control(Of Button)(named, "Button_OK").PerformClick()
                                        Next
                                    End Sub
            dialog.Show()
            accept.Start()
            control(Of Button)(dialog, "Button1").PerformClick()
            control(Of Button)(dialog, "Button1").PerformClick()
            accept.Stop()
            control(Of Button)(dialog, "Button_OK").PerformClick()
        End Using
        ' Each suggestion must differ from the names already present: LC2 after LC1, then LC3.
        Assert.Equal({"LC1", "LC2", "LC3"}, s.loadcases.Keys.ToArray)
    End Sub

    <Fact>
    Public Sub DxfImportReadsNothingWithoutARecentFile()
        Using dialog As New Form_DXFImport
            dialog.Show()
            ' Index -1 leaves no recent file chosen, so Button2 has no file to read and the layer
            ' list stays empty.
            control(Of ComboBox)(dialog, "CBX_FileName").SelectedIndex = -1
            control(Of Button)(dialog, "Button2").PerformClick()
            Assert.Empty(control(Of CheckedListBox)(dialog, "CheckedListBox1").Items)
        End Using
    End Sub
End Class
