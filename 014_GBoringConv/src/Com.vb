' Defines three AutoCAD commands. GBoringConv loads the Map ARX modules when needed and, only if
' Set_BaseMap reports R24.2, opens Dialog1 modeless. GBoringPublish uses the same check before
' calling Publish_GoogleEarth. GBTest writes diagnostics through Response.
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Runtime

Public Class Com

    <CommandMethod("GBoringConv")>
    Public Sub GBoringConv()

        '〈メニュー〉⇒〈AutoCADのコマンド処理〉⇒〈テストメニュー〉
        '                                      ⇒〈Mapのコマンド処理〉

        'ARXロード処理

        Dim objAppl As AcadApplication = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication

        Dim blnFlg1 As Boolean

        blnFlg1 = False
        Dim arxlist As Object
        Dim I As Integer

        arxlist = objAppl.ListArx()
        For I = LBound(arxlist) To UBound(arxlist)
            ' Names are lowercased so the match ignores case, and only acmapade.arx sets the flag.
            Select Case StrConv(arxlist(I), VbStrConv.LowerCase)
                Case "acmapade.arx"
                    blnFlg1 = True
                Case "acadmap.arx"
            End Select
        Next

        ' If acmapade.arx is already listed, neither module is loaded, while acadmap.arx on its
        ' own does not prevent loading.
        If Not blnFlg1 Then objAppl.LoadArx("acadmap.arx")
        If Not blnFlg1 Then objAppl.LoadArx("acmapade.arx")


        If Set_BaseMap.GetGboringreg(Set_BaseMap.enumRegMode.CurVer1) = "R24.2" Then

            Set_BaseMap.ShowModelessDialog(New Dialog1)

        Else
            MsgBox("この機能は AutoCAD Civil 3D 2023 / AutoCAD Map 3D 2023 専用です。", vbExclamation, "バージョンエラー")
        End If

    End Sub

    <CommandMethod("GBoringPublish")>
    Public Sub GBoringPublish()

        If Set_BaseMap.GetGboringreg(Set_BaseMap.enumRegMode.CurVer1) = "R24.2" Then
            Set_BaseMap.Publish_GoogleEarth()
        Else
            MsgBox("この機能は AutoCAD Civil 3D 2023 / AutoCAD Map 3D 2023 専用です。", vbExclamation, "バージョンエラー")
        End If

    End Sub

    <CommandMethod("GBTest")> _
    Public Sub gbtest()


        Set_BaseMap.SetCoordinate("JGD2K-02-7P")

        If Set_BaseMap.GetSettingsDrawing Is Nothing Then
            Response.Write("not Civil 3D")
        Else
            Response.Write("Civil 3D")
        End If


        Dim sv As String
        Dim ss() As String

        sv = "Software\Autodesk\AutoCAD\R24.2\ACAD-6100:411" '60:409 日本語 61:411

        ' Trimming a trailing backslash keeps the last split part from being empty.
        sv = sv.TrimEnd("\")
        Response.Write(sv)
        ss = sv.Split("\")
        ' The sample key splits into five parts (UBound 4), so "R24.2" and "ACAD-6100:411" are
        ' written, while a string with no backslash gives UBound 0 and takes the else branch.
        If UBound(ss) >= 1 Then

            Response.Write(ss(UBound(ss) - 1))
            Response.Write(ss(UBound(ss) - 0))
        Else
            Response.Write("製品不定")
        End If

    End Sub

End Class
