' Parses per-bench dimension text and works out bench-and-drain cut and fill geometry for a
' corridor subassembly, mostly through one shared BenchJPData record. GetDanDimension and
' GetDrainDimension turn input such as 'a:1.5' or '2-4:1.5*0.6' into 1-based per-bench arrays.
' AdjustHmax trims each bench's maximum slope height by the rise or drop of bench shelves.
' GetSkipFlag then reads those arrays while it walks slopes and benches out to the target surface.
' AddBasinPoint and AddBasinLink add a closed 13-point drain outline to the assembly's point and
' link collections, AddLink builds one coded link, and GetOffSetPointY samples the surface at the
' row boundary. The side flags (bFillSituation, dFlip, bLookRight), the current station, offset
' and elevation in oRwyState, and the per-bench arrays are shared state that the geometry methods
' read.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.Civil.DatabaseServices


''' <summary>
''' Has only Shared members and no state of its own; all data passes through parameters, chiefly the
''' BenchJPData record taken ByRef.
''' </summary>
Public Class BenchJpUtilities
    ''' <summary>
    ''' Fills pcDan(1..piMaxDan) from text and returns True on success. Flag picks which pair is
    ''' reset and written: True for B and H (width*depth), False for s1 and s2. The other pair keeps
    ''' what it held, so both modes can run on the same array. Element 0 is never touched, so the
    ''' array needs at least piMaxDan+1 slots.
    ''' </summary>
    Public Shared Function GetDrainDimension(ByRef pcDan() As DrainDimension, ByVal psDan As String, ByVal piMaxDan As Long, ByVal Flag As Boolean) As Boolean
        Dim iNo As Integer
        Dim iPos1 As Integer, iPos2 As Integer
        Dim sDan As String, sStr As String
        Dim sDanRange As String
        Dim dSlopeWidth As Double, dSlopeDepth As Double, dLeft As Double, dRight As Double
        Dim iAA As Integer
        Dim sTmp As String
        Dim iFlag1 As Integer, iFlag2 As Integer, p As Integer
        ' Allowed characters. The check below uses text comparison, so 'A' passes as well as 'a',
        ' and any other character, such as another letter or '/', makes the function return False.
        sDanRange = " Aa:-.*0123456789,?"
        ' Defaults are written before validation. A False return therefore still leaves every
        ' bench at 0.3 by 0.3 (Flag True) or 0 and 0 (Flag False), plus whatever earlier entries
        ' wrote before a later entry failed.
        If Flag Then
            For p = 1 To piMaxDan
                pcDan(p).B = 0.3
                pcDan(p).H = 0.3
            Next
        Else
            For p = 1 To piMaxDan
                pcDan(p).s1 = 0.0
                pcDan(p).s2 = 0.0
            Next
        End If
        ' Empty input passes this check but then falls to the list branch, where the empty entry
        ' has no ':' and the call returns False.
        For iNo = 1 To Len(psDan)
            sStr = Mid(psDan, iNo, 1)
            If InStr(1, sDanRange, sStr, vbTextCompare) = 0 Then
                GetDrainDimension = False
                Exit Function
            End If
        Next
        ' Normalizes the text so that '2 : 1.0*0.1?' reads as '2:1.0*0.1' before any position is
        ' searched; psDan is ByVal, so the caller's string is unchanged.
        psDan = StrConv(psDan, vbLowerCase)
        psDan = Replace(psDan, " ", "")
        psDan = Replace(psDan, "?", "")
        ' The last 'a' marks an all-bench value. When one is present the per-bench list form is
        ' not parsed at all, and any text before that 'a' is ignored.
        iAA = InStrRev(psDan, "a")
        If iAA Then
            '底部集約 4a2.0*1.0,2.0　のような場合
            iPos1 = InStr(iAA, psDan, ",")
            If iPos1 = 0 Then
                ' The value starts two characters past the 'a', so exactly one character after it
                ' is skipped. For 'a:1.5*0.6' (length 9, iAA 1) this gives Mid(s, 3, 7) =
                ' '1.5*0.6'. If a comma follows, only the text up to that comma is kept.
                sDan = Mid(psDan, iAA + 2, Len(psDan) - iAA - 1)
            Else
                sDan = Mid(psDan, iAA + 2, iPos1 - iAA - 2)
            End If
            If Flag = True Then
                'sdan = "1.5*0.6"　のような場合
                iFlag1 = InStr(1, sDan, "*")
                ' Needs a '*' in sDan. The part before it becomes width B and the part after it
                ' depth H, both converted implicitly from text, so '1.5*0.6' gives B 1.5 and H 0.6
                ' for every bench.
                dSlopeWidth = Left(sDan, iFlag1 - 1)
                dSlopeDepth = Right(sDan, Len(sDan) - iFlag1)
                For p = 1 To piMaxDan
                    pcDan(p).B = dSlopeWidth
                    pcDan(p).H = dSlopeDepth
                Next
            Else
                'sdan = "2.0"　のような場合
                iFlag1 = InStr(1, sDan, "*")
                ' A lone number sets s1 and forces s2 to 0, while 'x*y' sets s1 to x and s2 to y;
                ' '2.0' gives 2.0 and 0.0 on every bench.
                If iFlag1 = 0 Then
                    dLeft = sDan
                    dRight = 0.0
                Else
                    'sdan = "2.0*1.0" のような場合
                    dLeft = Left(sDan, iFlag1 - 1)
                    dRight = Right(sDan, Len(sDan) - iFlag1)
                End If
                For p = 1 To piMaxDan
                    pcDan(p).s1 = dLeft
                    pcDan(p).s2 = dRight
                Next
            End If
        ElseIf iAA = 0 Then
            '段ですべてのベンチを指定場合2:1.0*0.1,4:1.2*0.1　のような場合
            iPos2 = 1
            ' Entries are comma-separated. Each pass takes the text from iPos2 up to the next
            ' comma, or to the end when no comma is left, and in that case iPos1 becomes Len so
            ' the loop stops after this entry.
            Do
                If InStr(iPos2, psDan, ",") > 0 Then
                    iPos1 = InStr(iPos2, psDan, ",")
                    sTmp = Mid(psDan, iPos2, iPos1 - iPos2)
                Else
                    iPos1 = Len(psDan)
                    sTmp = Mid(psDan, iPos2, Len(psDan) - iPos2 + 1)
                End If
                ' Each entry must be 'bench:value' or 'from-to:value'. An entry without ':' makes
                ' the whole call return False, even though earlier entries have already been
                ' written.
                iFlag2 = InStr(sTmp, ":")
                If iFlag2 > 0 Then
                    'sTmp = "2:1.0*1.0"　のような場合
                    sStr = Mid(sTmp, 1, iFlag2 - 1)
                    sDan = Mid(sTmp, iFlag2 + 1, Len(sTmp) - iFlag2)
                    If InStr(sStr, "-") > 0 Then
                        'sStr = "2-4"　のような場合
                        Dim nbegin As Integer = CInt(Left(sStr, InStr(sStr, "-") - 1))
                        Dim nend As Integer = CInt(Right(sStr, Len(sStr) - InStr(sStr, "-")))
                        ' Range rules: from must be at least 1, to at least 2, both within
                        ' piMaxDan, and from not above to. With piMaxDan 5, '2-4' writes benches
                        ' 2, 3 and 4. '1-1' fails because to is below 2, while '3-3' passes.
                        If nbegin > nend Or nbegin > piMaxDan _
                            Or nend > piMaxDan Or nbegin < 1 Or nend < 2 Then
                            GetDrainDimension = False
                            Exit Function
                        End If
                        If Flag = True Then
                            'sstr = "1.5*0.6"　のような場合
                            iFlag1 = InStr(1, sDan, "*")
                            dSlopeWidth = Left(sDan, iFlag1 - 1)
                            dSlopeDepth = Right(sDan, Len(sDan) - iFlag1)
                            For p = nbegin To nend
                                pcDan(p).B = dSlopeWidth
                                pcDan(p).H = dSlopeDepth
                            Next
                        Else
                            'sstr = "2.0"　のような場合
                            iFlag1 = InStr(1, sDan, "*")
                            If iFlag1 = 0 Then
                                dLeft = sDan
                                dRight = 0.0
                            Else
                                'sstr = "2.0*1.0" のような場合
                                dLeft = Left(sDan, iFlag1 - 1)
                                dRight = Right(sDan, Len(sDan) - iFlag1)
                            End If
                            For p = nbegin To nend
                                pcDan(p).s1 = dLeft
                                pcDan(p).s2 = dRight
                            Next
                        End If
                    Else
                        ' sStr is still text here. It is converted implicitly both for this
                        ' comparison and for the array index below, and a bench number of 0 or
                        ' above piMaxDan returns False.
                        If sStr > piMaxDan Or sStr < 1 Then
                            GetDrainDimension = False
                            Exit Function
                        End If
                        If Flag = True Then
                            'sstr = "1.5*0.6"　のような場合
                            iFlag1 = InStr(1, sDan, "*")
                            dSlopeWidth = Left(sDan, iFlag1 - 1)
                            dSlopeDepth = Right(sDan, Len(sDan) - iFlag1)
                            pcDan(sStr).B = dSlopeWidth
                            pcDan(sStr).H = dSlopeDepth
                        Else
                            'sstr = "2.0"　のような場合
                            iFlag1 = InStr(1, sDan, "*")
                            If iFlag1 = 0 Then
                                dLeft = sDan
                                dRight = 0.0
                            Else
                                'sstr = "2.0*1.0" のような場合
                                dLeft = Left(sDan, iFlag1 - 1)
                                dRight = Right(sDan, Len(sDan) - iFlag1)
                            End If
                            pcDan(sStr).s1 = dLeft
                            pcDan(sStr).s2 = dRight
                        End If
                    End If
                Else
                    GetDrainDimension = False
                    Exit Function
                End If
                ' A comma as the last character also ends the loop, because iPos1 then equals Len.
                ' So '2:1.0,' writes bench 2 and returns True.
                If iPos1 = Len(psDan) Then
                    Exit Do
                Else
                    iPos2 = iPos1 + 1
                End If
            Loop
        End If
        GetDrainDimension = True
    End Function

    ''' <summary>
    ''' Reads the same text format as GetDrainDimension, but each entry carries one value stored
    ''' whole in dvalue, with no '*' splitting. Every element 1..piMaxDan also gets dno set to its
    ''' own index. The default comes from pdDefaul with its first two characters dropped, so 'a:2.0'
    ''' gives 2.0. That conversion happens before the input is validated.
    ''' </summary>
    Public Shared Function GetDanDimension(ByRef pcDan() As DanDimension, ByVal psDan As String, ByVal piMaxDan As Long, ByVal pdDefaul As String) As Boolean
        Dim iNo As Integer
        Dim iPos1 As Integer, iPos2 As Integer
        Dim sDan As String, sStr As String
        Dim dDefaul As Double
        Dim sDanRange As String
        Dim iAA As Integer
        Dim sTmp As String
        Dim iFlag2 As Integer
        dDefaul = Right(pdDefaul, Len(pdDefaul) - 2)
        sDanRange = " Aa:-.*0123456789,?"
        ' Defaults are written before validation. On a False return, benches keep the default or a
        ' value from an earlier entry that was already applied.
        For iNo = 1 To piMaxDan
            pcDan(iNo).dno = iNo
            pcDan(iNo).dvalue = dDefaul
        Next

        For iNo = 1 To Len(psDan)
            sStr = Mid(psDan, iNo, 1)
            If InStr(1, sDanRange, sStr, vbTextCompare) = 0 Then
                GetDanDimension = False
                Exit Function
            End If
        Next
        psDan = StrConv(psDan, vbLowerCase)
        psDan = Replace(psDan, " ", "")
        psDan = Replace(psDan, "?", "")
        iAA = InStrRev(psDan, "a")
        ' The all-bench form takes the value two characters past the last 'a', as
        ' GetDrainDimension does, and gives it to benches 1 through piMaxDan.
        If iAA Then
            iPos1 = InStr(iAA, psDan, ",")
            If iPos1 = 0 Then
                sDan = Mid(psDan, iAA + 2, Len(psDan) - iAA - 1)
            Else
                sDan = Mid(psDan, iAA + 2, iPos1 - iAA - 2)
            End If
            For iNo = 1 To piMaxDan
                pcDan(iNo).dvalue = sDan
            Next
        ElseIf iAA = 0 Then
            ' Per-bench list such as '2:1.5,4-6:2.0'. Entries are split at commas and checked with
            ' the same range rules as GetDrainDimension, so '1-1' fails and an entry without ':'
            ' returns False.
            iPos2 = 1
            Do
                If InStr(iPos2, psDan, ",") > 0 Then
                    iPos1 = InStr(iPos2, psDan, ",")
                    sTmp = Mid(psDan, iPos2, iPos1 - iPos2)
                Else
                    iPos1 = Len(psDan)
                    sTmp = Mid(psDan, iPos2, Len(psDan) - iPos2 + 1)
                End If
                iFlag2 = InStr(sTmp, ":")
                If iFlag2 > 0 Then
                    sStr = Mid(sTmp, 1, iFlag2 - 1)
                    sDan = Mid(sTmp, iFlag2 + 1, Len(sTmp) - iFlag2)
                    If InStr(sStr, "-") > 0 Then
                        Dim nbegin As Integer = CInt(Left(sStr, InStr(sStr, "-") - 1))
                        Dim nend As Integer = CInt(Right(sStr, Len(sStr) - InStr(sStr, "-")))
                        If nbegin > nend Or nbegin > piMaxDan _
                            Or nend > piMaxDan Or nbegin < 1 Or nend < 2 Then
                            GetDanDimension = False
                            Exit Function
                        End If
                        For iNo = nbegin To nend
                            pcDan(iNo).dvalue = sDan
                        Next
                    Else
                        If sStr > piMaxDan Or sStr < 1 Then
                            GetDanDimension = False
                            Exit Function
                        End If
                        pcDan(sStr).dvalue = sDan
                    End If
                Else
                    GetDanDimension = False
                    Exit Function
                End If
                If iPos1 = Len(psDan) Then
                    Exit Do
                Else
                    iPos2 = iPos1 + 1
                End If

            Loop
        End If
        GetDanDimension = True
    End Function
    ''' <summary>
    ''' Walks the benches outward from the current point. Returns True when the final ground hit
    ''' lies farther out than |Xrow - dRowOffset * dFlip|. Leaves dSlope, bBenchNeeded and
    ''' bSlopeNeeded in data as set for the last bench examined.
    ''' </summary>
    Public Shared Function GetSkipFlag(ByRef data As BenchJPData) As Boolean
        Dim iBenchNo As Integer
        Dim dWorkBenchWidth As Double, dWorkBenchSlope As Double
        Dim dWorkHeight1 As Double, dWork1 As Double
        Dim oPoint1Mem As PointInMem
        Dim oPoint2Mem As Autodesk.Civil.DatabaseServices.PointInMem
        ' The walk starts at the current corridor point. oPoint1Mem moves outward as each slope
        ' and bench is laid, and data.oRwyState itself is only read.
        iBenchNo = 1
        oPoint1Mem = New PointInMem
        oPoint1Mem.Station = data.oRwyState.CurrentStation
        oPoint1Mem.Offset = data.oRwyState.CurrentOffset
        oPoint1Mem.Elevation = data.oRwyState.CurrentElevation
        ' Falling out of the loop after the side's maximum benches returns the default False.
        Do While iBenchNo <= IIf(data.bFillSituation, data.nFillMaxBenchs, data.nCutMaxBenchs)
            ' The stored slope is horizontal run per unit rise, because the bench step below moves
            ' out Hmax * slope. 1/value is therefore the grade passed to IntersectSurface, and
            ' fill negates it so the line falls. A fill slope of 1.5 gives -0.667; a cut slope of
            ' 1.0 gives 1.0.
            If data.bFillSituation = True Then
                data.dSlope = data.cFillSlope(iBenchNo).dvalue
                data.dSlope = 1 / data.dSlope * -1
            Else
                data.dSlope = data.cCutSlope(iBenchNo).dvalue
                data.dSlope = 1 / data.dSlope
            End If
            ' Projects from the current start at that grade toward the side given by bLookRight
            ' until the target surface is hit. If there is no hit, a warning is recorded and the
            ' walk stops with False.
            oPoint2Mem = data.oRwyState.IntersectSurface(data.oTargetDTMID, data.oAlignmentID, oPoint1Mem, data.bLookRight, data.dSlope)
            If IsNothing(oPoint2Mem) Then
                Utilities.RecordWarning(data.oRwyState, Autodesk.Civil.Runtime.CorridorError.BenchDitchModifiableStockSubassembly_NoSURFACE, "", CStr(True))
                GetSkipFlag = False
                Exit Function
            End If
            ' Both flags are reset for each bench, so after return they describe only the last
            ' bench examined.
            data.bBenchNeeded = False
            data.bSlopeNeeded = False

            ' Height of the ground hit above or below the start; only its size is compared. In cut
            ' with Hmax 5, a 6.2 rise calls for a bench. A 4.0 rise does not, and that hit then
            ' decides the result.
            dWorkHeight1 = oPoint2Mem.Elevation - oPoint1Mem.Elevation
            If data.bFillSituation = True Then
                If System.Math.Abs(dWorkHeight1) >= System.Math.Abs(data.cFillHmax(iBenchNo).dvalue) Then
                    data.bBenchNeeded = True
                End If
            Else
                If System.Math.Abs(dWorkHeight1) >= System.Math.Abs(data.cCutHmax(iBenchNo).dvalue) Then
                    data.bBenchNeeded = True
                End If
            End If
            If data.bBenchNeeded = True Then
                If data.bFillSituation = True Then
                    ' Moves the start to the foot (fill) or top (cut) of a full-height slope: out
                    ' by Hmax * slope on the dFlip side, and down by Hmax in fill or up in cut.
                    ' Hmax 5 and slope 1.5 with dFlip -1 moves the offset by -7.5.
                    oPoint1Mem.Offset = oPoint1Mem.Offset + data.dFlip * data.cFillHmax(iBenchNo).dvalue * data.cFillSlope(iBenchNo).dvalue
                    oPoint1Mem.Elevation = oPoint1Mem.Elevation - data.cFillHmax(iBenchNo).dvalue
                Else
                    oPoint1Mem.Offset = oPoint1Mem.Offset + data.dFlip * data.cCutHmax(iBenchNo).dvalue * data.cCutSlope(iBenchNo).dvalue
                    oPoint1Mem.Elevation = oPoint1Mem.Elevation + data.cCutHmax(iBenchNo).dvalue
                End If

                data.bSlopeNeeded = False
                If data.bFillSituation = True Then
                    data.dSlope = data.cFillBenchSlope(iBenchNo).dvalue
                Else
                    data.dSlope = data.cCutBenchSlope(iBenchNo).dvalue
                End If
                ' From here to the end of the call, a runtime error resumes at the next statement
                ' instead of propagating. Clearing oPoint2Mem first means a throwing intersection
                ' is read the same way as no hit.
                On Error Resume Next
                oPoint2Mem = Nothing
                oPoint2Mem = data.oRwyState.IntersectSurface(data.oTargetDTMID, data.oAlignmentID, oPoint1Mem, data.bLookRight, data.dSlope)
                ' No hit along the bench grade means the full bench is laid and the next slope
                ' follows.
                If IsNothing(oPoint2Mem) Then
                    data.bSlopeNeeded = True

                    If data.bFillSituation = True Then
                        dWorkBenchSlope = data.cFillBenchSlope(iBenchNo).dvalue
                        dWorkBenchWidth = data.cFillBenchWidth(iBenchNo).dvalue
                    Else
                        dWorkBenchSlope = data.cCutBenchSlope(iBenchNo).dvalue
                        dWorkBenchWidth = data.cCutBenchWidth(iBenchNo).dvalue
                    End If
                    ' Steps across the full bench width on the dFlip side. Elevation changes by
                    ' width * bench slope, added in fill and subtracted in cut, so width 1.5 at
                    ' grade -0.05 in fill drops it by 0.075.
                    oPoint1Mem.Offset = oPoint1Mem.Offset + data.dFlip * System.Math.Abs(dWorkBenchWidth)
                    If data.bFillSituation = True Then
                        oPoint1Mem.Elevation = oPoint1Mem.Elevation + System.Math.Abs(dWorkBenchWidth) * dWorkBenchSlope
                    Else
                        oPoint1Mem.Elevation = oPoint1Mem.Elevation - System.Math.Abs(dWorkBenchWidth) * dWorkBenchSlope
                    End If
                Else
                    ' Horizontal distance from the bench start to where the bench grade meets the
                    ' ground. If the ground is reached inside the bench width, the walk ends on
                    ' this bench; otherwise the full bench is laid and another slope is tried.
                    dWork1 = oPoint2Mem.Offset - oPoint1Mem.Offset
                    If data.bFillSituation = True Then
                        If System.Math.Abs(dWork1) >= System.Math.Abs(data.cFillBenchWidth(iBenchNo).dvalue) Then
                            data.bSlopeNeeded = True
                        End If
                    Else
                        If System.Math.Abs(dWork1) >= System.Math.Abs(data.cCutBenchWidth(iBenchNo).dvalue) Then
                            data.bSlopeNeeded = True
                        End If
                    End If

                    If data.bSlopeNeeded = True Then
                        If data.bFillSituation = True Then
                            dWorkBenchSlope = data.cFillBenchSlope(iBenchNo).dvalue
                            dWorkBenchWidth = data.cFillBenchWidth(iBenchNo).dvalue
                        Else
                            dWorkBenchSlope = data.cCutBenchSlope(iBenchNo).dvalue
                            dWorkBenchWidth = data.cCutBenchWidth(iBenchNo).dvalue
                        End If
                        oPoint1Mem.Offset = oPoint1Mem.Offset + data.dFlip * System.Math.Abs(dWorkBenchWidth)
                        If data.bFillSituation = True Then
                            oPoint1Mem.Elevation = oPoint1Mem.Elevation + System.Math.Abs(dWorkBenchWidth) * dWorkBenchSlope
                        Else
                            oPoint1Mem.Elevation = oPoint1Mem.Elevation - System.Math.Abs(dWorkBenchWidth) * dWorkBenchSlope
                        End If
                    End If
                End If
            End If
            ' Only a full slope followed by a full bench moves on to the next bench. Every other
            ' case ends the walk using the hit left in oPoint2Mem.
            If data.bBenchNeeded = True And data.bSlopeNeeded = True Then
                iBenchNo = iBenchNo + 1
            Else
                ' Offsets are compared as absolute values against the boundary dRowOffset inside
                ' Xrow on either side. On the left, a hit at -12 against |-10.5 + 0.5| = 10
                ' returns True.
                If System.Math.Abs(oPoint2Mem.Offset) > System.Math.Abs(data.Xrow - data.dRowOffset * data.dFlip) Then
                    GetSkipFlag = True
                Else
                    GetSkipFlag = False
                End If
                Exit Function
            End If

        Loop
    End Function
    ''' <summary>
    ''' Lowers each bench's maximum slope height in place by the vertical change of bench shelves,
    ''' following nFillHmaxType or nCutHmaxType; type 1 changes nothing. Only the active side, fill
    ''' or cut, is changed. Each call subtracts again, so a repeat call shrinks the values further.
    ''' GetSkipFlag reads these Hmax values for its bench test.
    ''' </summary>
    Public Shared Sub AdjustHmax(ByRef data As BenchJPData)
        Dim iBenchNo As Integer
        If data.bFillSituation = True Then
            For iBenchNo = 1 To data.nFillMaxBenchs
                If data.nFillHmaxType <> 1 Then
                    'normal =1
                    'max =2
                    'first=3
                    'first and max=4
                    If data.nFillHmaxType = 2 Then
                        '②建段のHmaxは平段含む                   max
                        If data.cFillBenchSlope(iBenchNo).dvalue < 0.0 Then
                            ' In fill only a falling shelf (negative grade) counts, and its drop
                            ' |width * grade| comes off this bench's own Hmax. Hmax 5 with width
                            ' 1.5 at -0.05 becomes 4.925.
                            data.cFillHmax(iBenchNo).dvalue = data.cFillHmax(iBenchNo).dvalue _
                                        - System.Math.Abs(data.cFillBenchWidth(iBenchNo).dvalue * data.cFillBenchSlope(iBenchNo).dvalue)
                        End If
                    ElseIf data.nFillHmaxType = 3 Then
                        '①段のHmaxは前段の平段含む              first
                        If iBenchNo <> 1 Then
                            ' Type 3 subtracts the previous bench's falling shelf instead, so
                            ' bench 1, which has no previous shelf, keeps its value.
                            If data.cFillBenchSlope(iBenchNo - 1).dvalue < 0.0 Then
                                data.cFillHmax(iBenchNo).dvalue = data.cFillHmax(iBenchNo).dvalue _
                                        - System.Math.Abs(data.cFillBenchWidth(iBenchNo - 1).dvalue * data.cFillBenchSlope(iBenchNo - 1).dvalue)
                            End If
                        End If
                    ElseIf data.nFillHmaxType = 4 Then
                        '①段のHmaxは前段の平段含む ②建段のHmaxは平段含む     first And max
                        If iBenchNo = 1 Then
                            ' On bench 1 type 4 has no previous shelf, so it subtracts only its
                            ' own, as type 2 does.
                            If data.cFillBenchSlope(iBenchNo).dvalue < 0.0 Then
                                data.cFillHmax(iBenchNo).dvalue = data.cFillHmax(iBenchNo).dvalue _
                                        - System.Math.Abs(data.cFillBenchWidth(iBenchNo).dvalue * data.cFillBenchSlope(iBenchNo).dvalue)
                            End If
                        Else
                            ' Later benches subtract both falling shelves, either one, or none.
                            ' With the previous and current shelves both 1.5 wide at -0.05, Hmax 5
                            ' becomes 4.85.
                            If data.cFillBenchSlope(iBenchNo - 1).dvalue < 0.0 And data.cFillBenchSlope(iBenchNo).dvalue < 0.0 Then
                                data.cFillHmax(iBenchNo).dvalue = data.cFillHmax(iBenchNo).dvalue _
                                        - System.Math.Abs(data.cFillBenchWidth(iBenchNo - 1).dvalue * data.cFillBenchSlope(iBenchNo - 1).dvalue) _
                                        - System.Math.Abs(data.cFillBenchWidth(iBenchNo).dvalue * data.cFillBenchSlope(iBenchNo).dvalue)
                            ElseIf data.cFillBenchSlope(iBenchNo - 1).dvalue < 0.0 And data.cFillBenchSlope(iBenchNo).dvalue >= 0.0 Then
                                data.cFillHmax(iBenchNo).dvalue = data.cFillHmax(iBenchNo).dvalue _
                                        - System.Math.Abs(data.cFillBenchWidth(iBenchNo - 1).dvalue * data.cFillBenchSlope(iBenchNo - 1).dvalue)
                            ElseIf data.cFillBenchSlope(iBenchNo - 1).dvalue >= 0.0 And data.cFillBenchSlope(iBenchNo).dvalue < 0.0 Then
                                data.cFillHmax(iBenchNo).dvalue = data.cFillHmax(iBenchNo).dvalue _
                                        - System.Math.Abs(data.cFillBenchWidth(iBenchNo).dvalue * data.cFillBenchSlope(iBenchNo).dvalue)
                            End If
                        End If
                    End If
                End If
            Next
        Else
            For iBenchNo = 1 To data.nCutMaxBenchs
                If data.nCutHmaxType <> 1 Then
                    'normal =1
                    'max =2
                    'first=3
                    'first and max=4
                    If data.nCutHmaxType = 2 Then
                        '②建段のHmaxは平段含む  max
                        If data.cCutBenchSlope(iBenchNo).dvalue > 0.0 Then
                            ' In cut only a rising shelf (positive grade) counts. Hmax 5 with
                            ' width 2 at 0.05 becomes 4.9.
                            data.cCutHmax(iBenchNo).dvalue = data.cCutHmax(iBenchNo).dvalue _
                                        - System.Math.Abs(data.cCutBenchWidth(iBenchNo).dvalue * data.cCutBenchSlope(iBenchNo).dvalue)
                        End If
                    ElseIf data.nCutHmaxType = 3 Then
                        '①段のHmaxは前段の平段含む  first
                        If iBenchNo <> 1 Then
                            ' Type 3 in cut subtracts the previous bench's rising shelf, and bench
                            ' 1 keeps its value.
                            If data.cCutBenchSlope(iBenchNo - 1).dvalue > 0.0 Then
                                data.cCutHmax(iBenchNo).dvalue = data.cCutHmax(iBenchNo).dvalue _
                                        - System.Math.Abs(data.cCutBenchWidth(iBenchNo - 1).dvalue * data.cCutBenchSlope(iBenchNo - 1).dvalue)
                            End If
                        End If
                    ElseIf data.nCutHmaxType = 4 Then
                        '①段のHmaxは前段の平段含む ②建段のHmaxは平段含む  first And max
                        If iBenchNo = 1 Then
                            If data.cCutBenchSlope(iBenchNo).dvalue > 0.0 Then
                                data.cCutHmax(iBenchNo).dvalue = data.cCutHmax(iBenchNo).dvalue _
                                        - System.Math.Abs(data.cCutBenchWidth(iBenchNo).dvalue * data.cCutBenchSlope(iBenchNo).dvalue)
                            End If
                        Else
                            ' Cut type 4 mirrors fill with the signs turned: a positive previous
                            ' grade with a current grade of zero or less subtracts the previous
                            ' rise, and a previous grade of zero or less with a positive current
                            ' grade subtracts the current rise.
                            If data.cCutBenchSlope(iBenchNo - 1).dvalue > 0.0 And data.cCutBenchSlope(iBenchNo).dvalue > 0.0 Then
                                data.cCutHmax(iBenchNo).dvalue = data.cCutHmax(iBenchNo).dvalue _
                                        - System.Math.Abs(data.cCutBenchWidth(iBenchNo - 1).dvalue * data.cCutBenchSlope(iBenchNo - 1).dvalue) _
                                        - System.Math.Abs(data.cCutBenchWidth(iBenchNo).dvalue * data.cCutBenchSlope(iBenchNo).dvalue)
                            ElseIf data.cCutBenchSlope(iBenchNo - 1).dvalue > 0.0 And data.cCutBenchSlope(iBenchNo).dvalue <= 0.0 Then
                                data.cCutHmax(iBenchNo).dvalue = data.cCutHmax(iBenchNo).dvalue _
                                        - System.Math.Abs(data.cCutBenchWidth(iBenchNo - 1).dvalue * data.cCutBenchSlope(iBenchNo - 1).dvalue)
                            ElseIf data.cCutBenchSlope(iBenchNo - 1).dvalue <= 0.0 And data.cCutBenchSlope(iBenchNo).dvalue > 0.0 Then
                                data.cCutHmax(iBenchNo).dvalue = data.cCutHmax(iBenchNo).dvalue _
                                        - System.Math.Abs(data.cCutBenchWidth(iBenchNo).dvalue * data.cCutBenchSlope(iBenchNo).dvalue)
                            End If
                        End If
                    End If
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Adds one point to oPoints built from element 0 of each array: offset, elevation and code.
    ''' </summary>
    Public Shared Sub AddPoint(ByVal oPoint As Autodesk.Civil.DatabaseServices.Point, ByVal oPoints As Autodesk.Civil.DatabaseServices.PointCollection, ByVal dXArray() As Double, ByVal dYArray() As Double, ByVal sCodeArray() As String)
        oPoint = oPoints.Add(dXArray(0), dYArray(0), sCodeArray(0))
    End Sub
    ''' <summary>
    ''' Creates a link from sPoint to ePoint that carries sCode1, then appends each of sCode2 to
    ''' sCode4 that is not empty, in that order. The link is returned so the caller can use it
    ''' further.
    ''' </summary>
    Public Shared Function AddLink(ByRef oLinks As Autodesk.Civil.DatabaseServices.LinkCollection, _
                                    ByVal sPoint As Autodesk.Civil.DatabaseServices.Point, _
                                    ByVal ePoint As Autodesk.Civil.DatabaseServices.Point, _
                                    Optional ByVal sCode1 As String = "", _
                                    Optional ByVal sCode2 As String = "", _
                                    Optional ByVal sCode3 As String = "", _
                                    Optional ByVal sCode4 As String = "") As Autodesk.Civil.DatabaseServices.Link
        Dim iPoints(1) As Autodesk.Civil.DatabaseServices.Point
        Dim oLink As Autodesk.Civil.DatabaseServices.Link
        iPoints(0) = sPoint
        iPoints(1) = ePoint
        oLink = oLinks.Add(iPoints, sCode1)
        If sCode2 <> "" Then
            oLink.Codes.Add(sCode2)
        End If
        If sCode3 <> "" Then
            oLink.Codes.Add(sCode3)
        End If
        If sCode4 <> "" Then
            oLink.Codes.Add(sCode4)
        End If
        Return oLink
    End Function
    ''' <summary>
    ''' Adds the 13 points of a drain basin outline for bench nBenchCount + 1, then links them
    ''' through AddBasinLink. On return ePoint is point 6, the outer top edge, so the next link
    ''' continues beyond the basin. Drain offset, width B, depth H and grade s1 come from the fill
    ''' or cut arrays according to bFillSituation, and every offset runs along dFlip.
    ''' </summary>
    Public Shared Sub AddBasinPoint(ByRef data As BenchJPData, ByRef iPoints As PointCollection, ByRef sPoint As Point, ByRef ePoint As Point)
        Dim iPoint(13) As Point
        Dim dXOffset As Double, dYElevation As Double
        Dim dDrainOffset As Double, dSlopeWidth As Double, dSlopeDepth As Double, dLeft As Double, dRight As Double
        Dim dDrainHeight As Double
        Dim dStartOffsetN1 As Double, dStartElevationN1 As Double
        ' Positions are worked out as offsets that include CurrentSubassemblyOffset, and each Add
        ' takes that offset off again. The points therefore end up relative to the subassembly
        ' origin.
        dStartOffsetN1 = sPoint.Offset + data.oRwyState.CurrentSubassemblyOffset
        dStartElevationN1 = sPoint.Elevation
        If data.bFillSituation = True Then
            dDrainOffset = data.cFillDrainOffset(data.nBenchCount + 1).dvalue
            dSlopeWidth = data.cFillBechDrain(data.nBenchCount + 1).B
            dSlopeDepth = data.cFillBechDrain(data.nBenchCount + 1).H
            dLeft = data.cFillBechDrain(data.nBenchCount + 1).s1
            dRight = data.cFillBechDrain(data.nBenchCount + 1).s2
        Else
            dDrainOffset = data.cCutDrainOffset(data.nBenchCount + 1).dvalue
            dSlopeWidth = data.cCutBechDrain(data.nBenchCount + 1).B
            dSlopeDepth = data.cCutBechDrain(data.nBenchCount + 1).H
            dLeft = data.cCutBechDrain(data.nBenchCount + 1).s1
            dRight = data.cCutBechDrain(data.nBenchCount + 1).s2
        End If

        ' Grade s1 over the drain offset gives how far the basin top sits above sPoint. A drain
        ' offset of 1.0 with s1 0.02 puts the top 0.02 higher.
        dDrainHeight = dDrainOffset * dLeft
        dXOffset = dStartOffsetN1 + dDrainOffset * data.dFlip
        dYElevation = dStartElevationN1 + dDrainHeight
        iPoint(1) = iPoints.Add(dXOffset - data.oRwyState.CurrentSubassemblyOffset, dYElevation, "")
        iPoint(1).Codes.Add(data.sPointCodesArray(7))
        '       ◇
        '③----④
        dXOffset = dStartOffsetN1 + dDrainOffset * data.dFlip
        dYElevation = dStartElevationN1 - dSlopeDepth + dDrainHeight
        ' With B 0.3, H 0.3 and dFlip 1, points 2 to 5 trace the outer shell relative to point 1:
        ' (0, -0.3), (0.05, -0.36), (0.25, -0.36), (0.3, -0.3). The fixed 0.05 wall and 0.06 base
        ' give the shell its thickness.
        iPoint(2) = iPoints.Add(dXOffset - data.oRwyState.CurrentSubassemblyOffset, dYElevation, "")
        '                 0.05
        '③----④       -----
        '               0.06
        dXOffset = dStartOffsetN1 + dDrainOffset * data.dFlip + 0.05 * data.dFlip
        dYElevation = dStartElevationN1 - dSlopeDepth - 0.06 + dDrainHeight
        iPoint(3) = iPoints.Add(dXOffset - data.oRwyState.CurrentSubassemblyOffset, dYElevation, "")
        '                      0.05
        '③----④           --------
        '               0.06
        dXOffset = dStartOffsetN1 + dDrainOffset * data.dFlip + (dSlopeWidth - 0.05) * data.dFlip
        dYElevation = dStartElevationN1 - dSlopeDepth - 0.06 + dDrainHeight
        iPoint(4) = iPoints.Add(dXOffset - data.oRwyState.CurrentSubassemblyOffset, dYElevation, "")
        '                             ~0.05
        '③----④                    ------
        dXOffset = dStartOffsetN1 + dDrainOffset * data.dFlip + dSlopeWidth * data.dFlip
        dYElevation = dStartElevationN1 - dSlopeDepth + dDrainHeight
        iPoint(5) = iPoints.Add(dXOffset - data.oRwyState.CurrentSubassemblyOffset, dYElevation, "")

        dXOffset = dStartOffsetN1 + dDrainOffset * data.dFlip + dSlopeWidth * data.dFlip
        dYElevation = dStartElevationN1 + dDrainHeight
        iPoint(6) = iPoints.Add(dXOffset - data.oRwyState.CurrentSubassemblyOffset, dYElevation, "")
        iPoint(6).Codes.Add(data.sPointCodesArray(7))
        '      ⌒
        '②~~~~~⑤  0.5
        '       ----
        '               0.06
        dXOffset = dStartOffsetN1 + dDrainOffset * data.dFlip + (dSlopeWidth - 0.05) * data.dFlip
        dYElevation = dStartElevationN1 + dDrainHeight
        ' Points 7 to 13 trace the inner face back toward point 1. It goes from the top at B -
        ' 0.05, down a 0.02 chamfer from B - 0.07 to B - 0.09, along the floor at depth H through
        ' B/2 and 0.09, then up the chamfer to 0.07 and the top at 0.05. With B 0.3 the offsets
        ' are 0.25, 0.23, 0.21, 0.15, 0.09, 0.07 and 0.05.
        iPoint(7) = iPoints.Add(dXOffset - data.oRwyState.CurrentSubassemblyOffset, dYElevation, "")
        dXOffset = dStartOffsetN1 + dDrainOffset * data.dFlip + (dSlopeWidth - 0.07) * data.dFlip
        dYElevation = dStartElevationN1 - dSlopeDepth + 0.02 + dDrainHeight
        iPoint(8) = iPoints.Add(dXOffset - data.oRwyState.CurrentSubassemblyOffset, dYElevation, "")
        '        0.09
        '①----⑥------⑦
        dXOffset = dStartOffsetN1 + dDrainOffset * data.dFlip + (dSlopeWidth - 0.09) * data.dFlip
        dYElevation = dStartElevationN1 - dSlopeDepth + dDrainHeight
        iPoint(9) = iPoints.Add(dXOffset - data.oRwyState.CurrentSubassemblyOffset, dYElevation, "")
        '          W/2 ~W/2
        '①----⑥----⑧----⑦
        dXOffset = dStartOffsetN1 + dDrainOffset * data.dFlip + (dSlopeWidth / 2) * data.dFlip
        dYElevation = dStartElevationN1 - dSlopeDepth + dDrainHeight
        iPoint(10) = iPoints.Add(dXOffset - data.oRwyState.CurrentSubassemblyOffset, dYElevation, "")
        '       0.09
        '①----⑥----⑧----⑦
        dXOffset = dStartOffsetN1 + dDrainOffset * data.dFlip + (0.09) * data.dFlip
        dYElevation = dStartElevationN1 - dSlopeDepth + dDrainHeight
        iPoint(11) = iPoints.Add(dXOffset - data.oRwyState.CurrentSubassemblyOffset, dYElevation, "")
        '       0.09 0.07
        '①----⑥---⑨---⑧----⑦
        dXOffset = dStartOffsetN1 + dDrainOffset * data.dFlip + (0.07) * data.dFlip
        dYElevation = dStartElevationN1 - dSlopeDepth + 0.02 + dDrainHeight
        iPoint(12) = iPoints.Add(dXOffset - data.oRwyState.CurrentSubassemblyOffset, dYElevation, "")
        dXOffset = dStartOffsetN1 + dDrainOffset * data.dFlip + 0.05 * data.dFlip
        dYElevation = dStartElevationN1 + dDrainHeight
        iPoint(13) = iPoints.Add(dXOffset - data.oRwyState.CurrentSubassemblyOffset, dYElevation, "")
        ' Links are added only after all 13 points exist. AddBasinLink reads iPoint indexes 1 to
        ' 13, and element 0 stays unset.
        AddBasinLink(data, iPoint, sPoint)
        ePoint = iPoint(6)
    End Sub

    ''' <summary>
    ''' Adds 14 links without codes to data.oRwyState.Links. The first joins sPoint to point 1, the
    ''' next twelve join each point to the following one up to 13, and the last joins 13 back to 1
    ''' to close the outline. oPoints must hold points at indexes 1 to 13.
    ''' </summary>
    Public Shared Sub AddBasinLink(ByRef data As BenchJPData, ByVal oPoints As Autodesk.Civil.DatabaseServices.Point(), ByVal sPoint As Autodesk.Civil.DatabaseServices.Point)
        Dim iPoints1(1) As Autodesk.Civil.DatabaseServices.Point
        Dim iLinks1(1) As Autodesk.Civil.DatabaseServices.Link
        Dim iLinks(13) As Autodesk.Civil.DatabaseServices.Link
        Dim oLinks As Autodesk.Civil.DatabaseServices.LinkCollection
        oLinks = data.oRwyState.Links
        iPoints1(0) = sPoint
        iPoints1(1) = oPoints(1)
        iLinks(0) = oLinks.Add(iPoints1, "")
        iPoints1(0) = oPoints(1)
        iPoints1(1) = oPoints(2)
        iLinks(1) = oLinks.Add(iPoints1, "")
        iPoints1(0) = oPoints(2)
        iPoints1(1) = oPoints(3)
        iLinks(2) = oLinks.Add(iPoints1, "")
        iPoints1(0) = oPoints(3)
        iPoints1(1) = oPoints(4)
        iLinks(3) = oLinks.Add(iPoints1, "")
        iPoints1(0) = oPoints(4)
        iPoints1(1) = oPoints(5)
        iLinks(4) = oLinks.Add(iPoints1, "")
        iPoints1(0) = oPoints(5)
        iPoints1(1) = oPoints(6)
        iLinks(5) = oLinks.Add(iPoints1, "")
        iPoints1(0) = oPoints(6)
        iPoints1(1) = oPoints(7)
        iLinks(6) = oLinks.Add(iPoints1, "")
        iPoints1(0) = oPoints(7)
        iPoints1(1) = oPoints(8)
        iLinks(7) = oLinks.Add(iPoints1, "")
        iPoints1(0) = oPoints(8)
        iPoints1(1) = oPoints(9)
        iLinks(8) = oLinks.Add(iPoints1, "")
        iPoints1(0) = oPoints(9)
        iPoints1(1) = oPoints(10)
        iLinks(9) = oLinks.Add(iPoints1, "")
        iPoints1(0) = oPoints(10)
        iPoints1(1) = oPoints(11)
        iLinks(10) = oLinks.Add(iPoints1, "")
        iPoints1(0) = oPoints(11)
        iPoints1(1) = oPoints(12)
        iLinks(11) = oLinks.Add(iPoints1, "")
        iPoints1(0) = oPoints(12)
        iPoints1(1) = oPoints(13)
        iLinks(12) = oLinks.Add(iPoints1, "")
        iPoints1(0) = oPoints(13)
        iPoints1(1) = oPoints(1)
        iLinks(13) = oLinks.Add(iPoints1, "")
    End Sub

    ''' <summary>
    ''' Returns the ground elevation minus the current corridor elevation at offset Xrow -
    ''' dRowOffset * dFlip on the current station, the same boundary GetSkipFlag compares against.
    ''' Xrow -10.5, dRowOffset 0.5 and dFlip -1 give offset -10, and ground at 102.3 with a current
    ''' elevation of 100 returns 2.3.
    ''' </summary>
    Public Shared Function GetOffSetPointY(ByRef data As BenchJPData) As Double
        ' Any exception in these steps is caught and dropped, and the function then returns 0, the
        ' Double default.
        Try
            Dim oTransaction As Autodesk.AutoCAD.DatabaseServices.TransactionManager
            Dim oSurface As Autodesk.Civil.DatabaseServices.Surface
            Dim oAlignment As Autodesk.Civil.DatabaseServices.Alignment
            Dim oPointX As Double
            Dim oPointY As Double
            Dim dWorkOffset As Double
            dWorkOffset = data.Xrow - data.dRowOffset * data.dFlip
            oTransaction = Autodesk.AutoCAD.DatabaseServices.HostApplicationServices.WorkingDatabase.TransactionManager
            ' GetObject through the working database's TransactionManager opens the surface and
            ' alignment read-only, which needs a transaction already running.
            oSurface = oTransaction.GetObject(data.oTargetDTMID, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
            oAlignment = oTransaction.GetObject(data.oAlignmentID, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
            ' Converts the station and offset to world X and Y along the alignment, then samples
            ' the surface elevation there.
            oAlignment.PointLocation(data.oRwyState.CurrentStation, dWorkOffset, oPointX, oPointY)
            GetOffSetPointY = oSurface.FindElevationAtXY(oPointX, oPointY) - data.oRwyState.CurrentElevation
        Catch ex As Exception

        End Try


    End Function

End Class
