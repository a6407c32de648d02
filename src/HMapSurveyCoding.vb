' Applies survey code lists to point blocks in an AutoCAD drawing: it finds and loads
' semicolon-separated code definitions, then turns each point's code string into symbol changes or
' polylines. readConfigFile parses a file into CodeDefItem objects and keeps the last good result
' in shared fields. getNextCode reads those shared fields, so a successful read must come before
' any decoding. doPointDraw and doLineDraw walk the points in the key order of their SortedList.
' They peel codes off the front of each point's code string one by one: doPointDraw changes or
' erases point blocks, while doLineDraw collects vertices into polylines that are added to model
' space as one group at the end.
Imports System.Collections.Generic
Imports System.Linq
Imports System.IO

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Imports Alg = TORTERIO.TORTERIOTools.General
Imports MsgBsc = TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports ACAD = TORTERIO.TORTERIOAcadConn
Imports ACTools = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools

''' <summary>
''' Shared entry points for code-list handling, with the nested CodeDefItem class that holds one
''' parsed definition line and the shared cache of the loaded list.
''' </summary>
Public Class HMapSurveyCoding
    ''' <summary>
    ''' Folder of the code lists, relative to the application path setting; getConfigDirName joins
    ''' the two.
    ''' </summary>
    Private Const pConfigDirName As String = "HMapNET/HMapCodeLists"
    Private Const pConfigFileExtensionFilter As String = "*.csv"

    Friend Const HMapSurveyCodingEnabled As Boolean = True

    ''' <summary>
    ''' Returns the bare names (no folder) of the *.csv files directly in the code-list folder, as
    ''' an unkeyed, 1-based VB Collection. Returns Nothing, not an empty collection, when the folder
    ''' is missing or holds no matching file.
    ''' </summary>
    Friend Shared Function getConfigFiles() As Microsoft.VisualBasic.Collection
        Dim sConfigFiles As Microsoft.VisualBasic.Collection = New Microsoft.VisualBasic.Collection
        Dim sConfigPath As String = getConfigDirName()
        Dim sConfigFileNames As Collections.ObjectModel.ReadOnlyCollection(Of String)
        Dim sConfigFileName As String

        With My.Computer.FileSystem
            If .DirectoryExists(sConfigPath) Then
                ' Top-level search only: code lists in subfolders are never offered.
                sConfigFileNames = .GetFiles(sConfigPath, FileIO.SearchOption.SearchTopLevelOnly, pConfigFileExtensionFilter)
                If sConfigFileNames IsNot Nothing AndAlso sConfigFileNames.Count > 0 Then
                    For Each sConfigFileName In sConfigFileNames
                        Dim sConfigFileInfo As IO.FileSystemInfo = .GetFileInfo(sConfigFileName)
                        ' Only the file name is kept; getConfigFullFileName rebuilds the full path
                        ' from it.
                        sConfigFiles.Add(sConfigFileInfo.Name, Nothing, Nothing, Nothing)
                    Next
                End If
            End If
        End With
        ' An empty result becomes Nothing, so callers must test for Nothing rather than for a zero
        ' count.
        If sConfigFiles Is Nothing OrElse sConfigFiles.Count = 0 Then sConfigFiles = Nothing
        Return sConfigFiles
    End Function

    ''' <summary>
    ''' Builds the path only; whether the folder exists is checked by the callers.
    ''' </summary>
    Friend Shared Function getConfigDirName() As String
        With My.Computer.FileSystem
            Return .CombinePath(My.Settings.TORTERIOAcadAppsPath, pConfigDirName)
        End With
    End Function

    ''' <summary>
    ''' ConfigName is expected to be a bare file name such as those returned by getConfigFiles.
    ''' </summary>
    Friend Shared Function getConfigFullFileName(ConfigName As String) As String
        With My.Computer.FileSystem
            Return .CombinePath(getConfigDirName(), ConfigName)
        End With
    End Function

    ''' <summary>
    ''' Returns Nothing if the file does not exist. Otherwise it returns whatever readConfigFile
    ''' gives back: the cached list, a freshly parsed one, or Nothing if no valid line was found.
    ''' ReRead forces a new parse.
    ''' </summary>
    Friend Shared Function getConfigItems(ConfigName As String, ShowErrMsgDialog As Boolean, ReRead As Boolean) As SortedList(Of String, CodeDefItem)
        Dim sFullFileName As String
        Dim sCodeDefItems As SortedList(Of String, CodeDefItem) = Nothing

        sFullFileName = getConfigFullFileName(ConfigName)

        With My.Computer.FileSystem
            If .FileExists(sFullFileName) Then
                sCodeDefItems = CodeDefItem.readConfigFile(sFullFileName, ShowErrMsgDialog, ReRead)
            End If
        End With

        Return sCodeDefItems
    End Function

    ''' <summary>
    ''' Applies the symbol part of each matching code to every point. Returns True once any code's
    ''' handling has run without an exception, and False when a guard fails. When a code uses
    ''' following points as references (PNEXT, PNEXT2, PNEXT2A), those points are not decoded
    ''' themselves and may be erased.
    ''' </summary>
    Friend Shared Function doPointDraw(ByRef AcadDocDB As Database, ByRef TrAct As Transaction, ByRef ConfigItems As SortedList(Of String, CodeDefItem), ByRef HMapPnts As SortedList(Of String, HMapObjects.HMapBlock)) As Boolean
        doPointDraw = False

        If AcadDocDB Is Nothing Then
            MsgBsc.MessageAdd("AcadDocDB is Nothing", "TORTERIO.HMap.HMapSurveyCoding.doPointDraw", Nothing, MsgBsc.MsgTypes.Error, False, Nothing)
        ElseIf TrAct Is Nothing Then
            MsgBsc.MessageAdd("Acad-TransAction is Nothing", "TORTERIO.HMap.HMapSurveyCoding.doPointDraw", Nothing, MsgBsc.MsgTypes.Error, False, Nothing)
        ElseIf ConfigItems Is Nothing OrElse ConfigItems.Count = 0 Then
            MsgBsc.MessageAdd("No CodeDefItems", "TORTERIO.HMap.HMapSurveyCoding.doPointDraw", Nothing, MsgBsc.MsgTypes.Error, False, Nothing)
        ElseIf HMapPnts Is Nothing OrElse HMapPnts.Count = 0 Then
            MsgBsc.MessageAdd("No HMap-Points", "TORTERIO.HMap.HMapSurveyCoding.doPointDraw", Nothing, MsgBsc.MsgTypes.Error, False, Nothing)
        Else
            ' Number of points on which at least one code changed something; reported on the
            ' command line at the end.
            Dim sHMapPntsCount As Integer = 0
            ' How many of the next points still have to be skipped; set through the ByRef
            ' nextPntsUsed of doPointHandling and counted down once per skipped point.
            Dim sNextDelPnts As Integer = 0
            ' Decides whether the skipped reference points are erased; it is set again after every
            ' handled code.
            Dim sAPntToDraw As Boolean = True
            Dim sEin As CodeDefItem
            ' Iterates in the key order of the SortedList, which is the same order doPointHandling
            ' uses to find "the next point" by position.
            For Each sObj In HMapPnts
                Dim syKvp As KeyValuePair(Of String, HMapObjects.HMapBlock) = sObj
                Dim syPnt As HMapObjects.HMapBlock = syKvp.Value
                ' Points inside a skip window are never decoded, even if they carry codes of their
                ' own.
                If sNextDelPnts <= 0 Then
                    Dim sCodes As String = syPnt.LCodeInternal.Trim
                    ' When the selected code list's file name contains "SYNOVEL" in any case,
                    ' codes come from CodeInternal instead of LCodeInternal.
                    If HMapLoad.HMapMainUI.COMB_SurveyCodingFileName.Text.ToUpper.Contains("SYNOVEL") Then
                        sCodes = syPnt.CodeInternal.Trim
                    End If
                    Dim sAPntDrawn As Boolean = False
                    ' Each pass removes one matched code from the front of the string, so a string
                    ' such as "AB5" is handled as several codes in turn.
                    Do While sCodes.Length > 0
                        ' Returns the definition whose code is a prefix of the rest of the string,
                        ' or Nothing when no prefix matches; it searches the shared cache, not
                        ' ConfigItems.
                        sEin = CodeDefItem.getNextCode(sCodes)
                        If sEin IsNot Nothing Then
                            Try
                                ' doPointHandling resets the skip count to 0 before setting it.
                                ' With several codes on one point, the last code decides: if "A"
                                ' consumes one point and the following "B" consumes none, the
                                ' count ends at 0.
                                If sEin.doPointHandling(TrAct, syPnt, HMapPnts, sNextDelPnts) Then
                                    sAPntDrawn = True
                                    ' Reference points are erased only when some were consumed and
                                    ' the code does not keep the original symbol. For example,
                                    ' PNEXT2 with SymbHoldOrig off sets the count to 2, and both
                                    ' following points are then erased.
                                    sAPntToDraw = (sNextDelPnts > 0 AndAlso Not sEin.SymbHoldOrig)
                                Else
                                    ' A code that changed nothing also reported 0 reference
                                    ' points, so no point will be skipped after it.
                                    sAPntToDraw = False
                                End If
                                ' Set even when the handling changed nothing; only an exception
                                ' leaves the result False.
                                doPointDraw = True
                            Catch ex As Exception
                                ' The error is logged with the block handle in hex. Decoding then
                                ' goes on, because the code is still cut off the string below.
                                MsgBsc.MessageAdd("Fehler bei Code'" & sEin.Code & "' und AutoCAD-Element (Handle: &h'" & Hex(syPnt.ObjID.Handle.Value) & "')", "TORTERIO.HMap.HMapSurveyCoding.doPointDraw", ex, MsgBsc.MsgTypes.Error, False, Nothing)
                            End Try
                            ' Mid is 1-based, so this drops exactly the matched code: "LS5" with
                            ' code "LS" leaves "5".
                            sCodes = Mid(sCodes, sEin.Code.Length + 1)
                        Else
                            ' The whole unmatched remainder is reported and dropped, while codes
                            ' already applied to this point stay in effect. A space between two
                            ' codes also ends up here, because definition codes are trimmed and
                            ' can never match a leading blank.
                            MsgBsc.MessageAdd("für Code '" & sCodes & "' keine Zeile in ConfigFile enthalten/gefunden", "TORTERIO.HMap.HMapSurveyCoding.doPointDraw", Nothing, MsgBsc.MsgTypes.Error, False, Nothing)
                            sCodes = ""
                        End If
                    Loop
                    If sAPntDrawn Then
                        sHMapPntsCount += 1
                    End If
                Else
                    ' The skipped point's block reference is opened for write in the caller's
                    ' transaction and erased.
                    If sAPntToDraw Then
                        TrAct.GetObject(syPnt.ObjID, OpenMode.ForWrite).Erase()
                    End If
                    sNextDelPnts -= 1
                End If
            Next
            ' The count covers only the points that were changed, not the skipped or unchanged
            ' ones.
            ACAD.TORTERIOAcConn.AcSendMessage(vbNewLine & CStr(sHMapPntsCount) & " Punkte geprüft/bearbeitet", True, True, True)
        End If
    End Function


    ''' <summary>
    ''' Builds polylines from line codes. Open polylines wait in sPolys under "TORTERIOKey_" &amp;
    ''' code (plus index) and finished ones in sNewPolys. All of them are appended to model space
    ''' and grouped at the end. Unlike doPointDraw, this always reads LCodeInternal.
    ''' </summary>
    Friend Shared Function doLineDraw(ByRef AcadDocDB As Database, ByRef TrAct As Transaction, ByRef ConfigItems As SortedList(Of String, CodeDefItem), ByRef HMapPnts As SortedList(Of String, HMapObjects.HMapBlock)) As Boolean
        ' Returns True as soon as all guards pass, whether or not any polyline is drawn.
        doLineDraw = False

        If AcadDocDB Is Nothing Then
            MsgBsc.MessageAdd("AcadDocDB is Nothing", "TORTERIO.HMap.HMapSurveyCoding.doLineDraw", Nothing, MsgBsc.MsgTypes.Error, False, Nothing)
        ElseIf TrAct Is Nothing Then
            MsgBsc.MessageAdd("Acad-TransAction is Nothing", "TORTERIO.HMap.HMapSurveyCoding.doLineDraw", Nothing, MsgBsc.MsgTypes.Error, False, Nothing)
        ElseIf ConfigItems Is Nothing OrElse ConfigItems.Count = 0 Then
            MsgBsc.MessageAdd("No CodeDefItems", "TORTERIO.HMap.HMapSurveyCoding.doLineDraw", Nothing, MsgBsc.MsgTypes.Error, False, Nothing)
        ElseIf HMapPnts Is Nothing OrElse HMapPnts.Count = 0 Then
            MsgBsc.MessageAdd("No HMap-Points", "TORTERIO.HMap.HMapSurveyCoding.doLineDraw", Nothing, MsgBsc.MsgTypes.Error, False, Nothing)
        Else
            doLineDraw = True

            Dim sLastPntNr As Integer = 0
            Dim sPntsIter As IEnumerator = HMapPnts.GetEnumerator
            ' Open polylines, keyed "TORTERIOKey_" plus the code and optional index. A VB
            ' Collection compares keys without regard to case and throws on a duplicate key, so
            ' each key can hold only one open polyline.
            Dim sPolys As Microsoft.VisualBasic.Collection = New Microsoft.VisualBasic.Collection
            ' Finished polylines. They are not yet in the database; they are appended and grouped
            ' after all points are read.
            Dim sNewPolys As DBObjectCollection = New DBObjectCollection
            ' Key suffix of the open polyline that the current point has matched. It is cleared
            ' for every point, so end codes can only reach a polyline named by a code on the same
            ' point.
            Dim sCodeIndexed As String = ""

            Do While sPntsIter.MoveNext
                sCodeIndexed = ""
                Dim sObj = sPntsIter.Current
                Dim sKvp As KeyValuePair(Of String, HMapObjects.HMapBlock) = sObj
                Dim sPnt As HMapObjects.HMapBlock = sKvp.Value
                Dim sCodes As String = sPnt.LCodeInternal.Trim
                Dim sEin As CodeDefItem
                ' Points without a line code add no vertex and leave every open polyline
                ' untouched.
                If sCodes.Length > 0 Then
                    Do While sCodes.Length > 0
                        sEin = CodeDefItem.getNextCode(sCodes)
                        If sEin IsNot Nothing Then
                            'Die Kodes können Indexed durchgeführt werden, z.B. PSTART3: der Polyline mit Index '3' wird bearbeitet. Idx darf n i c h t über Index 9 gehen!
                            sCodes = Mid(sCodes, sEin.Code.Length + 1)
                            ' Looks at the following code without consuming it. It serves both for
                            ' the index check just below and for the PLINEEND check that stops a
                            ' start code from opening a polyline.
                            Dim sEin2 As CodeDefItem = CodeDefItem.getNextCode(sCodes)
                            Dim sCode As String = sEin.Code
                            ' A PLINEINDEX code directly after a line code appends its parameter
                            ' to the key. This lets several polylines with the same code stay open
                            ' at once: code "L" followed by an index code with parameter "3" uses
                            ' "TORTERIOKey_L3". Only one index code is consumed per code.
                            If sEin2 IsNot Nothing AndAlso sEin2.LineCommandIsForIndex Then
                                ' The index parameter is upper-cased before it becomes part of the
                                ' key.
                                sCode += sEin2.LineCommandParameter.ToUpper
                                sCodes = Mid(sCodes, sEin2.Code.Length + 1)
                                sCodeIndexed = sCode
                            End If
                            Dim sPoly As Polyline = Nothing
                            ' End codes look the polyline up by sCodeIndexed rather than by their
                            ' own code. For codes "L" then "E" on one point, "L" finds the open
                            ' "TORTERIOKey_L" and sets the suffix to "L", so "E" ends that
                            ' polyline. An end code with no earlier match looks up "TORTERIOKey_",
                            ' which is never stored because every code is non-empty.
                            If sEin.LineCommandIsForEnd Then
                                If sPolys.Contains("TORTERIOKey_" & sCodeIndexed) Then 'gehört End nicht zum HMap-aktuellen Punkt, so ist CodeIndexed = "" 
                                    sPoly = sPolys.Item("TORTERIOKey_" & sCodeIndexed)
                                Else
                                    sCodeIndexed = ""
                                End If
                            Else
                                ' Other codes look the polyline up by their own code, including
                                ' any index, and record the suffix for an end code that may follow
                                ' on the same point.
                                If sPolys.Contains("TORTERIOKey_" & sCode) Then
                                    sPoly = sPolys.Item("TORTERIOKey_" & sCode)
                                    sCodeIndexed = sCode
                                Else
                                    sCodeIndexed = ""
                                End If
                            End If
                            ' ECHOMSG writes its parameter to the message log as an error entry
                            ' and otherwise acts as a plain continuation vertex for an open
                            ' polyline.
                            If sEin.LineCommand = "ECHOMSG" Then
                                If sEin.LineCommandParameter.Length > 0 Then
                                    MsgBsc.MessageAdd("Msg von CodeDefFile: " & sEin.LineCommandParameter, "TORTERIO.HMap.HMapSurveyCoding.doLineDraw", Nothing, MsgBsc.MsgTypes.Error, False, Nothing)
                                End If
                                If sPoly IsNot Nothing Then addVertexToPoly(sPoly, sPnt.PntX, sPnt.PntY)
                            ElseIf sPoly IsNot Nothing AndAlso sEin.LineCommandIsForEnd Then
                                addVertexToPoly(sPoly, sPnt.PntX, sPnt.PntY)
                                ' PLINETOPNT1 closes the polyline back to its first vertex;
                                ' PLINEEND leaves it open.
                                If sEin.LineCommand = "PLINETOPNT1" Then
                                    sPoly.Closed = True
                                Else
                                End If
                                ' Removed under the same key it was fetched with, so that key is
                                ' free for the next start of this code.
                                sPolys.Remove("TORTERIOKey_" & sCodeIndexed)
                                sNewPolys.Add(sPoly)
                                sPoly = Nothing
                            ElseIf sPoly IsNot Nothing AndAlso sEin.LineCommand = "PLINESTART" Then
                                addVertexToPoly(sPoly, sPnt.PntX, sPnt.PntY)
                                sPolys.Remove("TORTERIOKey_" & sCode)
                                sNewPolys.Add(sPoly)
                                sPoly = Nothing
                                sPoly = New Polyline
                                If sEin.LineLayer.Length > 0 Then
                                    ' The layer is assigned only if the returned id is valid and
                                    ' not erased; otherwise the polyline keeps its default layer.
                                    Dim sNeuerLayerID As ObjectId = ACTools.createLayer(TrAct, AcadDocDB, sEin.LineLayer, 7, -1, 0, "", True, True, 0)
                                    If sNeuerLayerID.IsValid AndAlso Not sNeuerLayerID.IsErased Then
                                        sPoly.LayerId = sNeuerLayerID
                                    Else
                                    End If
                                Else
                                End If
                                addVertexToPoly(sPoly, sPnt.PntX, sPnt.PntY)
                                sPolys.Add(sPoly, "TORTERIOKey_" & sCode)
                            ElseIf sPoly IsNot Nothing AndAlso sEin.LineLayer.Length > 0 AndAlso sEin.LineLayer <> sPoly.Layer AndAlso sEin.LineCommand = "PLINESTARTCONTINUE" Then
                                addVertexToPoly(sPoly, sPnt.PntX, sPnt.PntY)
                                sPolys.Remove("TORTERIOKey_" & sCode)
                                sNewPolys.Add(sPoly)
                                sPoly = Nothing
                                sPoly = New Polyline
                                If sEin.LineLayer.Length > 0 Then
                                    Dim sNeuerLayerID As ObjectId = ACTools.createLayer(TrAct, AcadDocDB, sEin.LineLayer, 7, -1, 0, "", True, True, 0)
                                    If sNeuerLayerID.IsValid AndAlso Not sNeuerLayerID.IsErased Then
                                        sPoly.LayerId = sNeuerLayerID
                                    Else
                                    End If
                                Else
                                End If
                                addVertexToPoly(sPoly, sPnt.PntX, sPnt.PntY)
                                sPolys.Add(sPoly, "TORTERIOKey_" & sCode)
                            ElseIf sPoly IsNot Nothing AndAlso sEin.LineLayer.Length > 0 AndAlso sEin.LineLayer = sPoly.Layer AndAlso sEin.LineCommand = "PLINESTARTCONTINUE" Then
                                addVertexToPoly(sPoly, sPnt.PntX, sPnt.PntY)
                            ElseIf sPoly Is Nothing AndAlso (sEin.LineCommand = "PLINESTART" OrElse sEin.LineCommand = "PLINESTARTCONTINUE") AndAlso (sEin2 Is Nothing OrElse sEin2.LineCommand <> "PLINEEND") Then
                                sPoly = New Polyline
                                If sEin.LineLayer.Length > 0 Then
                                    Dim sNeuerLayerID As ObjectId = ACTools.createLayer(TrAct, AcadDocDB, sEin.LineLayer, 7, -1, 0, "", True, True, 0)
                                    If sNeuerLayerID.IsValid AndAlso Not sNeuerLayerID.IsErased Then
                                        sPoly.LayerId = sNeuerLayerID
                                    Else
                                    End If
                                Else
                                End If
                                addVertexToPoly(sPoly, sPnt.PntX, sPnt.PntY)
                                ' Stored under the code plus any index, so "L" and "L3" are
                                ' separate open polylines.
                                sPolys.Add(sPoly, "TORTERIOKey_" & sCode)
                            Else
                                ' All other cases are only reported if the definition carries a
                                ' line parameter; otherwise the code is ignored silently for line
                                ' drawing.
                                If sEin.LineCommandParameter.Trim.Length > 0 Then MsgBsc.MessageAdd("Für Kodierung '" & sPnt.LCodeInternal & "' keine Zeichnungsfunktion gefunden (tPoly war " & (sPoly IsNot Nothing).ToString & ")", "TORTERIO.HMap.HMapSurveyCoding.doLineDraw", Nothing, MsgBsc.MsgTypes.Error, False, Nothing)
                            End If
                        ElseIf sEin IsNot Nothing AndAlso sEin.LineCommand.ToUpper = "PLINESTARTINDEXED" Then
                            sCodes = Mid(sCodes, sEin.Code.Length + 1)
                            'CodeIndexed- -> ist arbeiten nur im aktuellen Punkt. Alles Steuerungen auf anderen Punkt sind mit Code ohne Index ausgeführt
                        Else
                            ' Unknown remainders are reported once and dropped, exactly as in
                            ' doPointDraw.
                            MsgBsc.MessageAdd("Für Code '" & sCodes & "' keine Zeile in ConfigFile enthalten/gefunden", "TORTERIO.HMap.HMapSurveyCoding.doLineDraw", Nothing, MsgBsc.MsgTypes.Error, False, Nothing)
                            sCodes = ""
                        End If
                    Loop
                Else


                End If
            Loop

            ' Polylines still open after the last point are finished as well, so a missing end
            ' code still draws the line.
            If sPolys IsNot Nothing AndAlso sPolys.Count > 0 Then
                For Each sPoly As Polyline In sPolys
                    sNewPolys.Add(sPoly)
                Next
            End If
            If sNewPolys IsNot Nothing AndAlso sNewPolys.Count > 0 Then
                Dim sModSpc As BlockTableRecord = ACTools.getModelSpace(TrAct, AcadDocDB, OpenMode.ForWrite)
                ' A selectable group whose description contains the current date; all polylines of
                ' this run go into it.
                Dim sLinesGroup As Group = New Group("Kodierte Aufnahme HMap " & Format(Now, "yyyy-MM-dd"), True)
                Dim sGroupDict As DBDictionary = ACTools.getObjectByObjectID(TrAct, AcadDocDB.GroupDictionaryId, OpenMode.ForWrite)
                ' The dictionary key is a timestamp down to ten-thousandths of a second (18
                ' digits), so repeated runs create separate groups.
                Dim sGroupId As ObjectId = sGroupDict.SetAt(Format(Now, "yyyyMMddHHmmssffff"), sLinesGroup)
                ' The group is registered with the transaction right after it is placed in the
                ' group dictionary, before any entity is appended to it.
                TrAct.AddNewlyCreatedDBObject(sLinesGroup, True)

                Dim sGroupColl As ObjectIdCollection = New ObjectIdCollection
                For Each sPolyLine As Polyline In sNewPolys
                    ' Appending to model space gives the polyline its ObjectId. This has to happen
                    ' before the id is collected for the group, or a null id would be added.
                    sModSpc.AppendEntity(sPolyLine)
                    TrAct.AddNewlyCreatedDBObject(sPolyLine, True)
                    sGroupColl.Add(sPolyLine.ObjectId)
                    sPolyLine = Nothing
                Next
                ' All ids are appended to the group at once, after every polyline is in the
                ' database.
                If sGroupColl.Count > 0 Then sLinesGroup.Append(sGroupColl)
            End If


        End If
    End Function

    ''' <summary>
    ''' Appends a 2D vertex with zero bulge and width, ignoring any height. A point closer than
    ''' 0.0001 to the last vertex is skipped, so a point coded as both end and start gives no
    ''' zero-length segment. For example, with a last vertex at (10, 5), a new point at (10,
    ''' 5.00005) is 0.00005 away and is not added.
    ''' </summary>
    Private Shared Sub addVertexToPoly(ByRef Poly As Polyline, X As Double, Y As Double)
        Dim sPixelKoordWorkPt2d As Point2d = New Point2d(X, Y)
        If Poly.NumberOfVertices = 0 Then
            Poly.AddVertexAt(0, sPixelKoordWorkPt2d, 0, 0, 0)
        Else
            If Poly.GetPoint2dAt(Poly.NumberOfVertices - 1).GetDistanceTo(sPixelKoordWorkPt2d) > 0.0001 Then
                Poly.AddVertexAt(Poly.NumberOfVertices, sPixelKoordWorkPt2d, 0, 0, 0)
            End If
        End If

    End Sub

    ''' <summary>
    ''' One line of a code list. The instance holds the symbol and line settings for a single code,
    ''' while the shared fields hold the last loaded list and its set of order groups, which every
    ''' lookup uses.
    ''' </summary>
    Public Class CodeDefItem

        Private Const FieldsSep As String = ";"
        Private Const LineIgnoreChar As String = "#"
        ''' <summary>
        ''' The constructor rejects lines whose highest field index is below this value, that is,
        ''' lines with fewer than 23 fields. Field 0 is never read. Without the SYMBHOLDORIG column
        ''' the last field read is index 22 (Description). With that column every later field shifts
        ''' by one, so Description is index 23 and a line needs 24 fields.
        ''' </summary>
        Private Const FieldsCount As Integer = 22

        Private pCode As String
        Private pCodeOrder As String
        Private pSymbCommand As String
        Private pSymbCommandParameter As String
        Private pSymbName As String
        Private pSymbHoldOrig As Boolean
        ''' <summary>
        ''' Shared, and set by readConfigFile before any line of a file is parsed; it decides
        ''' whether field 6 is read as the hold-original flag. Items built outside readConfigFile
        ''' use the value left by the last read.
        ''' </summary>
        Private Shared pSymbHoldOrigExists As Boolean = False
        Private pSymbLayer As String
        Private pSymbScale As Double
        Private pSymbScaleFunction As String
        Private pSymbRot As Double
        Private pSymbRotFunction As String
        Private pLineCommand As String
        Private pLineCommandParameter As String
        Private pLineLayer As String
        Private pPolygonCommand As String
        Private pPolygonParameter As String
        Private pPolygonLayer As String
        Private pPolygonFillType As String
        Private pPolygonFillScale As Double
        Private pPolygonFillScaleFunction As String
        Private pPolygonFillRot As Double
        Private pPolygonFillRotFunction As String
        Private pDescription As String

        ''' <summary>
        ''' Last successfully read list, keyed by the Key property; getNextCode searches this list.
        ''' </summary>
        Private Shared pCodeDefItems As SortedList(Of String, CodeDefItem) = Nothing
        ''' <summary>
        ''' File name stored with the cached list; readConfigFile compares it to decide whether to
        ''' parse again.
        ''' </summary>
        Private Shared pCodeDefItemsFileName As String = ""
        ''' <summary>
        ''' Every order group seen so far, stored with its "TORTERIOKey_" prefix. It is filled by
        ''' the constructor and only emptied by myFinalize, so it grows across reads of different
        ''' files.
        ''' </summary>
        Private Shared pCodeDefSortItems As SortedList(Of String, String) = Nothing

        ''' <summary>
        ''' Starts with neutral defaults: scale 1 and rotation 0 count as "no change" in
        ''' doPointHandling. A blank line yields an item with an empty code, which isValid rejects
        ''' without an error. A short line or a failing field read throws, with the column index in
        ''' the message.
        ''' </summary>
        Public Sub New(InputLine As String)
            pCode = ""
            pCodeOrder = ""
            pSymbCommand = ""
            pSymbCommandParameter = ""
            pSymbName = ""
            pSymbHoldOrig = False
            pSymbLayer = ""
            pSymbScale = 1
            pSymbScaleFunction = ""
            pSymbRot = 0
            pSymbRotFunction = ""
            pLineCommand = ""
            pLineCommandParameter = ""
            pLineLayer = ""
            pPolygonCommand = ""
            pPolygonParameter = ""
            pPolygonLayer = ""
            pPolygonFillType = ""
            pPolygonFillScale = 1
            pPolygonFillScaleFunction = ""
            pPolygonFillRot = 0
            pPolygonFillRotFunction = ""
            pDescription = ""

            Dim sLineFields() As String = {}
            Dim sContinue As Boolean = True

            ' Blank or whitespace-only lines skip all parsing, so they neither throw nor register
            ' an order group.
            If sContinue Then If InputLine Is Nothing OrElse InputLine.Trim.Length = 0 Then sContinue = False
            If sContinue Then
                sLineFields = Split(InputLine, FieldsSep)
                If sLineFields.GetUpperBound(0) < FieldsCount Then Throw New Exception("Zeile aus ConfigFile unvollständig")
            End If

            If sContinue Then
                Dim sFieldsPos As Integer = 1
                Try
                    pCode = sLineFields(sFieldsPos).Trim
                    sFieldsPos += 1
                    ' The order value is upper-cased; it becomes the sort group that decides which
                    ' definitions getNextCode tries first.
                    pCodeOrder = sLineFields(sFieldsPos).Trim.ToUpper
                    sFieldsPos += 1
                    pSymbCommand = sLineFields(sFieldsPos).Trim
                    sFieldsPos += 1
                    pSymbCommandParameter = sLineFields(sFieldsPos).Trim
                    sFieldsPos += 1
                    pSymbName = sLineFields(sFieldsPos).Trim
                    sFieldsPos += 1
                    If pSymbHoldOrigExists Then
                        ' Val reads leading digits only: "1" or "2" gives True, while "0", blank
                        ' or text gives False.
                        pSymbHoldOrig = Val(sLineFields(sFieldsPos).Trim) > 0
                        sFieldsPos += 1
                    End If
                    pSymbLayer = sLineFields(sFieldsPos).Trim
                    sFieldsPos += 1
                    ' Val always uses '.' as the decimal mark, so a decimal comma is replaced
                    ' first: "1,5" becomes 1.5. A blank field keeps the default of 1.
                    If sLineFields(sFieldsPos).Trim.Length > 0 Then pSymbScale = Val(sLineFields(sFieldsPos).Replace(",", "."))
                    sFieldsPos += 1
                    pSymbScaleFunction = sLineFields(sFieldsPos).Trim
                    sFieldsPos += 1
                    If sLineFields(sFieldsPos).Trim.Length > 0 Then pSymbRot = Val(sLineFields(sFieldsPos).Replace(",", "."))
                    sFieldsPos += 1
                    pSymbRotFunction = sLineFields(sFieldsPos).Trim
                    sFieldsPos += 1
                    pLineCommand = sLineFields(sFieldsPos).Trim
                    sFieldsPos += 1
                    pLineCommandParameter = sLineFields(sFieldsPos).Trim
                    sFieldsPos += 1
                    pLineLayer = sLineFields(sFieldsPos).Trim
                    sFieldsPos += 1
                    pPolygonCommand = sLineFields(sFieldsPos).Trim
                    sFieldsPos += 1
                    pPolygonParameter = sLineFields(sFieldsPos).Trim
                    sFieldsPos += 1
                    pPolygonLayer = sLineFields(sFieldsPos).Trim
                    sFieldsPos += 1
                    pPolygonFillType = sLineFields(sFieldsPos).Trim
                    sFieldsPos += 1
                    If sLineFields(sFieldsPos).Trim.Length > 0 Then pPolygonFillScale = Val(sLineFields(sFieldsPos).Replace(",", "."))
                    sFieldsPos += 1
                    pPolygonFillScaleFunction = sLineFields(sFieldsPos).Trim
                    sFieldsPos += 1
                    If sLineFields(sFieldsPos).Trim.Length > 0 Then pPolygonFillRot = Val(sLineFields(sFieldsPos).Replace(",", "."))
                    sFieldsPos += 1
                    pPolygonFillRotFunction = sLineFields(sFieldsPos).Trim
                    sFieldsPos += 1
                    pDescription = sLineFields(sFieldsPos).Trim
                    sFieldsPos += 1

                    ' Each order group is registered once. The sorted keys fix the order in which
                    ' getNextCode searches the groups; registration happens even if the line is
                    ' later rejected as invalid or as a duplicate.
                    If pCodeDefSortItems Is Nothing Then pCodeDefSortItems = New SortedList(Of String, String)
                    If Not pCodeDefSortItems.ContainsKey("TORTERIOKey_" & pCodeOrder) Then pCodeDefSortItems.Add("TORTERIOKey_" & pCodeOrder, "TORTERIOKey_" & pCodeOrder)
                Catch ex As Exception
                    ' sFieldsPos is the index being read when parsing failed; readConfigFile turns
                    ' this into a warning and skips the line.
                    Throw New Exception("Zeile aus ConfigFile fehlerhaft, Spalte " & sFieldsPos.ToString)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Clears the shared cache, its file name and the order groups, with all errors suppressed.
        ''' getNextCode needs these lists, so a new read must follow before any further decoding.
        ''' </summary>
        Public Sub myFinalize()
            On Error Resume Next
            If pCodeDefItems IsNot Nothing Then
                pCodeDefItems.Clear()
                pCodeDefItems = Nothing
            End If
            pCodeDefItemsFileName = ""
            If pCodeDefSortItems IsNot Nothing Then
                pCodeDefSortItems.Clear()
                pCodeDefSortItems = Nothing
            End If
            On Error GoTo 0
        End Sub

        Public ReadOnly Property Code As String
            Get
                Return pCode
            End Get
        End Property

        Public ReadOnly Property SymbHoldOrig As Boolean
            Get
                Return pSymbHoldOrig
            End Get
        End Property

        ''' <summary>
        ''' Sort key made of the order group and the upper-cased code: order "A" and code "ls" give
        ''' "TORTERIOKey_ATORTERIOKey_LS". Two lines with the same order and the same code, in any
        ''' case, produce the same key.
        ''' </summary>
        Public ReadOnly Property Key As String
            Get
                Return getKey("TORTERIOKey_" & pCodeOrder, pCode)
            End Get
        End Property

        ''' <summary>
        ''' A definition counts as valid only by its code; all other fields may be empty.
        ''' </summary>
        Public ReadOnly Property isValid As Boolean
            Get
                Dim sValueOK As Boolean = True
                sValueOK = sValueOK AndAlso pCode.Trim.Length > 0
                Return sValueOK
            End Get
        End Property

        ''' <summary>
        ''' Upper-cased, so the command comparisons in doLineDraw ignore case.
        ''' </summary>
        Public ReadOnly Property LineCommand As String
            Get
                Return pLineCommand.ToUpper
            End Get
        End Property

        Public ReadOnly Property LineCommandIsForIndex As Boolean
            Get
                Return pLineCommand.ToUpper = "PLINEINDEX"
            End Get
        End Property

        Public ReadOnly Property LineCommandIsForEnd As Boolean
            Get
                Return pLineCommand.ToUpper = "PLINETOPNT1" OrElse pLineCommand.ToUpper = "PLINEEND"
            End Get
        End Property

        Public ReadOnly Property LineCommandParameter As String
            Get
                Return pLineCommandParameter
            End Get
        End Property

        Public ReadOnly Property LineLayer As String
            Get
                Return pLineLayer
            End Get
        End Property

        ''' <summary>
        ''' Applies this definition's symbol settings to one point, in this order: name, layer,
        ''' fixed scale, scale function, rotation function, and then the height range. It works on
        ''' the point's cached data, which it loads first and saves back only if something changed.
        ''' It returns True on any change, and reports through nextPntsUsed how many following
        ''' points served as references (0, 1 or 2).
        ''' </summary>
        Public Function doPointHandling(ByRef TrAct As Transaction, ByRef HMapPnt As HMapObjects.HMapBlock, ByRef HMapPnts As SortedList(Of String, HMapObjects.HMapBlock), ByRef nextPntsUsed As Integer) As Boolean
            doPointHandling = False
            Dim sDefinitiveBelegung As Boolean = False
            ' Reset on every call, so a definition without a reference function always reports 0.
            nextPntsUsed = 0

            ' If the cache cannot be loaded, nothing is changed, an error is logged and the result
            ' is False.
            If HMapPnt.getCacheData(TrAct) Then
                Dim sBlkRefId As ObjectId = ObjectId.Null
                ' The height range starts at the point's own Z and is widened by the Z of every
                ' reference point used below.
                Dim sBlkRefMinZ As Double = HMapPnt.PntZ
                Dim sBlkRefMaxZ As Double = HMapPnt.PntZ

                ' Renames only when the new name differs, ignoring case.
                If pSymbName <> "" AndAlso pSymbName.ToUpper <> HMapPnt.Name.ToUpper Then
                    ' With hold-original set, a clone of the current block reference is appended
                    ' to model space before the point is renamed, so a copy with the old look
                    ' remains; HMapPnt.ObjID still refers to the original reference.
                    If pSymbHoldOrig Then
                        Dim sOldAcadId As ObjectId = HMapPnt.ObjID
                        Dim sOldAcadBlkRef As BlockReference = ACTools.getObjectByObjectID(TrAct, sOldAcadId, OpenMode.ForRead)
                        Dim sNewAcadBlkRef As BlockReference = sOldAcadBlkRef.Clone
                        Dim sModSpc As BlockTableRecord = ACTools.getModelSpace(TrAct, sOldAcadBlkRef.Database, OpenMode.ForWrite)
                        sModSpc.AppendEntity(sNewAcadBlkRef)
                        TrAct.AddNewlyCreatedDBObject(sNewAcadBlkRef, True)
                        HMapPnt.Name = pSymbName
                    Else
                        HMapPnt.Name = pSymbName
                    End If
                    doPointHandling = True
                End If

                If pSymbLayer <> "" AndAlso pSymbLayer.ToUpper <> HMapPnt.LayerName.ToUpper Then
                    ACTools.createLayer(TrAct, HMapPnt.ObjID.Database, pSymbLayer, 7, -1, 0, "", True, True, 0)
                    HMapPnt.LayerName = pSymbLayer
                    doPointHandling = True
                End If

                ' A fixed scale of 1 is the default and means "leave the scale alone".
                If pSymbScale <> 1 Then
                    Dim sAlterPunktMaßstabNeu As Double = HMapPnt.PntSymbScale
                    ' When the block is not tied to the plan scale, the value is used as is.
                    ' Otherwise it is multiplied by the drawing scale divided by 1000: a scale of
                    ' 2 at a drawing scale of 500 gives 2 × 0.5 = 1.
                    If HMapPnt.pBlock.ScaleToPlanscale = 0 Then
                        If pSymbScale <> sAlterPunktMaßstabNeu Then
                            HMapPnt.PntSymbScale = pSymbScale
                            doPointHandling = True
                        End If
                    Else
                        If pSymbScale * (AppGlobal.HMapDWGMassstab / 1000) <> sAlterPunktMaßstabNeu Then
                            HMapPnt.PntSymbScale = pSymbScale * (AppGlobal.HMapDWGMassstab / 1000)
                            doPointHandling = True
                        End If
                    End If
                End If

                If pSymbScaleFunction <> "" Then
                    ' PNEXT scales the symbol by the plan distance to the next point in list order
                    ' and consumes that point. For example, a point at (0,0) with the next point
                    ' at (3,4) passes a distance of 5 to BlockRefScale.
                    If pSymbScaleFunction.ToUpper = "PNEXT" Then
                        Try
                            ' The position in the list is found by value; the values are copied to
                            ' an array so the following point can be reached by index.
                            Dim sNrInList As Integer = HMapPnts.IndexOfValue(HMapPnt)
                            If HMapPnts.Count > sNrInList Then
                                Dim sHMapPntsArr(HMapPnts.Count - 1) As HMapObjects.HMapBlock
                                HMapPnts.Values.CopyTo(sHMapPntsArr, 0)
                                Dim sNextHMapPnt As HMapObjects.HMapBlock = sHMapPntsArr(sNrInList + 1)
                                Dim sMainHMapPntCoord = New Point2d(HMapPnt.PntX, HMapPnt.PntY)
                                Dim sNextHMapPntCoord = New Point2d(sNextHMapPnt.PntX, sNextHMapPnt.PntY)
                                Dim sPntsDist = sMainHMapPntCoord.GetVectorTo(sNextHMapPntCoord).Length
                                Dim sMainSymbRef As BlockReference = ACTools.getEntityByObjectID(TrAct, HMapPnt.ObjID, OpenMode.ForWrite)
                                If sBlkRefMinZ > sNextHMapPnt.PntZ Then sBlkRefMinZ = sNextHMapPnt.PntZ
                                If sBlkRefMaxZ < sNextHMapPnt.PntZ Then sBlkRefMaxZ = sNextHMapPnt.PntZ
                                sBlkRefId = sMainSymbRef.ObjectId
                                ACTools.BlockRefScale(TrAct, sMainSymbRef, sPntsDist)
                                doPointHandling = True
                                sDefinitiveBelegung = True
                                nextPntsUsed = 1
                            Else
                            End If
                        Catch ex As Exception
                            MsgBsc.MessageAdd("Unbekannter Fehler: die SYMBSCALEFUNCTION: '" & pSymbScaleFunction & "' konnte nicht auf Punkt '" & HMapPnt.PNrFull & "' angewendet werden", "TORTERIO.HMap.HMapSurveyCoding.CodeDefItem.doPointHandling", ex, MsgBsc.MsgTypes.Error, False, Nothing)
                        End Try
                    ElseIf pSymbScaleFunction.ToUpper = "PNEXT2" Then
                        Try
                            Dim sNrInList As Integer = HMapPnts.IndexOfValue(HMapPnt)
                            If HMapPnts.Count > sNrInList Then
                                Dim sHMapPntsArr(HMapPnts.Count - 1) As HMapObjects.HMapBlock
                                HMapPnts.Values.CopyTo(sHMapPntsArr, 0)
                                Dim sNextNextHMapPnt As HMapObjects.HMapBlock = sHMapPntsArr(sNrInList + 1)
                                Dim sNextNextNextHMapPnt As HMapObjects.HMapBlock = sHMapPntsArr(sNrInList + 2)
                                ' Z is set to 0 so heights do not affect the distances or angles.
                                Dim sMainHMapPntCoord = New Point3d(HMapPnt.PntX, HMapPnt.PntY, 0)
                                Dim sNextHMapPntCoord = New Point3d(sNextNextHMapPnt.PntX, sNextNextHMapPnt.PntY, 0)
                                Dim sSecondNextHMapPntCoord = New Point3d(sNextNextNextHMapPnt.PntX, sNextNextNextHMapPnt.PntY, 0)
                                Dim sPntsDist = sMainHMapPntCoord.GetVectorTo(sNextHMapPntCoord).Length
                                ' A temporary Line outside the database; with extend set to True,
                                ' the closest point is the foot of the perpendicular on the
                                ' infinite line. It is disposed once the distance is known.
                                Dim sLine = New Line(sMainHMapPntCoord, sNextHMapPntCoord)
                                Dim sLinePntsDist = sLine.GetClosestPointTo(New Point3d(sSecondNextHMapPntCoord.X, sSecondNextHMapPntCoord.Y, 0), True).DistanceTo(New Point3d(sSecondNextHMapPntCoord.X, sSecondNextHMapPntCoord.Y, 0))
                                Dim sVectAngle1 = sMainHMapPntCoord.GetVectorTo(sNextHMapPntCoord).AngleOnPlane(New Plane())
                                Dim sVectAngle2 = sMainHMapPntCoord.GetVectorTo(sSecondNextHMapPntCoord).AngleOnPlane(New Plane())
                                ' Both angles are brought to 0 or above, and the second is raised
                                ' above the first, so their difference is the counter-clockwise
                                ' turn. For example, with this point at (0,0), the next at (4,0)
                                ' and the second next at (1,-2), the angles are 0 and about 5.18.
                                ' The turn is over π, so the Y scale becomes -2, giving Scale3d(4,
                                ' -2, 1).
                                While sVectAngle1 < 0
                                    sVectAngle1 += 2 * Math.PI
                                End While
                                While sVectAngle2 < 0
                                    sVectAngle2 += 2 * Math.PI
                                End While
                                While sVectAngle2 < sVectAngle1
                                    sVectAngle2 += 2 * Math.PI
                                End While
                                Dim sVectAngle = sVectAngle2 - sVectAngle1
                                While sVectAngle > 2 * Math.PI
                                    sVectAngle = sVectAngle - 2 * Math.PI
                                End While
                                If sVectAngle > Math.PI Then sLinePntsDist = -sLinePntsDist
                                Dim sMainSymbRef As BlockReference = ACTools.getEntityByObjectID(TrAct, HMapPnt.ObjID, OpenMode.ForWrite)
                                sMainSymbRef.ScaleFactors = New Scale3d(sPntsDist, sLinePntsDist, 1)
                                sLine.Dispose()
                                If sNextNextHMapPnt IsNot Nothing Then
                                    If sBlkRefMinZ > sNextNextHMapPnt.PntZ Then sBlkRefMinZ = sNextNextHMapPnt.PntZ
                                    If sBlkRefMaxZ < sNextNextHMapPnt.PntZ Then sBlkRefMaxZ = sNextNextHMapPnt.PntZ
                                End If
                                If sNextNextNextHMapPnt IsNot Nothing Then
                                    If sBlkRefMinZ > sNextNextNextHMapPnt.PntZ Then sBlkRefMinZ = sNextNextNextHMapPnt.PntZ
                                    If sBlkRefMaxZ < sNextNextNextHMapPnt.PntZ Then sBlkRefMaxZ = sNextNextNextHMapPnt.PntZ
                                End If
                                sBlkRefId = sMainSymbRef.ObjectId
                                doPointHandling = True
                                sDefinitiveBelegung = True
                                nextPntsUsed = 2
                            Else
                            End If
                        Catch ex As Exception
                            MsgBsc.MessageAdd("Unbekannter Fehler: die SYMBSCALEFUNCTION: '" & pSymbScaleFunction & "' konnte nicht auf Punkt '" & HMapPnt.PNrFull & "' angewendet werden", "TORTERIO.HMap.HMapSurveyCoding.CodeDefItem.doPointHandling", ex, MsgBsc.MsgTypes.Error, False, Nothing)
                        End Try
                    ElseIf pSymbScaleFunction.ToUpper = "PNEXT2A" Then
                        Try
                            Dim sNrInList As Integer = HMapPnts.IndexOfValue(HMapPnt)
                            If HMapPnts.Count > sNrInList Then
                                Dim sHMapPntsArr(HMapPnts.Count - 1) As HMapObjects.HMapBlock
                                HMapPnts.Values.CopyTo(sHMapPntsArr, 0)
                                Dim sNextNextHMapPnt As HMapObjects.HMapBlock = sHMapPntsArr(sNrInList + 1)
                                Dim sNextNextNextHMapPnt As HMapObjects.HMapBlock = sHMapPntsArr(sNrInList + 2)
                                Dim sMainHMapPntCoord = New Point3d(HMapPnt.PntX, HMapPnt.PntY, 0)
                                Dim sNextHMapPntCoord = New Point3d(sNextNextHMapPnt.PntX, sNextNextHMapPnt.PntY, 0)
                                Dim sSecondNextHMapPntCoord = New Point3d(sNextNextNextHMapPnt.PntX, sNextNextNextHMapPnt.PntY, 0)
                                Dim sPntsDist = sMainHMapPntCoord.GetVectorTo(sNextHMapPntCoord).Length
                                Dim sLine = New Line(sMainHMapPntCoord, sNextHMapPntCoord)
                                Dim sLinePntsDist = sLine.GetClosestPointTo(New Point3d(sSecondNextHMapPntCoord.X, sSecondNextHMapPntCoord.Y, 0), True).DistanceTo(New Point3d(sSecondNextHMapPntCoord.X, sSecondNextHMapPntCoord.Y, 0))
                                Dim sVectAngle1 = sMainHMapPntCoord.GetVectorTo(sNextHMapPntCoord).AngleOnPlane(New Plane())
                                Dim sVectAngle2 = sMainHMapPntCoord.GetVectorTo(sSecondNextHMapPntCoord).AngleOnPlane(New Plane())
                                While sVectAngle1 < 0
                                    sVectAngle1 += 2 * Math.PI
                                End While
                                While sVectAngle2 < 0
                                    sVectAngle2 += 2 * Math.PI
                                End While
                                While sVectAngle2 < sVectAngle1
                                    sVectAngle2 += 2 * Math.PI
                                End While
                                Dim sVectAngle = sVectAngle2 - sVectAngle1
                                While sVectAngle > 2 * Math.PI
                                    sVectAngle = sVectAngle - 2 * Math.PI
                                End While
                                If sVectAngle > Math.PI Then sLinePntsDist = -sLinePntsDist
                                Dim sMainSymbRef As BlockReference = ACTools.getEntityByObjectID(TrAct, HMapPnt.ObjID, OpenMode.ForWrite)
                                If sLinePntsDist < 0 Then
                                    sLinePntsDist = -sPntsDist
                                Else
                                    sLinePntsDist = sPntsDist
                                End If
                                sMainSymbRef.ScaleFactors = New Scale3d(sPntsDist, sLinePntsDist, 1)
                                sLine.Dispose()
                                If sNextNextHMapPnt IsNot Nothing Then
                                    If sBlkRefMinZ > sNextNextHMapPnt.PntZ Then sBlkRefMinZ = sNextNextHMapPnt.PntZ
                                    If sBlkRefMaxZ < sNextNextHMapPnt.PntZ Then sBlkRefMaxZ = sNextNextHMapPnt.PntZ
                                End If
                                If sNextNextNextHMapPnt IsNot Nothing Then
                                    If sBlkRefMinZ > sNextNextNextHMapPnt.PntZ Then sBlkRefMinZ = sNextNextNextHMapPnt.PntZ
                                    If sBlkRefMaxZ < sNextNextNextHMapPnt.PntZ Then sBlkRefMaxZ = sNextNextNextHMapPnt.PntZ
                                End If
                                sBlkRefId = sMainSymbRef.ObjectId
                                doPointHandling = True
                                sDefinitiveBelegung = True
                                nextPntsUsed = 2
                            Else
                            End If
                        Catch ex As Exception
                            MsgBsc.MessageAdd("Unbekannter Fehler: die SYMBSCALEFUNCTION: '" & pSymbScaleFunction & "' konnte nicht auf Punkt '" & HMapPnt.PNrFull & "' angewendet werden", "TORTERIO.HMap.HMapSurveyCoding.CodeDefItem.doPointHandling", ex, MsgBsc.MsgTypes.Error, False, Nothing)
                        End Try
                    Else
                        ' For an unknown scale function only a message is logged; the point is not
                        ' changed and no following point is consumed.
                        MsgBsc.MessageAdd("Unbekannte SYMBSCALEFUNCTION: '" & pSymbScaleFunction & "'", "TORTERIO.HMap.HMapSurveyCoding.CodeDefItem.doPointHandling", Nothing, MsgBsc.MsgTypes.Error, False, Nothing)
                    End If
                End If

                If pSymbRot <> 0 Then
                End If

                If pSymbRotFunction <> "" Then
                    ' PNEXT rotation passes the plan angle, in radians, from this point to the
                    ' next point in list order to BlockRefRotation. For example, (0,0) to (0,5)
                    ' gives π/2.
                    If pSymbRotFunction.ToUpper = "PNEXT" Then
                        Try
                            Dim sNrInList As Integer = HMapPnts.IndexOfValue(HMapPnt)
                            If HMapPnts.Count > sNrInList Then
                                Dim sHMapPntsArr(HMapPnts.Count - 1) As HMapObjects.HMapBlock
                                HMapPnts.Values.CopyTo(sHMapPntsArr, 0)
                                Dim sNextHMapPnt As HMapObjects.HMapBlock = sHMapPntsArr(sNrInList + 1)
                                Dim sMainHMapPntCoord = New Point2d(HMapPnt.PntX, HMapPnt.PntY)
                                Dim sNextHMapPntCoord = New Point2d(sNextHMapPnt.PntX, sNextHMapPnt.PntY)
                                Dim sPntsArcusAngle = sMainHMapPntCoord.GetVectorTo(sNextHMapPntCoord).Angle
                                Dim sMainSymbRef As BlockReference = ACTools.getEntityByObjectID(TrAct, HMapPnt.ObjID, OpenMode.ForWrite)
                                ACTools.BlockRefRotation(TrAct, sMainSymbRef, sPntsArcusAngle)
                                If sBlkRefMinZ > sNextHMapPnt.PntZ Then sBlkRefMinZ = sNextHMapPnt.PntZ
                                If sBlkRefMaxZ < sNextHMapPnt.PntZ Then sBlkRefMaxZ = sNextHMapPnt.PntZ
                                sBlkRefId = sMainSymbRef.ObjectId
                                doPointHandling = True
                                ' Keeps a larger count already set by a scale function, so
                                ' combining PNEXT2 scaling with PNEXT rotation still consumes two
                                ' points.
                                If nextPntsUsed = 0 Then nextPntsUsed = 1
                            Else
                            End If
                        Catch ex As Exception
                            MsgBsc.MessageAdd("Unbekannter Fehler: die SYMBROTFUNCTION: '" & pSymbRotFunction & "' konnte nicht auf Punkt '" & HMapPnt.PNrFull & "' angewendet werden", "TORTERIO.HMap.HMapSurveyCoding.CodeDefItem.doPointHandling", ex, MsgBsc.MsgTypes.Error, False, Nothing)
                        End Try
                    Else
                        MsgBsc.MessageAdd("Unbekannte SYMBROTFUNCTION: '" & pSymbRotFunction & "'", "TORTERIO.HMap.HMapSurveyCoding.CodeDefItem.doPointHandling", Nothing, MsgBsc.MsgTypes.Error, False, Nothing)
                    End If
                End If

                If pSymbCommand <> "" Then
                End If

                If pSymbCommandParameter <> "" Then
                End If

                ' The height range is written only when a reference function ran and the heights
                ' differ, and only if the point has both attributes. For example, own Z 10 and
                ' next Z 12 give HOEHE_MIN 10 and HOEHE_MAX 12.
                If sBlkRefId.IsValid AndAlso Not sBlkRefMinZ = sBlkRefMaxZ Then
                    If HMapPnt.includes_HoeheMin AndAlso HMapPnt.includes_HoeheMax Then
                        HMapPnt.Item("HOEHE_MIN") = sBlkRefMinZ
                        HMapPnt.Item("HOEHE_MAX") = sBlkRefMaxZ
                    End If
                End If

                If doPointHandling Then
                    ' The second argument is True only when a scale function ran.
                    If Not HMapPnt.saveCacheData(TrAct, sDefinitiveBelegung) Then
                        MsgBsc.MessageAdd("Cachedaten von Punkt (Handle: &h" & Hex(HMapPnt.ObjID.Handle.Value) & ") konnten nicht geschrieben werden.", "TORTERIO.HMap.HMapSurveyCoding.CodeDefItem.doPointHandling", Nothing, MsgBsc.MsgTypes.Error, False, Nothing)
                    End If
                End If
            Else
                MsgBsc.MessageAdd("Cachedaten von Punkt (Handle: &h" & Hex(HMapPnt.ObjID.Handle.Value) & ") konnten nicht eingelesen werden.", "TORTERIO.HMap.HMapSurveyCoding.CodeDefItem.doPointHandling", Nothing, MsgBsc.MsgTypes.Error, False, Nothing)
            End If


        End Function

        ''' <summary>
        ''' SortOrder must already carry its "TORTERIOKey_" prefix, as the Key property and the
        ''' stored order groups do; the code is trimmed and upper-cased.
        ''' </summary>
        Public Shared Function getKey(SortOrder As String, Code As String) As String
            Return SortOrder & "TORTERIOKey_" & Code.Trim.ToUpper
        End Function

        Public Shared ReadOnly Property CodeDefItems As SortedList(Of String, CodeDefItem)
            Get
                Return pCodeDefItems
            End Get
        End Property

        Public Shared ReadOnly Property CodeDefItemsFile As String
            Get
                Return pCodeDefItemsFileName
            End Get
        End Property

        Public Shared ReadOnly Property CodeDefSortItems As SortedList(Of String, String)
            Get
                Return pCodeDefSortItems
            End Get
        End Property

        ''' <summary>
        ''' Parses a code-list file into a new list keyed by Key. It skips comment lines, invalid
        ''' lines and duplicate keys with warnings, and caches the result in the shared fields when
        ''' at least one definition was read. It returns Nothing when nothing usable was found or
        ''' the read failed.
        ''' </summary>
        Public Shared Function readConfigFile(FullFileName As String, ShowErrMsgDialog As Boolean, ReRead As Boolean) As SortedList(Of String, CodeDefItem)
            Dim sCodeDefItems As SortedList(Of String, CodeDefItem) = New SortedList(Of String, CodeDefItem)
            ' The message log's last ID is taken before reading so that only messages added by
            ' this read are shown in the dialog.
            Dim sErrNr As Long = MsgBsc.MessagesLastID(MsgBsc.MsgTypes.Warning)

            ' Parses again when forced, when the cache is empty, or when the upper-cased file name
            ' differs from the stored name; in every other case the cached list is returned.
            If ReRead OrElse pCodeDefItems Is Nothing OrElse pCodeDefItems.Count = 0 OrElse FullFileName.ToUpper <> pCodeDefItemsFileName Then
                With My.Computer.FileSystem
                    If Not .FileExists(FullFileName) Then
                        MsgBsc.MessageAdd("ConfigFile '" & FullFileName & "' nicht gefunden", "TORTERIO.HMap.HMapSurveyCoding.CodeDefItem.readConfigFile", Nothing, MsgBsc.MsgTypes.Error, False, Nothing)
                    Else
                        Try
                            Dim sConfigFileContent As String = .ReadAllText(FullFileName)
                            ' A file made only of line breaks is reported as empty.
                            If sConfigFileContent.Replace(vbCr, "").Replace(vbLf, "").Length <= 0 Then
                                MsgBsc.MessageAdd("ConfigFile '" & FullFileName & "' leer", "TORTERIO.HMap.HMapSurveyCoding.CodeDefItem.readConfigFile", Nothing, MsgBsc.MsgTypes.Error, False, Nothing)
                            Else
                                ' CRLF and CR are turned into LF and the text is split on LF, so
                                ' CRLF, CR-only and LF-only files give one entry per line.
                                Dim sConfigFileLines() As String = sConfigFileContent.Replace(vbCrLf, vbLf).Replace(vbCr, vbLf).Split(vbLf)
                                If sConfigFileLines.Length <= 0 Then
                                    MsgBsc.MessageAdd("ConfigFile '" & FullFileName & "' leer", "TORTERIO.HMap.HMapSurveyCoding.CodeDefItem.readConfigFile", Nothing, MsgBsc.MsgTypes.Error, False, Nothing)
                                Else
                                    ' The column layout is chosen once per file by searching the
                                    ' whole text, ignoring case, for ";SYMBHOLDORIG;"; it must be
                                    ' set before the first line is constructed.
                                    pSymbHoldOrigExists = sConfigFileContent.ToUpper.Contains(FieldsSep & "SYMBHOLDORIG" & FieldsSep)
                                    ' Line numbers are 1-based and counted in Finally, so comment
                                    ' lines and failing lines keep later numbers in step with the
                                    ' file.
                                    Dim sLineNr As Integer = 1
                                    Dim sNewItemsCount As Integer = 0
                                    For Each sLine As String In sConfigFileLines
                                        Try
                                            ' Only lines whose very first character is '#' are
                                            ' ignored; a '#' after leading spaces is parsed as
                                            ' data.
                                            If Not sLine.StartsWith(LineIgnoreChar) Then
                                                Dim sNewItem As CodeDefItem = New CodeDefItem(sLine)
                                                If sNewItem.isValid Then
                                                    ' A repeated key (same order group and same code, in
                                                    ' any case) keeps the first line and warns about the
                                                    ' later one.
                                                    If Not sCodeDefItems.ContainsKey(sNewItem.Key) Then
                                                        sCodeDefItems.Add(sNewItem.Key, sNewItem)
                                                        sNewItemsCount += 1
                                                    Else
                                                        MsgBsc.MessageAdd("Zeile " & sLineNr.ToString & " enthält einen Code, der mehrfach vergeben ist (wird ignoriert)", "TORTERIO.HMap.HMapSurveyCoding.CodeDefItem.readConfigFile", Nothing, MsgBsc.MsgTypes.Warning, False, Nothing)
                                                    End If
                                                End If
                                            End If
                                        Catch ex As Exception
                                            ' A line that the constructor rejects becomes a
                                            ' warning, and reading goes on with the next line.
                                            MsgBsc.MessageAdd(ex.Message & vbNewLine & "Zeile: " & sLineNr.ToString & " (wird ignoriert)", "TORTERIO.HMap.HMapSurveyCoding.CodeDefItem.readConfigFile", ex, MsgBsc.MsgTypes.Warning, False, Nothing)
                                        Finally
                                            sLineNr += 1
                                        End Try
                                    Next
                                End If
                            End If

                        Catch ex As Exception
                            ' Any other failure discards the whole result, so this call returns
                            ' Nothing.
                            MsgBsc.MessageAdd("Unbekannter Fehler bei Einlesen von ConfigFile '" & FullFileName & "'", "TORTERIO.HMap.HMapSurveyCoding.CodeDefItem.readConfigFile", ex, MsgBsc.MsgTypes.Error, False, Nothing)
                            sCodeDefItems = Nothing
                        End Try
                    End If

                    If ShowErrMsgDialog AndAlso MsgBsc.MessagesLastID(MsgBsc.MsgTypes.Error) > sErrNr Then
                        MsgBsc.MessagesShow(sErrNr, MsgBsc.MsgTypes.Error, Nothing, False, False, False)
                    End If
                    ' Only a non-empty result replaces the cache. After a failed or empty re-read,
                    ' the previous list stays cached while this call returns Nothing.
                    If sCodeDefItems Is Nothing OrElse sCodeDefItems.Count = 0 Then
                        sCodeDefItems = Nothing
                    Else
                        pCodeDefItems = sCodeDefItems
                        pCodeDefItemsFileName = FullFileName
                    End If
                End With
            Else
                ' The cached list itself is returned, not a copy.
                sCodeDefItems = pCodeDefItems
            End If

            Return sCodeDefItems
        End Function

        ''' <summary>
        ''' Finds the definition whose code is a prefix of CodeStr, ignoring case. Order groups are
        ''' tried in sorted key order, and within a group the shortest prefix is tried first. If "L"
        ''' and "LS" are in the same group, "LS5" matches "L". If "LS" is in a group that sorts
        ''' before the group of "L", "LS" wins. Returns Nothing for a blank string or when no prefix
        ''' matches.
        ''' </summary>
        Friend Shared Function getNextCode(CodeStr As String) As CodeDefItem
            Dim sCodeDefItem As CodeDefItem = Nothing

            If CodeStr.Trim.Length > 0 Then
                ' Reads the shared order groups and cached list, so readConfigFile must have run
                ' successfully beforehand.
                For Each sOrderKey As String In CodeDefSortItems.Values
                    Dim sCodeStrLen As Integer = CodeStr.Length
                    For sCodeStrTester As Integer = 1 To sCodeStrLen
                        ' This key must be built exactly like the Key property: "TORTERIOKey_" &
                        ' order & "TORTERIOKey_" & code in upper case. The sort list already holds
                        ' the order with its first "TORTERIOKey_" prefix.
                        Dim sSuchKey As String = getKey(sOrderKey, Mid(CodeStr, 1, sCodeStrTester))
                        If pCodeDefItems.ContainsKey(sSuchKey) Then
                            sCodeDefItem = pCodeDefItems.Item(sSuchKey)
                            Exit For
                        End If
                    Next
                    ' The first group that has any match ends the search; groups that sort later
                    ' are not tried.
                    If sCodeDefItem IsNot Nothing Then
                        Exit For
                    End If
                Next
            End If

            Return sCodeDefItem
        End Function

    End Class

End Class
