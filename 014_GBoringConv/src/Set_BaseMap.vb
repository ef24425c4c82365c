''' <summary>
''' Helpers shared by the commands, the converter dialog, the base-map wizard and the context menu:
''' the AutoCAD version from the registry, dialogs, the Map coordinate system, Google Earth, the
''' Civil 3D drawing settings, the support folder and the delivered files.
''' </summary>
Public Class Set_BaseMap

    ''' <summary>Which value of RegistryTool GetGboringreg returns.</summary>
    Public Enum enumRegMode
        CurVer1
        ProductName
    End Enum

    ''' <summary>AutoCAD's registry values (CurVer1 is the release key, e.g. "R24.2"); "" when unreadable.</summary>
    Public Shared Function GetGboringreg(ByVal mode As enumRegMode) As String
        If Not Utility.RegistryTool.GetACADreg() Then Return ""
        Select Case mode
            Case enumRegMode.CurVer1
                Return Utility.RegistryTool.ACADregCurVer1
            Case Else
                Return Utility.RegistryTool.ACADregProductName
        End Select
    End Function

    Public Shared Sub ShowModelessDialog(ByVal frm As Form)
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(frm)
    End Sub

    Public Shared Function ShowModalDialog(ByVal frm As Form) As DialogResult
        Return Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(frm)
    End Function

    ''' <summary>Brings the open form with this caption (if any is still open) to the front.</summary>
    Public Shared Sub SetActiveForm(ByVal caption As String)
        For Each f As Form In System.Windows.Forms.Application.OpenForms
            If f.Text = caption AndAlso f.Visible Then
                f.Activate()
                Exit For
            End If
        Next
    End Sub

    ''' <summary>Publishes the drawing to Google Earth (the host's command).</summary>
    Public Shared Sub Publish_GoogleEarth()
        Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.SendStringToExecute("_PublishToGoogleEarth ", True, False, False)
    End Sub

#Region "座標系"
    ''' <summary>Assigns the coordinate system code to the drawing's Map workspace.</summary>
    Public Shared Sub SetCoordinate(ByVal code As String)
        Autodesk.Gis.Map.HostMapApplicationServices.Application.ActiveProject.Projection = code
    End Sub

    ''' <summary>The Map workspace's coordinate system code ("" when none).</summary>
    Public Shared Function GetCoordinate() As String
        Dim code As String = Autodesk.Gis.Map.HostMapApplicationServices.Application.ActiveProject.Projection
        If code Is Nothing Then Return ""
        Return code
    End Function

    Private Shared ReadOnly Roman() As String = {"I", "II", "III", "IV", "V", "VI", "VII", "VIII", "IX", "X", "XI", "XII", "XIII", "XIV", "XV", "XVI", "XVII", "XVIII", "XIX"}

    ''' <summary>
    ''' The description of a code of the Japanese systems, e.g. "JGD2K-02-7P" gives
    ''' "日本測地系2000 平面直角座標系 第II系"; "" for another code.
    ''' </summary>
    Public Shared Function GetCoordinateDescription(ByVal code As String) As String
        Dim m As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(If(code, "").ToUpper(), "^(LL-)?(JGD2K|JGD2000|JGD2011|JGD|JPNGSI|TOKYO)(-?(\d{1,2}))?(-[A-Z0-9]+)*$")
        If Not m.Success Then Return ""
        Dim datum As String
        Select Case m.Groups(2).Value
            Case "JGD2011"
                datum = "日本測地系2011"
            Case "JPNGSI", "TOKYO"
                datum = "旧日本測地系"
            Case Else
                datum = "日本測地系2000"
        End Select
        If m.Groups(1).Success Then Return datum & " 緯度経度"
        If Not m.Groups(4).Success Then Return ""
        Dim zone As Integer = CInt(m.Groups(4).Value)
        If zone < 1 Or zone > 19 Then Return ""
        Return datum & " 平面直角座標系 第" & Roman(zone - 1) & "系"
    End Function

    ''' <summary>
    ''' The area of the delivery (境界座標情報 of INDEX_D.XML: 西側/東側境界座標経度 "dddmmss",
    ''' 北側/南側境界座標緯度 "ddmmss", JGD2000) as degrees; False when the file or an edge is missing.
    ''' </summary>
    Private Shared Function GetArea(ByVal folder As String, ByRef west As Double, ByRef east As Double, ByRef north As Double, ByRef south As Double) As Boolean
        Try
            Dim files() As String = folder.Split(","c)
            For Each f As String In files
                Dim fName As String = JoinFilePath(f, Dialog1.XmlIndexFile)
                If Not File.Exists(fName) Then Continue For
                Dim doc As New XmlDocument
                doc.XmlResolver = Nothing
                Dim settings As New XmlReaderSettings
                settings.DtdProcessing = DtdProcessing.Parse
                settings.XmlResolver = Nothing
                Using reader As XmlReader = XmlReader.Create(fName, settings)
                    doc.Load(reader)
                End Using
                Dim w As XmlNode = doc.SelectSingleNode("//西側境界座標経度")
                Dim e As XmlNode = doc.SelectSingleNode("//東側境界座標経度")
                Dim n As XmlNode = doc.SelectSingleNode("//北側境界座標緯度")
                Dim s As XmlNode = doc.SelectSingleNode("//南側境界座標緯度")
                If w Is Nothing Or e Is Nothing Or n Is Nothing Or s Is Nothing Then Return False
                west = DmsText(w.InnerText)
                east = DmsText(e.InnerText)
                north = DmsText(n.InnerText)
                south = DmsText(s.InnerText)
                Return west > 0 And east > 0 And north > 0 And south > 0
            Next
        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>"1393045" (ddd mm ss) or "353012" (dd mm ss) as degrees.</summary>
    Private Shared Function DmsText(ByVal text As String) As Double
        text = Trim(text)
        If text.Length < 6 Then Return 0
        Dim dms As New Global.Utility.CMath.DmsValue(CInt(text.Substring(0, text.Length - 4)), CInt(text.Substring(text.Length - 4, 2)), Val(text.Substring(text.Length - 2)))
        Return dms.Value
    End Function

    ''' <summary>
    ''' The plane rectangular zone of a place. Zones are assigned by prefecture (Hokkaido, Tokyo,
    ''' Okinawa and Kagoshima's islands by area): this takes the zone of the nearest place of the
    ''' table, so near a border it may take the neighbour's. The table (latitude, longitude, zone)
    ''' holds the 47 prefectural offices, Hokkaido to Okinawa, then Hakodate and Otaru (XI),
    ''' Asahikawa (XII), Kushiro and Obihiro (XIII), Hachijō-jima (IX), Chichi-jima (XIV),
    ''' Okinotori-shima (XVIII), Minamitori-shima (XIX), Ishigaki (XVI), Minamidaitō (XVII), and
    ''' Naze, Wadomari and Iki (I).
    ''' </summary>
    Private Shared Function ZoneOf(ByVal lat As Double, ByVal lon As Double) As Integer
        Dim places(,) As Double = {{43.06, 141.35, 12}, {40.82, 140.74, 10}, {39.7, 141.15, 10}, {38.27, 140.87, 10}, {39.72, 140.1, 10}, {38.24, 140.36, 10},
            {37.75, 140.47, 9}, {36.34, 140.45, 9}, {36.57, 139.88, 9}, {36.39, 139.06, 9}, {35.86, 139.65, 9}, {35.61, 140.12, 9}, {35.69, 139.69, 9}, {35.45, 139.64, 9},
            {37.9, 139.02, 8}, {36.7, 137.21, 7}, {36.59, 136.63, 7}, {36.07, 136.22, 6}, {35.66, 138.57, 8}, {36.65, 138.18, 8}, {35.39, 136.72, 7}, {34.98, 138.38, 8}, {35.18, 136.91, 7},
            {34.73, 136.51, 6}, {35.0, 135.87, 6}, {35.02, 135.76, 6}, {34.69, 135.52, 6}, {34.69, 135.18, 5}, {34.69, 135.83, 6}, {34.23, 135.17, 6},
            {35.5, 134.24, 5}, {35.47, 133.05, 3}, {34.66, 133.93, 5}, {34.4, 132.46, 3}, {34.19, 131.47, 3}, {34.07, 134.56, 4}, {34.34, 134.04, 4}, {33.84, 132.77, 4}, {33.56, 133.53, 4},
            {33.61, 130.42, 2}, {33.25, 130.3, 2}, {32.74, 129.87, 1}, {32.79, 130.74, 2}, {33.24, 131.61, 2}, {31.91, 131.42, 2}, {31.56, 130.56, 2}, {26.21, 127.68, 15},
            {41.77, 140.73, 11}, {43.19, 140.99, 11}, {43.77, 142.37, 12}, {42.98, 144.38, 13}, {42.92, 143.2, 13}, {33.11, 139.79, 9}, {27.09, 142.19, 14}, {20.43, 136.08, 18},
            {24.29, 153.98, 19}, {24.34, 124.16, 16}, {25.83, 131.23, 17}, {28.38, 129.49, 1}, {27.39, 128.66, 1}, {33.75, 129.69, 1}}
        Dim best As Integer = 0
        For i As Integer = 1 To places.GetLength(0) - 1
            If (places(i, 0) - lat) ^ 2 + (places(i, 1) - lon) ^ 2 < (places(best, 0) - lat) ^ 2 + (places(best, 1) - lon) ^ 2 Then best = i
        Next
        Return CInt(places(best, 2))
    End Function

    ''' <summary>
    ''' The JGD2000 plane rectangular system of the delivery's area (its 領域情報 in INDEX_D.XML):
    ''' code such as "JGD2K-09-7P" and its description. False when the delivery has no area.
    ''' </summary>
    Public Shared Function GetCoordinateFromXML(ByVal folder As String, ByRef code As String, ByRef name As String) As Boolean
        Dim west, east, north, south As Double
        If folder Is Nothing OrElse Not GetArea(folder, west, east, north, south) Then Return False
        code = "JGD2K-" & Format(ZoneOf((north + south) / 2, (west + east) / 2), "00") & "-7P"
        name = GetCoordinateDescription(code)
        Return True
    End Function
#End Region

#Region "Google Earth"
    ''' <summary>
    ''' Shows the delivery's area in Google Earth: writes a KML of the area (a LookAt over its
    ''' centre and the boundary) and opens it.
    ''' </summary>
    Public Shared Sub Disp_GoogleEarth(ByVal folder As String)
        Dim west, east, north, south As Double
        If folder Is Nothing OrElse Not GetArea(folder, west, east, north, south) Then
            MsgBox("領域情報がありません。", MsgBoxStyle.Exclamation, "Google Earth")
            Exit Sub
        End If
        Dim inv As System.Globalization.CultureInfo = System.Globalization.CultureInfo.InvariantCulture
        Dim range As Double = Math.Max((north - south) * 111000.0, (east - west) * 91000.0) * 2 + 500
        Dim kml As String = Path.Combine(Path.GetTempPath(), "GBoringConv_area.kml")
        Using w As New StreamWriter(kml, False, New System.Text.UTF8Encoding(False))
            w.WriteLine("<?xml version=""1.0"" encoding=""UTF-8""?>")
            w.WriteLine("<kml xmlns=""http://www.opengis.net/kml/2.2""><Document><name>対象範囲</name>")
            w.WriteLine(String.Format(inv, "<LookAt><longitude>{0}</longitude><latitude>{1}</latitude><range>{2}</range></LookAt>", (west + east) / 2, (north + south) / 2, range))
            w.WriteLine(String.Format(inv, "<Placemark><name>対象範囲</name><LineString><coordinates>{0},{2} {1},{2} {1},{3} {0},{3} {0},{2}</coordinates></LineString></Placemark>", west, east, north, south))
            w.WriteLine("</Document></kml>")
        End Using
        DoChkFileExist(kml, True, True)
    End Sub
#End Region

#Region "Civil 3D"
    ''' <summary>The Civil 3D drawing settings (ActiveX); Nothing when not running in Civil 3D.</summary>
    Public Shared Function GetSettingsDrawing() As AeccSettingsDrawing
        Try
            Dim acad As Autodesk.AutoCAD.Interop.AcadApplication = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication
            Dim aecc As Object = acad.GetInterfaceObject("AeccXUiLand.AeccApplication.13.5")
            Return aecc.ActiveDocument.Settings.DrawingSettings
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>The Civil 3D drawing units to metres.</summary>
    Public Shared Sub SetUnitMeters(ByVal settings As AeccSettingsDrawing)
        settings.UnitZoneSettings.DrawingUnits = AeccDrawingUnitType.aeccDrawingUnitMeters
    End Sub

    ''' <summary>True when the product (registry ProductName) is Civil 3D.</summary>
    Public Shared ReadOnly Property IsCivil3D() As Boolean
        Get
            Return GetGboringreg(enumRegMode.ProductName).Contains("Civil 3D")
        End Get
    End Property
#End Region

#Region "ファイル"
    ''' <summary>The user's Autodesk support folder with a trailing separator ("\" on Windows); "" when it does not exist.</summary>
    Public Shared Function GetSupportPath() As String
        Dim root As String = CStr(Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("ROAMABLEROOTPREFIX"))
        Dim sep As Char = Path.DirectorySeparatorChar
        Dim sPath As String = root.TrimEnd("\"c, "/"c) & sep & "Support" & sep
        If Directory.Exists(sPath) Then Return sPath
        Return ""
    End Function

    ''' <summary>
    ''' Whether a file of the path (or of the comma-separated paths) exists. With bOpen the first
    ''' existing one is opened in its application; with bMsg a missing file is reported.
    ''' </summary>
    Public Shared Function DoChkFileExist(ByVal sPaths As String, ByVal bOpen As Boolean, ByVal bMsg As Boolean) As Boolean
        For Each p As String In If(sPaths, "").Split(","c)
            If p <> "" AndAlso File.Exists(p) Then
                If bOpen Then
                    Try
                        Process.Start(New ProcessStartInfo(p) With {.UseShellExecute = True})
                    Catch ex As Exception
                        Response.Write(p & " を開けません。：" & ex.Message)
                    End Try
                End If
                Return True
            End If
        Next
        If bMsg Then
            MsgBox("ファイルが見つかりません。" & vbCrLf & sPaths.Replace(",", vbCrLf), MsgBoxStyle.Exclamation, "ファイルエラー")
        End If
        Return False
    End Function

    ''' <summary>
    ''' Each folder of the comma-separated list joined with the relative path, as a comma-separated
    ''' list ("A\,B\" and "BORING\X.XML" give "A\BORING\X.XML,B\BORING\X.XML"); "" for no folder.
    ''' </summary>
    Public Shared Function JoinFilePath(ByVal sFolders As String, ByVal sRelative As String) As String
        Dim result As New List(Of String)
        For Each f As String In If(sFolders, "").Split(","c)
            If Trim(f) <> "" Then result.Add(LocalPath(f, sRelative))
        Next
        Return String.Join(",", result)
    End Function

    ''' <summary>
    ''' The folder joined with the relative path ("\"-separated) in the file system's own form: on a
    ''' file system that tells case apart, each part takes the spelling of the entry that exists
    ''' (delivered names are upper case, the code's are not always).
    ''' </summary>
    Public Shared Function LocalPath(ByVal folder As String, ByVal sRelative As String) As String
        Dim sep As Char = Path.DirectorySeparatorChar
        Dim current As String = folder.Replace("\"c, sep).TrimEnd(sep)
        For Each part As String In sRelative.Split(New Char() {"\"c, "/"c}, StringSplitOptions.RemoveEmptyEntries)
            Dim name As String = part
            If Directory.Exists(current) Then
                For Each entry As String In Directory.GetFileSystemEntries(current)
                    If String.Equals(Path.GetFileName(entry), part, StringComparison.OrdinalIgnoreCase) Then
                        name = Path.GetFileName(entry)
                        If name = part Then Exit For
                    End If
                Next
            End If
            current = current & sep & name
        Next
        Return current
    End Function
#End Region

End Class
