' Runs a three-step base-map wizard in AutoCAD: assign a coordinate system, pick the target range
' in Google Earth, then import the map. StepNo holds the current step, and each button click
' branches on it, so one button does different things at different steps; SetForm then relabels
' the dialog for the new step. Manual coordinate setup and the import each run an AutoCAD command
' through a fresh BoringBaseMapDbWatcher, and the step is finished only when that watcher raises
' CommandEnded. The pb array and the PB1–PB3 icons record which steps are active or done.
Imports GBoringConv.CAD

Imports Acmgd = Autodesk.AutoCAD.ApplicationServices.Application
Imports OSGeo.FDO.Geometry
Imports OSGeo.FDO.Expression
Imports OSGeo.Fdo.Commands.DataStore
Imports OSGeo.FDO.ClientServices
Imports OSGeo.FDO.Connections.Capabilities



Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Colors

Imports System.CodeDom
Imports Microsoft.CSharp
Imports CoordinateSystemA

Imports System.Xml.Serialization


Imports GBoringConv.LayerDefinition
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AECC.Interop.UiLand

Partial Public Class WizardForm


    '処理のステップ
    Dim StepNo As Integer = 0
    ''' <summary>
    ''' Shared, so it must be set before the automatic setup button or the step-2 Google Earth
    ''' button is used; both pass it on to Set_BaseMap.
    ''' </summary>
    Public Shared FolderPath As String

    ''' フォーム
    Public Shared Dialog1Form As System.Windows.Forms.Form

#Region "変数"
    ''' <summary>
    ''' Code of the coordinate system assigned last; an empty string means none is assigned, and the
    ''' completion message is chosen on that basis.
    ''' </summary>
    Dim sWorkCode As String = ""
#End Region

#Region "DocumentHandler"
    ''' <summary>
    ''' Declared WithEvents so that the CommandEnded handler is attached to each new watcher
    ''' assigned here; each command creates one, and the handler disposes of it and clears it.
    ''' </summary>
    Friend WithEvents dbWatcher As CAD.AutoCAD.BoringBaseMapDbWatcher
    Private bSetManualCoordinate As Boolean = False
#End Region

    ''' <summary>
    ''' One entry per step icon (PB1–PB3): 0 not reached, 1 shown as active, 2 checked as done; it
    ''' starts as {1, 0, 0} because step one is active when the form opens.
    ''' </summary>
    Dim pb() As Integer = {1, 0, 0}


    Private Sub WizardForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

    End Sub


    Private Sub WizardForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'フォームのレイアウト
        '座標系の設定
        '対象範囲の設定
        '基盤地図情報の読込
        '終了
        SetForm()

    End Sub

    ''' <summary>
    ''' smsg is used only for step 1. That case changes only the title and message, so the button
    ''' labels set for step 0 stay in place.
    ''' </summary>
    Private Sub SetForm(Optional ByVal smsg As String = "")
        Select Case (StepNo)
            Case 0
                ' ChrW(&H3000) is the full-width space that separates the two parts of the title.
                Text = "ベースマップ設定" & ChrW(&H3000) & "座標系の設定"
                MsgLabel.Text = "ベースマップの座標系を設定します。" & vbCrLf & vbCrLf & _
                                "領域情報から自動設定したい場合は［自動設定］を" & vbCrLf & _
                                "手動で設定したい場合は［手動設定］を選択して下さい。"
                Btn_1.Visible = True
                Btn_1.Text = "自動設定"
                Btn_2.Text = "手動設定"
                Btn_3.Text = "終了"
                Btn_4.Text = "次へ >>"
                PB1.Image = My.Resources.active

            Case 1
                Text = "座標系の設定"
                MsgLabel.Text = "ベースマップの座標系を設定します。" & vbCrLf & vbCrLf & smsg

            Case 2
                Btn_4.Visible = False
                Text = "ベースマップ設定" & ChrW(&H3000) & "対象範囲の設定"
                MsgLabel.Text = "ベースマップの対象範囲をGoogle Earth上で設定します。" & vbCrLf & vbCrLf & _
                                "［設定］ボタンを押してください。Google Earthが起動し、対象範囲へと" & vbCrLf & _
                                "移動します。"
                Btn_1.Visible = False
                Btn_2.Text = "設定"
                Btn_3.Text = "終了"
                Btn_4.Text = "次へ >>"
                PB2.Image = My.Resources.active
                pb(1) = 1
            Case 3
                Text = "ベースマップ設定" & ChrW(&H3000) & "マップの読込み"
                Dim sBaseMsg As String = "Google Earth上から対象範囲のベースマップを読み込みます。" & vbCrLf & _
                                "［読込み］ボタンを押してしばらくお待ちください。"
                ' The import works only under Civil 3D, so elsewhere a note is added and the read
                ' button is disabled.
                If Set_BaseMap.IsCivil3D = False Then
                    sBaseMsg += vbCrLf + " （※この機能はAutoCAD Map 3Dでは使用できません。）"
                End If
                MsgLabel.Text = sBaseMsg
                Btn_2.Visible = False
                Btn_3.Text = "読込み"
                Btn_4.Text = "終了"
                If Set_BaseMap.IsCivil3D = True Then
                    Btn_3.Enabled = True
                Else
                    Btn_3.Enabled = False
                End If
                PB3.Image = My.Resources.active
                pb(2) = 1
            Case Else

        End Select


    End Sub

    ''' <summary>
    ''' Locks the active document while its drawing settings change; the lock is released in
    ''' Finally, including on the early return when no settings object can be obtained.
    ''' </summary>
    Private Sub SetUnitMeters()
        Dim lock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = Nothing
        Try
            lock = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.LockDocument()

            Dim settings As AeccSettingsDrawing = Nothing
            settings = Set_BaseMap.GetSettingsDrawing()
            If settings Is Nothing Then
                Response.Write("AeccSettingsDrawingの取得に失敗")
                Return
            End If
            Set_BaseMap.SetUnitMeters(settings)

        Finally
            If lock IsNot Nothing Then
                lock.Dispose()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Automatic setup reads the coordinate code and name through GetCoordinateFromXML using
    ''' FolderPath. The locals shadow the field, and the code is copied to the field only on
    ''' success.
    ''' </summary>
    Private Sub Btn_1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Btn_1.Click
        Select Case StepNo

            Case 0, 1

                Dim sWorkCode As String = ""
                Dim sWorkCrdName As String = ""

                If Set_BaseMap.GetCoordinateFromXML(FolderPath, sWorkCode, sWorkCrdName) Then


                    Me.sWorkCode = sWorkCode

                    Set_BaseMap.SetCoordinate(Me.sWorkCode)

                    ' Both sides are upper-cased, so this is a case-insensitive match; the switch
                    ' to meters is skipped only for this one product key.
                    If HostApplicationServices.Current.MachineRegistryProductRootKey.ToUpper() <> "SOFTWARE\AUTODESK\AUTOCAD\R24.0\ACAD-6102:411".ToUpper() Then
                        SetUnitMeters()
                    End If


                    ' Both outcomes disable the button and move to step 1, so the user can then
                    ' choose manual setup or go on.
                    Btn_1.Enabled = False
                    StepNo = 1
                    PB1.Image = My.Resources.check
                    pb(0) = 2

                    Dim smsg = "以下の座標系をグローバル座標系に割り当てました。" & vbCrLf & vbCrLf & _
                                sWorkCode & vbCrLf & _
                                sWorkCrdName

                    SetForm(smsg)

                Else
                    Btn_1.Enabled = False
                    StepNo = 1
                    Dim smsg = "領域情報がありません。［手動設定］してください。"
                    SetForm(smsg)

                End If

        End Select
    End Sub

    ''' <summary>
    ''' At steps 0 and 1 this only queues the coordinate-system command; the result is handled later
    ''' in dbWatcher_CommandEnded.
    ''' </summary>
    Private Sub Btn_2_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_2.Click
        Select Case (StepNo)
            Case 0, 1
                Call DBW_SetCrdSys()

                If HostApplicationServices.Current.MachineRegistryProductRootKey.ToUpper() <> "SOFTWARE\AUTODESK\AUTOCAD\R24.0\ACAD-6102:411".ToUpper() Then
                    'コマンド成功後に[m/s]へ変更する。
                    SetUnitMeters()
                    Return
                End If


            ' Opens Google Earth for the folder and marks step two done at once.
            Case 2
                Set_BaseMap.Disp_GoogleEarth(FolderPath)

                PB2.Image = My.Resources.check
                pb(1) = 2
                Btn_2.Enabled = False
        End Select
    End Sub

    ''' <summary>
    ''' The third button closes the wizard at steps 0–2. At step 3 it starts the import and disables
    ''' itself so that the command cannot be queued twice.
    ''' </summary>
    Private Sub Btn_3_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_3.Click
        Select Case (StepNo)
            Case 0
                Me.Close()

            Case 1
                Me.Close()

            Case 2
                Me.Close()
            Case 3
                Call DBW_ImportGeData()
                MsgLabel.Text += vbCrLf + vbCrLf + "ベースマップを読み込んでいます．．．"
                Btn_3.Enabled = False

        End Select
    End Sub


    'start 2008.08.26 一部変更
    Private Sub Btn_4_Click1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_4.Click
        ' When the user moves on, a step icon that is still only active (pb = 1) is cleared, while
        ' a checked one (pb = 2) stays. For example, skipping coordinate setup leaves pb(0) = 1,
        ' so PB1 goes blank.
        Select Case (StepNo)
            Case 0, 1
                StepNo = 2
                If pb(0) = 1 Then
                    PB1.Image = Nothing
                End If
                SetForm()


            Case 2
                StepNo = 3
                If pb(1) = 1 Then
                    PB2.Image = Nothing
                End If
                SetForm()
            Case 3
                Me.Close()
        End Select
    End Sub
    'end 2008.08.26 一部変更

#Region "コマンド DocumentHandler"

    ''' <summary>
    ''' The trailing space ends the command name the way Enter does at the AutoCAD command line.
    ''' </summary>
    Private Sub DBW_ImportGeData()
        dbWatcher = New GBoringConv.CAD.AutoCAD.BoringBaseMapDbWatcher(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument)
        dbWatcher.SendStringToExecute("_ImportGEData ", False, True, False)
    End Sub

    Private Sub DBW_SetCrdSys()
        dbWatcher = New GBoringConv.CAD.AutoCAD.BoringBaseMapDbWatcher(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument)
        dbWatcher.SendStringToExecute("_ADESETCRDSYS ", False, True, False)

    End Sub

    ''' <summary>
    ''' Commands are matched by substring, so both "_IMPORTGEDATA" and "IMPORTGEDATA" count. Each
    ''' branch disposes of the watcher before updating the dialog.
    ''' </summary>
    Private Sub dbWatcher_CommandEnded(ByVal sender As Object, ByVal e As CAD.AutoCAD.TelnenixCommandEventArgs) Handles dbWatcher.CommandEnded
        If e.Command.Contains("IMPORTGEDATA") Then
            dbWatcher.Dispose()
            dbWatcher = Nothing
            PB3.Image = My.Resources.check
            pb(2) = 2
            MsgLabel.Text = "Google Earth上から対象範囲のベースマップを読み込みます。" + vbCrLf + vbCrLf + _
                           "読み込みが終了しました。［終了］でダイアログを閉じてください。"
        ElseIf e.Command.Contains("ADESETCRDSYS") Then
            dbWatcher.Dispose()
            dbWatcher = Nothing

            Dim sCoordinateDescription As String = ""
            ' Any failure here is swallowed. sCoordinateDescription then stays empty, and
            ' sWorkCode keeps its earlier value if GetCoordinate itself threw.
            Try

                Dim sSystemCode As String = Set_BaseMap.GetCoordinate()
                sWorkCode = sSystemCode


                sCoordinateDescription = Set_BaseMap.GetCoordinateDescription(sSystemCode)
            Catch ex As System.Exception
            End Try

            StepNo = 1
            PB1.Image = My.Resources.check
            pb(0) = 2

            Dim smsg As String

            ' An empty code means no global coordinate system was assigned, so the other message
            ' is shown.
            If sWorkCode = "" Then
                smsg = "グローバル座標系は割り当てられていません。"
            Else
                smsg = "以下の座標系をグローバル座標系に割り当てました。" & vbCrLf & vbCrLf & _
                sWorkCode & vbCrLf & _
                sCoordinateDescription
            End If

            SetForm(smsg)
            bSetManualCoordinate = False
        End If

    End Sub

#End Region
End Class
