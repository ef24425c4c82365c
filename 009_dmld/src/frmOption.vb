' Edits a COptionDm through a dialog: SetData copies its 3D, attribute, unit, OD-flag and
' map-symbol settings into the controls, and GetData writes the controls back into an object.
' UpdateControlEnabled makes the Z-source and unit choices usable only while 3D is checked. The
' button just closes the form, so callers read results with GetData afterwards.
Imports System.Windows.Forms
Imports dmld.COptionDm
Public Class frmOption

    Private Sub btn設定_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn設定.Click
        Me.Close()
    End Sub

    Private Sub UpdateControlEnabled()
        Me.OptZokusei.Enabled = Me.Chk3D.Checked
        Me.OptZVal.Enabled = Me.Chk3D.Checked
        ' Unit buttons need both 3D and the attribute Z source; with 3D checked but OptZVal
        ' selected, all three are disabled.
        Me.optZokuseiMM.Enabled = Me.Chk3D.Checked And Me.OptZokusei.Checked
        Me.optZokuseiCM.Enabled = Me.Chk3D.Checked And Me.OptZokusei.Checked
        Me.optZokuseiM.Enabled = Me.Chk3D.Checked And Me.OptZokusei.Checked

    End Sub


    ''' <summary>
    ''' One handler serves all three controls because each can change which unit buttons are
    ''' enabled.
    ''' </summary>
    Private Sub Chk3D_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Chk3D.CheckedChanged, OptZVal.CheckedChanged, OptZokusei.CheckedChanged
        UpdateControlEnabled()
    End Sub

    Public Sub SetData(ByVal DmOpt As COptionDm)
        With DmOpt
            Me.OptZokusei.Enabled = True
            Me.OptZVal.Enabled = True
            Me.optZokuseiMM.Enabled = True
            Me.optZokuseiCM.Enabled = True
            Me.optZokuseiM.Enabled = True
            Me.Chk3D.Checked = .Draw3D
            Me.OptZokusei.Checked = .AttributesEnabled
            Me.OptZVal.Checked = Not .AttributesEnabled
            ' A unit value outside these three cases selects no button; the same holds for MapSym
            ' below.
            Select Case .ZokuseiUnit
                Case eZokuseiUnit.Millimeter : Me.optZokuseiMM.Checked = True
                Case eZokuseiUnit.Centimeter : Me.optZokuseiCM.Checked = True
                Case eZokuseiUnit.Meter : Me.optZokuseiM.Checked = True
            End Select
            Me.UpdateControlEnabled()

            If .ShowOdFlag Then Me.optODon.Checked = True : Me.optODoff.Checked = False _
              Else Me.optODon.Checked = False : Me.optODoff.Checked = True
            Select Case .MapSym
                Case eMapSymbole.NoSymbol : Me.opt未挿入.Checked = True
                Case eMapSymbole.Circle : Me.opt円.Checked = True
                Case eMapSymbole.Point : Me.opt点.Checked = True
                Case eMapSymbole.Number : Me.opt分類番号.Checked = True
            End Select
        End With
    End Sub

    Public Sub GetData(ByRef DmOpt As COptionDm)

        ' With 3D unchecked, AttributesEnabled is forced False whatever the attribute button
        ' shows.
        If Me.Chk3D.Checked Then
            DmOpt.Draw3D = True
            If Me.OptZokusei.Checked = True Then
                DmOpt.AttributesEnabled = True
            Else
                DmOpt.AttributesEnabled = False
            End If
        Else
            DmOpt.AttributesEnabled = False
            DmOpt.Draw3D = False
        End If

        If Me.optODon.Checked Then DmOpt.ShowOdFlag = True Else DmOpt.ShowOdFlag = False

        ' Priority is Meter, then Centimeter, else Millimeter, so no checked unit button also
        ' yields Millimeter.
        If Me.optZokuseiM.Checked Then DmOpt.ZokuseiUnit = eZokuseiUnit.Meter : GoTo chk
        If Me.optZokuseiCM.Checked Then DmOpt.ZokuseiUnit = eZokuseiUnit.Centimeter : GoTo chk
        DmOpt.ZokuseiUnit = eZokuseiUnit.Millimeter
chk:
        ' The first checked symbol wins; with none checked, MapSym keeps its previous value.
        If Me.opt未挿入.Checked Then DmOpt.MapSym = eMapSymbole.NoSymbol : Exit Sub
        If Me.opt円.Checked Then DmOpt.MapSym = eMapSymbole.Circle : Exit Sub
        If Me.opt点.Checked Then DmOpt.MapSym = eMapSymbole.Point : Exit Sub
        If Me.opt分類番号.Checked Then DmOpt.MapSym = eMapSymbole.Number
    End Sub

End Class
