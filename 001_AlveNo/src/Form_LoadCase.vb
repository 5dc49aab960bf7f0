''' <summary>
''' Edits the load cases of one storey in a dialog: a combo box lists the cases, and chained
''' BindingSources route the selected case's forces, position and group into the other controls. bs1
''' holds the key/value pairs, bs2 follows the Value of bs1's current item, and three more sources
''' fill the dropdowns from that same case. New cases get a proposed name from findSuccessorString
''' and are added through a second dialog, and deletions go straight to bs1. storey.loadcases is
''' only rewritten from bs1's list in Button_OK_Click, and storey should be assigned before Load
''' runs, since Load reads its cases, bounding rectangle and center.
''' </summary>
Public Class Form_LoadCase
    'In diesem Dialog können Lastfälle erzeugt und bearbeitet werden.
    Private p_storey As New ShearWalls.Storey
    Public Property storey As ShearWalls.Storey
        Get
            Return p_storey
        End Get
        Set(value As ShearWalls.Storey)
            p_storey = value
        End Set
    End Property

    ''' <summary>
    ''' Index of the most recent real selection in ComboBox_Loadcases; -1 (no selection) is never
    ''' stored here.
    ''' </summary>
    Private _lastValidIndex As Long

    ''' <summary>
    ''' WithEvents lets the Handles clauses below attach to these sources; bs1 lists the key/value
    ''' pairs and bs2 exposes the current pair's Value.
    ''' </summary>
    Private WithEvents bs1 As New BindingSource
    Private WithEvents bs2 As New BindingSource

    Private WithEvents bs_loadCaseGroup As New BindingSource
    Private WithEvents bs_forceDefinition As New BindingSource
    Private WithEvents bs_loadPositionType As New BindingSource


    Private Sub Form_LoadCase_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        With Me.ComboBox_Loadcases
            ' No DataMember, so bs1 lists the whole collection of pairs and the combo box shows
            ' each Key.
            bs1.DataSource = storey.loadcases
            bs1.DataMember = Nothing
            bs1.AllowNew = True
            .DataSource = bs1
            .DisplayMember = "Key"
            ' Any error from setting ValueMember is swallowed, and the combo box still lists the
            ' cases by Key.
            Try
                .ValueMember = "Value"
            Catch ex As Exception

            End Try
        End With

        ' Geometry is shown read-only, rounded to four significant figures by the helper.
        Label_Lx.Text = ShearWalls.WMHelper.SetSigFigsString(storey.boundingRectangle.Lx, 4)
        Label_Ly.Text = ShearWalls.WMHelper.SetSigFigsString(storey.boundingRectangle.Ly, 4)
        Label_cx.Text = ShearWalls.WMHelper.SetSigFigsString(storey.center.x, 4)
        Label_cy.Text = ShearWalls.WMHelper.SetSigFigsString(storey.center.y, 4)

        ' Chaining bs2 to bs1 with DataMember "Value" makes bs2 follow bs1's current item, so
        ' picking another case in ComboBox_Loadcases re-points every binding below to that case.
        bs2.DataSource = bs1
        Try
            bs2.DataMember = "Value"
        Catch ex As Exception

        End Try
        bs2.RaiseListChangedEvents = True


        ' The dropdown entries come from description arrays on the selected load case itself, so
        ' they are refreshed whenever bs2 moves.
        bs_loadCaseGroup.DataSource = bs2
        bs_loadCaseGroup.DataMember = "loadCaseGroupDescriptionArray"
        bs_loadCaseGroup.RaiseListChangedEvents = True

        bs_loadPositionType.DataSource = bs2
        bs_loadPositionType.DataMember = "loadingPostionTypeDescriptionArray"


        bs_forceDefinition.DataSource = bs2
        bs_forceDefinition.DataMember = "forceDefinitionDescriptionArray"


        With Me.ComboBox_LoadGroup
            .DataSource = bs_loadCaseGroup
            ' The Text binding writes the chosen description string back to the load case,
            ' separately from the list that fills the dropdown.
            .DataBindings.Add("Text", bs2, "loadCaseGroupDescription")
        End With
        With Me.ComboBox_ForceDefinition
            .DataSource = bs_forceDefinition
            .DataBindings.Add("Text", bs2, "forceDefinitionDescription")
        End With
        Me.TextBox_Fx.DataBindings.Add("Text", bs2, "Fx")
        Me.TextBox_Fy.DataBindings.Add("Text", bs2, "Fy")
        Me.TextBox_Mz.DataBindings.Add("Text", bs2, "Mz")
        With Me.ComboBox_LoadPositionType
            .DataSource = bs_loadPositionType
            .DataBindings.Add("Text", bs2, "loadingPostionTypeDescription")
        End With
        ' The "F4" format shows four decimals, e.g. 2.5 appears as "2.5000"; FormattingEnabled
        ' also parses the typed text back into x.
        Me.TextBox_x.DataBindings.Add(New Binding("Text", bs2, "x", True) With {.FormattingEnabled = True, .FormatString = "F4"})
        Me.TextBox_y.DataBindings.Add(New Binding("Text", bs2, "y", True) With {.FormattingEnabled = True, .FormatString = "F4"})
        Me.TextBox_DeltaX.DataBindings.Add("Text", bs2, "relativeLoadEccentricityX")
        Me.TextBox_DeltaY.DataBindings.Add("Text", bs2, "relativeLoadEccentricityY")

    End Sub


    Private Sub ComboBox_LoadGroup_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ComboBox_LoadGroup.SelectedIndexChanged
        ' Commits the pending edit on the current case as soon as a group is picked, instead of
        ' when focus leaves the control.
        bs2.EndEdit()
    End Sub

    Private Sub bs2_ListChanged(sender As Object, e As System.ComponentModel.ListChangedEventArgs) Handles bs2.ListChanged

    End Sub

    Private Sub bs2_BindingComplete(sender As Object, e As System.Windows.Forms.BindingCompleteEventArgs) Handles bs2.BindingComplete

    End Sub

    Private Sub ComboBox_LoadPositionType_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ComboBox_LoadPositionType.SelectedIndexChanged
        Dim mybox As ComboBox = DirectCast(sender, ComboBox)
        ' Only index 0 needs explicit x/y coordinates; indexes 1 and 2 hide them, and any other
        ' index, including -1, leaves visibility unchanged.
        Select Case mybox.SelectedIndex
            Case Is = 0 'Lastfallbeschreibung
                With Me
                    .TextBox_x.Visible = True
                    .Label_x.Visible = True
                    .Label_xUnit.Visible = True
                    .TextBox_y.Visible = True
                    .Label_y.Visible = True
                    .Label_yUnit.Visible = True
                End With
            Case Is = 1 'Wandabstand
                With Me
                    .TextBox_x.Visible = False
                    .Label_x.Visible = False
                    .Label_xUnit.Visible = False
                    .TextBox_y.Visible = False
                    .Label_y.Visible = False
                    .Label_yUnit.Visible = False
                End With
            Case Is = 2 'Geschoß mittig
                With Me
                    .TextBox_x.Visible = False
                    .Label_x.Visible = False
                    .Label_xUnit.Visible = False
                    .TextBox_y.Visible = False
                    .Label_y.Visible = False
                    .Label_yUnit.Visible = False
                End With
        End Select
    End Sub


    Private Sub ComboBox_ForceDefinition_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ComboBox_ForceDefinition.SelectedIndexChanged
        Dim mybox As ComboBox = DirectCast(sender, ComboBox)
        ' Index 0 labels the inputs as forces in kN with the moment shown; 1 and 2 relabel them as
        ' distributed loads q per metre or per square metre and hide the Mz label.
        Select Case mybox.SelectedIndex
            Case Is = 0 'in kN/kNm
                With Me
                    .Label_Fx.Text = "F x"
                    .Label_FxUnit.Text = "kN"
                    .Label_Fy.Text = "F y"
                    .Label_FyUnit.Text = "kN"
                    .Label_Mz.Visible = True
                End With
            Case Is = 1 'in kN/m
                With Me
                    .Label_Fx.Text = "q x"
                    .Label_FxUnit.Text = "kN/m"
                    .Label_Fy.Text = "q y"
                    .Label_FyUnit.Text = "kN/m"
                    .Label_Mz.Visible = False
                End With
            Case Is = 2 'in kN/m²
                With Me
                    .Label_Fx.Text = "q x"
                    .Label_FxUnit.Text = "kN/m²"
                    .Label_Fy.Text = "q y"
                    .Label_FyUnit.Text = "kN/m²"
                    .Label_Mz.Visible = False
                End With
        End Select
    End Sub
    ''' <summary>
    ''' Proposes the next load case name from the existing ones. Each name's trailing digit run plus
    ''' one (or 1 without digits) is compared, and the first name to reach the highest value lends
    ''' its prefix. Example: {"LC1", "Wind3"} gives 2 with "LC", then 4 with "Wind", so "Wind4";
    ''' with no names at all the result is "LC0".
    ''' </summary>
    Private Function findSuccessorString(names As String()) As String
        Dim digits As String = ""
        Dim successor As Long
        Dim maxSuccessor As Long = 0
        successor = 0
        Dim basisName As String = "LC"

        For Each s As String In names
            digits = ""
            Dim charPos As Long = Len(s) - 1
            ' Walks backwards from the last character and stops at the first character that is not
            ' a digit.
            While charPos >= 0
                Dim ch As Char = s.Substring(charPos, 1)
                If IsNumeric(s.Substring(charPos, 1)) Then
                    digits = ch & digits
                Else
                    Exit While
                End If
                charPos = charPos - 1
            End While

            If digits.Length > 0 Then
                successor = CLng(digits) + 1
            Else
                successor = 1
            End If
            If maxSuccessor < successor Then
                maxSuccessor = successor
                ' charPos now points at the last non-digit, so this keeps everything before the
                ' digit run.
                basisName = s.Substring(0, charPos + 1)
            End If
        Next
        Return basisName & maxSuccessor
    End Function
    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        Dim mydialog As New Form_LoadCaseNew
        ' The names in the list, including cases added since the dialog opened.
        mydialog.loadCaseKeys = bs1.List.Cast(Of KeyValuePair(Of String, ShearWalls.loadcase)).Select(Function(pair) pair.Key).ToArray
        mydialog.loadCaseName = findSuccessorString(mydialog.loadCaseKeys)
        Dim dlgres = mydialog.ShowDialog()
        Select Case dlgres
            Case Is = Windows.Forms.DialogResult.OK
                Dim newLoadcase As New ShearWalls.loadcase
                Dim newKeysValuePair As New KeyValuePair(Of String, ShearWalls.loadcase)(mydialog.loadCaseName, newLoadcase)

                ' Duplicates are checked against the names captured before the dialog opened.
                If mydialog.loadCaseKeys.Contains(mydialog.loadCaseName) = False Then
                    Try
                        If bs1.Count > 0 Then
                            bs1.MoveLast()
                        End If

                        bs1.Add(newKeysValuePair)
                        ' Runs from the end so RemoveAt does not shift entries still to be
                        ' visited. Every entry whose group is still Empty is dropped, the new pair
                        ' included if its group is Empty.
                        For idx = bs1.List.Count - 1 To 0 Step -1
                            Dim f = CType(bs1(idx), KeyValuePair(Of String, ShearWalls.loadcase))
                            If f.Value.loadCaseGroup = ShearWalls.loadcase.LoadCaseGroups.Empty Then
                                bs1.RemoveAt(idx)
                            End If
                        Next

                        ' IndexOf returns -1 if the new pair was removed above, which leaves the
                        ' combo box with no selection.
                        Me.ComboBox_Loadcases.SelectedIndex = bs1.IndexOf(newKeysValuePair)
                        updateControlsEnabled()
                    Catch ex As Exception
                        ' Any failure while adding is only shown to the user, and bs1 keeps
                        ' whatever changes were already made.
                        MsgBox(ex.ToString)
                    End Try
                Else
                    MsgBox(String.Format("Der Lastfall '{0}' konnte nicht hinzugefügt werden." & vbNewLine & "Der Name existiert bereits", mydialog.loadCaseName), MsgBoxStyle.Critical, "Lastfall nicht hinzugefügt")
                End If

            Case Is = Windows.Forms.DialogResult.Cancel
        End Select
        mydialog = Nothing
    End Sub

    Private Sub ComboBox_Loadcases_TextChanged(sender As System.Object, e As System.EventArgs) Handles ComboBox_Loadcases.TextChanged
        Dim myCombobox As ComboBox = DirectCast(sender, ComboBox)
        If myCombobox.SelectedIndex <> -1 Then
            _lastValidIndex = myCombobox.SelectedIndex
        End If
    End Sub
    Private Sub updateControlsEnabled()
        Try
            ' SelectedItem and value are late-bound. With no selection the call throws, the Catch
            ' swallows it, and the group boxes keep their current state.
            If CType(ComboBox_Loadcases.SelectedItem.value, ShearWalls.loadcase).loadCaseGroup = ShearWalls.loadcase.LoadCaseGroups.Empty Then
                ' A case whose group is Empty cannot be edited: every control in both group boxes
                ' is disabled until a group is chosen.
                For Each mygb As GroupBox In New GroupBox() {Me.GroupBox1, Me.GroupBox2}
                    For Each c As Object In mygb.Controls
                        c.enabled = False
                    Next
                Next
            Else
                For Each mygb As GroupBox In New GroupBox() {Me.GroupBox1, Me.GroupBox2}
                    For Each c As Object In mygb.Controls
                        c.enabled = True
                    Next
                Next
            End If
        Catch ex As Exception

        End Try
    End Sub
    Private Sub ComboBox_Loadcases_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ComboBox_Loadcases.SelectedIndexChanged
        Dim myCombobox As ComboBox = DirectCast(sender, ComboBox)
        If myCombobox.SelectedIndex <> -1 Then
            _lastValidIndex = myCombobox.SelectedIndex
        End If
        ' Runs on every selection change so the enabled state always matches the case now shown.
        updateControlsEnabled()
    End Sub

    Private Sub Button_OK_Click(sender As System.Object, e As System.EventArgs) Handles Button_OK.Click
        ' Clears first, so afterwards the storey holds exactly bs1's entries in list order, and
        ' cases removed in the dialog are dropped.
        storey.loadcases.Clear()
        For Each lc In bs1.List
            Dim keypair = CType(lc, KeyValuePair(Of String, ShearWalls.loadcase))
            storey.loadcases.Add(keypair.Key, keypair.Value)
        Next
    End Sub

    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        With Me.ComboBox_Loadcases
            ' Removes the selected case from bs1 only; the storey sees the removal once OK copies
            ' the list back.
            If .SelectedIndex <> -1 Then
                _lastValidIndex = .SelectedIndex
                bs1.RemoveAt(_lastValidIndex)
            End If
        End With
    End Sub
End Class
