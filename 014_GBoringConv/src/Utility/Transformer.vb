' Converts one latitude and longitude pair into the coordinate system configured as the workspace
' code on a projection object and returns the planar X and Y. GetXYZOnWorkSpace checks
' HasWorkSpaceCSCode first. It then picks a source code from the caller's type constant, sets the
' destination to the workspace code and transforms the point. Each instance owns one projection
' whose source and destination codes are overwritten on every call.
Option Explicit On 

Namespace Utility
    Public Class Transformer
        Implements IDisposable

        '座標系区分定数
        Public Const CSTYPE_JPNGSI As Integer = 0
        Public Const CSTYPE_JGD2K As Integer = 1

        '座標系定数
        Public Const LL_JGD2K As String = "LL-JGD2K"
        Public Const LL_JGD2K_7P As String = "LL-JGD2K-7P"
        Public Const LL_JPNGSI As String = "LL-JPNGSI"
        Public Const LL_JPNGSI_7P As String = "LL-JPNGSI-7"
        Public Const LL_JPNGSI_GRID As String = "LL-JPNGSI-Grid"

        ''' <summary>
        ''' Its value matches the ending of LL_JPNGSI_GRID.
        ''' </summary>
        Public Const USE_PARAMATERFILE As String = "-Grid"

        Private proj As New CoordinateSystem.AutoCAD.Projection


        Public Sub Dispose() Implements IDisposable.Dispose
            ' Runs the finalizer logic directly, then GC.SuppressFinalize stops the collector from
            ' running it a second time.
            Me.Finalize()
            GC.SuppressFinalize(Me)
        End Sub

        '座標系が設定されているかどうかを取得するブール値
        Public ReadOnly Property HasWorkSpaceCSCode() As Boolean
            Get
                ' True only when the code is neither Nothing nor an empty string. The Nothing
                ' check comes first, so Equals is never called on Nothing.
                Return ((Not proj.WorkSpaceCSCode Is Nothing) AndAlso (Not proj.WorkSpaceCSCode.Equals("")))
            End Get
        End Property

        Public Function GetXYZOnWorkSpace( _
            ByVal srclat As Global.Utility.CMath.DmsValue, ByVal srclon As Global.Utility.CMath.DmsValue, _
            ByVal srcCoordinateType As Integer, _
            ByVal destXY As Global.Utility.CMath.Vector3D _
            ) As Boolean
            '座標系が設定されていなければエラー
            If (HasWorkSpaceCSCode) = False Then
                ' Shows a modal message box and returns False instead of throwing, so callers must
                ' check the return value.
                MsgBox("ワークスペースに座標系が設定されていません。" & vbCrLf & "座標系を設定してから実行してください。", MsgBoxStyle.Exclamation, "エラー")
                Return False
            End If

            '座標変換を配列で行う。
            Dim srcVec3d, destVec3d As Global.Utility.CMath.Vector3D
            Try
                ' Type 0 selects the grid-based source code, and every other value, not only
                ' CSTYPE_JGD2K, selects LL_JGD2K. Example: 0 gives LL-JPNGSI-Grid, while 1 or 7
                ' gives LL-JGD2K.
                If srcCoordinateType = CSTYPE_JPNGSI Then
                    proj.SrcCSCode = LL_JPNGSI_GRID
                Else
                    proj.SrcCSCode = LL_JGD2K
                End If
                proj.DestCSCode = proj.WorkSpaceCSCode
            Catch ex As CoordinateSystem.ProjectionException
                ' A ProjectionException raised while setting the codes propagates to the caller,
                ' so the method does not return False in that case.
                Throw ex
            End Try
            ' Longitude goes into X and latitude into Y, with Z fixed at 0.
            srcVec3d = New Global.Utility.CMath.Vector3D(srclon.Value, srclat.Value, 0)
            destVec3d = proj.TransformsPointToDest(srcVec3d)
            ' Only X and Y of destXY are assigned; its Z is not touched.
            destXY.X = destVec3d.X
            destXY.Y = destVec3d.Y
            Return True
        End Function

    End Class
End Namespace
