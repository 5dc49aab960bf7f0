' Provides a form that reads a DXF drawing, lets the user choose which of its layers become shear
' walls of a storey, calculates that storey and shows its drawing. A file is picked through an
' open dialog and a recent-files list, read with the DXF importer, and its layer names fill a
' checked list. Each change of layer selection rebuilds the storey's walls from the importer,
' recalculates and redraws. The storey object is shared with the load case and wall dialogs. The
' recent-files list is only created in the Load handler, so handlers that use it need the form to
' be loaded.
Imports AlveNo.ShearWalls
Imports AlveNo.CMRmedia
Public Class Form_DXFImport
    Dim myStorey As New ShearWalls.Storey
    Dim dxfImporter As New WM_DXF_IO
    Public WithEvents mruList As MRUMenu
    Public app As ShearWalls.application

    ''' <summary>
    ''' Pairs a wall type with the caption shown for it; ToString returns the caption so the combo
    ''' box displays the text while keeping the enum value on the item.
    ''' </summary>
    Private Class UIWallType
        Public type As ShearWalls.Wall.WALLTYPE
        Public caption As String

        Public Sub New(Type As ShearWalls.Wall.WALLTYPE, caption As String)
            Me.type = Type
            Me.caption = caption
        End Sub

        Public Overrides Function ToString() As String
            Return caption
        End Function
    End Class

    ''' <summary>
    ''' A new array is built on each read, so the items added to the combo box are fresh objects.
    ''' </summary>
    Private ReadOnly Property UIWallTypeList As UIWallType()
        Get
            Return {New UIWallType(ShearWalls.Wall.WALLTYPE.lightFrame, "Riegelbau"),
                New UIWallType(ShearWalls.Wall.WALLTYPE.CLT, "Brettperrholz")}
        End Get
    End Property

    Public Sub New()

        ' Dieser Aufruf ist für Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

        With Me.ComboBox1
            'Zeilen einfügen:
            For Each x In UIWallTypeList
                .Items.Add(x)
            Next
            ' Selecting the first entry raises the combo box's change event, so the storey's wall
            ' type is already set to the first type during construction.
            .SelectedIndex = 0
        End With
    End Sub

    ''' <summary>
    ''' Dialogs receive this same object; assigning here replaces the storey the form draws and
    ''' calculates.
    ''' </summary>
    Property storey As Storey
        Get
            Return myStorey
        End Get
        Set
            myStorey = Value
        End Set
    End Property

    '-------------------------demo >
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Demo geometry: a new storey with four CLT walls and two wind point-load cases of 100,
        ' one in Fx and one in Fy, then calculated.
        myStorey = New Storey

        myStorey.walls.Clear()
        myStorey.addWall(0, 0, 5, 0, Wall.WALLTYPE.CLT)
        myStorey.addWall(0, 3, 5, 5, Wall.WALLTYPE.CLT)
        myStorey.addWall(5, 5, 5, 0, Wall.WALLTYPE.CLT)
        myStorey.addWall(2, 2, 5, 2, Wall.WALLTYPE.CLT)

        Dim LC As New ShearWalls.loadcase
        LC.Fx = 100
        LC.forceDefinition = ShearWalls.loadcase.forceDefinitions.pointLoad
        LC.loadCaseGroup = ShearWalls.loadcase.LoadCaseGroups.Wind
        myStorey.loadcases.Add("LC1", LC)

        Dim LC2 As New ShearWalls.loadcase
        LC2.Fy = 100
        LC2.forceDefinition = ShearWalls.loadcase.forceDefinitions.pointLoad
        LC2.loadCaseGroup = ShearWalls.loadcase.LoadCaseGroups.Wind
        myStorey.loadcases.Add("LC2", LC2)

        myStorey.calculate()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        'Einlesen 
        Try
            ' Without a selected recent file there is nothing to read.
            If CBX_FileName.SelectedItem Is Nothing Then Exit Sub
            ' Reading fills the importer's layer names, per-layer walls and drawing extent; the
            ' extent is shown in drawing units.
            With dxfImporter
                .filename = CBX_FileName.SelectedItem.FilePath
                .readLayersFromFile()
                MsgBox("Zeichnungsgröße der Linien:" & Environment.NewLine & String.Format("Breite/Höhe = {0:F2}/{1:F2} Zeichnungseinheiten", .dxfWidth, .dxfHeight), vbOKCancel, "Datei eingelesen")
            End With

            With Me.CheckedListBox1
                .Items.Clear()
                .Items.AddRange(dxfImporter.layerNames.ToArray)
            End With

            ' Walls from a previous file are dropped so they do not mix with layers of the newly
            ' read file.
            myStorey.walls.Clear()

        Catch ex As System.IO.FileNotFoundException
            MsgBox("File not found")
        End Try
    End Sub

    Private Sub CheckedListBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CheckedListBox1.SelectedIndexChanged
        '-- get wall(s) from layer-data und add them to the storey
        myStorey.walls.Clear()
        ' The walls are rebuilt from all checked layers on every change, and clearing first keeps
        ' a layer from being added twice; the importer's walls are looked up by layer name.
        For Each item In CheckedListBox1.CheckedItems
            myStorey.addWallRange(dxfImporter.walls(CStr(item)))
        Next

        With myStorey
            .GeometrySource = dxfImporter.filename
            For Each w In .walls
                w.type = Me.ComboBox1.SelectedIndex
            Next

            ' A kinematic structure is reported but not rethrown, so the drawing below is still
            ' refreshed.
            Try
                .calculate()
            Catch ex As ShearWalls.Storey.KinematicStructure
                MsgBox(ex.Message, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Fehler bei der Berechnung")
            End Try
        End With

        Call Me.draw()
    End Sub

    Private Sub getTransformations(gr As Drawing.Graphics, ByRef scale_x As Double, ByRef scale_y As Double, ByRef cx As Double, ByRef cy As Double)
        'determine translation and scaling from geometry source (in project units)
        'to output (mm) and clipbox (default: image, px)

        Dim geoSRC As ShearWalls.Rectangle = myStorey.boundingRectangle
        Dim geoDST As New ShearWalls.Rectangle

        Dim r = gr.VisibleClipBounds
        ' The destination box is the visible area shrunk by 5% on each side, e.g. a width of 200
        ' gives x1 = 10 and x2 = 190.
        geoDST.x1 = r.Left + r.Width * 0.05
        geoDST.x2 = r.Right - r.Width * 0.05
        geoDST.y1 = r.Top + r.Height * 0.05
        geoDST.y2 = r.Bottom - r.Height * 0.05

        'center of geo
        Dim cxg_f As Single = (geoSRC.x1 + geoSRC.x2) / 2
        Dim cyg_f As Single = (geoSRC.y1 + geoSRC.y2) / 2

        'scaling to page
        If geoSRC.Lx = 0 Then scale_x = 1 Else scale_x = geoDST.Lx / geoSRC.Lx
        If geoSRC.Ly = 0 Then scale_y = 1 Else scale_y = geoDST.Ly / geoSRC.Ly

        ' Taking the smaller factor for both axes keeps the aspect ratio: source 10 by 5 into 180
        ' by 180 gives 18 and 36, so both become 18.
        scale_x = Math.Min(scale_x, scale_y)
        scale_y = scale_x
        'translate to center of page
        cx = geoDST.x1
        cy = geoDST.y2 - geoDST.y1
    End Sub

    Sub draw()
        With PictureBox1
            ' Pixels to millimetres at 96 dpi: 480 px / 96 = 5 in, times 2.54 = 12.7 cm, times 10
            ' = 127 mm.
            Dim wi = .Width / 96 * 2.54 * 10
            Dim he = .Height / 96 * 2.54 * 10
            ' The drawing is rendered to a file whose name is returned; the picture box loads it
            ' from that path and Zoom fits it while keeping its proportions.
            Dim FN = myStorey.drawStructure(WMDraw.Contexts.Single, wi, he, -1, -1, -1, -1, Nothing, False, False)
            .SizeMode = PictureBoxSizeMode.Zoom
            .ImageLocation = CStr(FN)
            .Refresh()
        End With

    End Sub


    Private Sub BTN_OpenFile_Click(sender As Object, e As EventArgs) Handles BTN_OpenFile.Click
        With Me.OpenFileDialog1
            .AddExtension = True
            .Filter = "DXF Files (Ascii oder Binär)|*.dxf"
            .CheckFileExists = True
            .CheckPathExists = True
            .ReadOnlyChecked = True
            ' If no usable path is selected, the dialog falls back to the application's base
            ' directory and an empty file name.
            Try 'dir
                .InitialDirectory = System.IO.Path.GetDirectoryName(CBX_FileName.SelectedValue)
            Catch ex As Exception
                .InitialDirectory = AppDomain.CurrentDomain.BaseDirectory
            End Try

            Try
                .FileName = IO.Path.GetFileName(CBX_FileName.SelectedValue)
            Catch ex As Exception
                .FileName = ""
            End Try

            Dim ret = .ShowDialog()

            ' The chosen file only goes into the recent-files list; it is read later by the read
            ' button.
            If ret = Windows.Forms.DialogResult.OK Then
                mruList.AddItem(.FileName)
            End If
        End With
    End Sub

    Private Sub TBX_FileName_DoubleClick(sender As Object, e As EventArgs)
        If sender.tag IsNot Nothing Then MsgBox(sender.tag) Else MsgBox("nothing")
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        With myStorey
            Try
                .calculate()
                ' Three load cases are placed at the storey's center, each with 100 in a different
                ' one of the three force slots, and then all load cases are calculated.
                .loadcases.Add("LF1", New ShearWalls.loadcase(.center.x, .center.y, 100, 0, 0))
                .loadcases.Add("LF2", New ShearWalls.loadcase(.center.x, .center.y, 0, 100, 0))
                .loadcases.Add("LF3", New ShearWalls.loadcase(.center.x, .center.y, 0, 0, 100))

                .calculateLoadCases()
            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try

            ' The report runs even when the calculation failed.
            Call .report("")
        End With
    End Sub

    Private Sub SplitContainer1_Panel2_Paint(sender As Object, e As PaintEventArgs) Handles SplitContainer1.Panel2.Paint
        ' The storey is re-rendered on every paint of the right panel.
        Call draw()
    End Sub

    Private Sub SplitContainer1_Panel1_Paint(sender As Object, e As PaintEventArgs) Handles SplitContainer1.Panel1.Paint
    End Sub
    '-------------------------demo >
    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        Dim dialog As New Form_LoadCase
        dialog.storey = Me.storey
        Dim ret = dialog.ShowDialog
        ' The dialog's storey is taken over only when it is confirmed with OK.
        If ret = Windows.Forms.DialogResult.OK Then storey = dialog.storey
    End Sub

    Private Sub Form_DXFImport_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        ' Closing runs before Closed, so this value is stored before the settings are saved in the
        ' Closed handler.
        My.Settings.FileName = CBX_FileName.SelectedValue 'actual opend dxf file
        Call mruList.Save()
    End Sub

    Private Sub Form_DXFImport_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        My.Settings.Save()
    End Sub

    Private Sub BTN_Units_Click(sender As Object, e As EventArgs) Handles BTN_Units.Click
        With New Form_DXFUnits
            ' The units dialog is given the extent from the last file read; its result is only
            ' acknowledged.
            .dxfWidth = dxfImporter.dxfWidth
            .dxfHeight = dxfImporter.dxfHeight
            Dim ret = .ShowDialog()
            If ret = DialogResult.OK Then
                MsgBox("OK")
            End If
        End With
    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox1.SelectedIndexChanged
        ' The selected item is a UIWallType, read late-bound; its type is applied to all walls of
        ' the current storey.
        Dim t = CType(TryCast(sender, ComboBox).SelectedItem.type, ShearWalls.Wall.WALLTYPE)
        storey.WallsType = t
    End Sub

    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        Dim dialog As New Form_Walls
        dialog.storey = Me.storey
        Dim ret = dialog.ShowDialog
        If ret = DialogResult.OK Then storey = dialog.storey
    End Sub

    Private Sub Form_DXFImport_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'LAst opend file
        mruList = New MRUMenu(Me.CBX_FileName, Me)
        With mruList
            .MaxItems = 7
            .Item("Clear Recent Items") = False
            .Load()
        End With
        ' Setting the index fails when the list is empty; the error is ignored so the form still
        ' opens.
        Try
            CBX_FileName.SelectedIndex = 0
        Catch ex As Exception
        End Try
    End Sub

    Private Sub mruList_mruItemClick(mruPath As String) Handles mruList.mruItemClick
        ' A click on a recent entry only shows its path.
        MsgBox(mruPath)
    End Sub

End Class
