' Creates two kinds of dimensions in the active AutoCAD drawing from points the user picks.
' createBemLaufmass takes a base point and a direction point and makes a temporary UCS whose Y
' axis runs along that line. It then repeatedly builds ordinate dimensions through
' createBemLaufmass2, moves their text and sets their layer, and for the first dimension only it
' inserts an arrow block and a second symbol block. createBemRechtWinkelMass chains picked points
' into aligned dimensions, one per segment, each built by createBemRechtWinkelMassSingle inside a
' single shared transaction. Both commands put back what they change, the UCS or OSMODE, in their
' Finally blocks.
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Interop.Common
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.ApplicationServices
Imports System.Math

Imports TORTERIO.TORTERIOAcadConn.AcadVersionSpecific
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging

Partial Public Class AppGlobal


#Region "Bemassungen"

    ''' <summary>
    ''' Interactive command for a running ordinate dimension. The first dimension is placed at the
    ''' direction point itself. Later ones are placed at points the user picks, until the user
    ''' cancels or a step fails.
    ''' </summary>
    Public Shared Sub createBemLaufmass()
        Dim Acad As Autodesk.AutoCAD.ApplicationServices.Document
        Dim AcadCom As Autodesk.AutoCAD.Interop.IAcadDocument

        Dim AcadLock As DocumentLock
        ' Holds the editor UCS as it was on entry, so the Finally block can put it back after the
        ' temporary UCS was made active.
        Dim UCSScpMem As Matrix3d = Nothing
        Dim isUCSModified As Boolean = False
        Dim ndwgLayID As ObjectId = ObjectId.Null

        Try
            Acad = AcadDocHandler.AcadDoc
            AcadCom = getAcadDocCOM(Acad, False)
            ' isUCSModified is raised only after this read succeeds, so the Finally block never
            ' writes the default-initialised matrix back when getting the document fails.
            UCSScpMem = Acad.Editor.CurrentUserCoordinateSystem

            'UCS aktualisieren --> ACAD
            isUCSModified = True

            ' Never assigned, so it stays (0,0,0). That makes the results of tempPolarpoint around
            ' it pure unit direction vectors for the UCS axes.
            Dim UCSOrgWCS(2) As Double

            'aus dem Zeichenraum
            Dim P1L(2) As Double

            ' Each step runs only while PointOk is True after the previous GetPoint. A False
            ' result skips everything below, and the command ends without creating anything.
            Dim PointOk As Boolean = False
            Dim PL1 As Point3d
            Dim PU_Line As Double()

            If True Then

                'nach der Basis fragen
                GetPoint(Acad.Editor, vbCrLf & "Basis des Laufmaß: ", PL1, PointOk, 1029, False)
                If PointOk Then
                    ' The pick is converted to WCS and its Z is dropped, so all later geometry
                    ' lies in the XY plane of the world system.
                    PL1 = getWcsPoint(Acad, PL1)

                    'das isr dann die Lage des UCS im Map-Projekt
                    P1L = New Double() {PL1.X, PL1.Y, 0.0}

                End If

                'nach der Richtung fragen
                Dim PL2 As Point3d
                PU_Line = Nothing
                If PointOk Then
                    PointOk = False
                    ' PL2 goes into GetPoint preset to the base point, converted back to UCS
                    ' coordinates because editor prompts work in the current UCS.
                    PL2 = getUcsPoint(Acad, PL1)
                    GetPoint(Acad.Editor, vbCrLf & "Richtung des Laufmaß: ", PL2, PointOk, 1029, True)
                    If PointOk Then
                        PL2 = getWcsPoint(Acad, PL2)
                        PU_Line = New Double() {PL2.X, PL2.Y, 0.0}
                    End If
                End If

                'jetzt kann die Bemaßung gemacht werden 
                'also das HMap-UCS im ACAD als aktuelles UCS setzen
                If PointOk Then
                    'temporär aufbauen 
                    Dim UCSOX_DX(2) As Double
                    ' These axis arrays are only a valid orthogonal pair for
                    ' UserCoordinateSystems.Add; the vectors are overwritten right after creation.
                    Dim UCSOY_DX(2) As Double

                    UCSOX_DX(0) = 1
                    UCSOY_DX(1) = 1

                    'NewUCS anlegen
                    Dim NewUCS As AcadUCS
                    NewUCS = AcadCom.UserCoordinateSystems.Add(UCSOrgWCS, UCSOX_DX, UCSOY_DX, "HMAP_TEMP_BEMLAUF")
                    ' XVector is turned 90 degrees clockwise from the run direction and YVector
                    ' points along it. Every point on the run line then has UCS X = 0, and its Y
                    ' is its distance from the base. Example: a run pointing east gives X (0,-1)
                    ' and Y (1,0).
                    NewUCS.XVector = tempPolarpoint(UCSOrgWCS, getAngle(P1L, PU_Line) - (PI / 2), 1.0)
                    NewUCS.YVector = tempPolarpoint(UCSOrgWCS, getAngle(P1L, PU_Line), 1.0)
                    NewUCS.Origin = P1L
                    ' Making this UCS active is what TranslateCoordinates relies on below when it
                    ' converts to acUCS.
                    AcadCom.ActiveUCS = NewUCS

                    Dim UCSAngle As Double
                    ' Kept for the text shift and for the block rotations in every loop pass.
                    UCSAngle = getAngle(P1L, PU_Line)

                    Dim POrtho90 As Double()
                    POrtho90 = tempPolarpoint(P1L, getAngle(P1L, PU_Line) + (PI / 2), 1.0)

                    Dim BemStyle As AcadDimStyle
                    Dim PU_Temp As Double()
                    ' True only for the first pass, which dimensions the direction point. It is
                    ' cleared only after the arrow and symbol blocks were handled, so a pass that
                    ' fails before that repeats the direction point next time.
                    Dim UseBemLinie As Boolean = True
                    Try
                        ' The lookup acts as an existence check: if Item throws, the Catch below
                        ' reports the style name and no dimension is made.
                        BemStyle = AcadCom.DimStyles.Item(My.Settings.HMapDim_StyleNameLaufmass)

                        ' The loop ends on a cancelled pick, an invalid dimension id or any
                        ' exception inside a pass.
                        Do While True

                            Dim PU_Bem As Double()

                            Dim BemMassID As ObjectId = ObjectId.Null

                            Try
                                If UseBemLinie Then
                                    PU_Temp = PU_Line
                                Else
                                    PointOk = False
                                    Dim PW_Temp = getUcsPoint(Acad, PL1)
                                    ' Later passes ask for a new point, again preset to the base
                                    ' point in UCS coordinates.
                                    GetPoint(Acad.Editor, vbCrLf & "Bemassungspunkt: ", PW_Temp, PointOk, 1061, True)
                                    If PointOk Then
                                        PW_Temp = getWcsPoint(Acad, PW_Temp)
                                        PU_Temp = New Double() {PW_Temp.X, PW_Temp.Y, 0.0}
                                    Else
                                        Exit Do
                                    End If
                                End If

                                ' Converts the picked WCS point into the temporary UCS. X is then
                                ' the perpendicular distance from the run line and Y the running
                                ' length.
                                PU_Bem = AcadCom.Utility.TranslateCoordinates(PU_Temp, AcCoordinateSystem.acWorld, AcCoordinateSystem.acUCS, 0) 'Muß danach ordinate gesetzt werden

                                'eben wurde eine Linie nur in eine Richtung (Laufmaß) gegeben
                                'geprüft wird Länge von Bemassungspunkt zur Laufmaß-Linie 
                                If PU_Bem(0) <> 0.0 Then
                                    ' Example: a run east from (0,0) and a pick at (5, 0.02) give
                                    ' UCS X = -0.02, so the user is told the point is about -0.020
                                    ' off the line. Offsets under 0.01 pass silently, and the
                                    ' dimension is built either way.
                                    If Abs(PU_Bem(0)) >= 0.01 Then MsgBox("Punkt um " + Format(PU_Bem(0), "0.000") + " aus der Geraden", vbOKOnly)
                                End If

                                Select Case True
                                    Case False
                                        Dim Cmd As String
                                        Cmd = "_dimordinate " + tempRealToStr(PU_Bem(0)) + "," + tempRealToStr(PU_Bem(1)) + " _Y " + _
                                                tempRealToStr(PU_Bem(0)) + "," + tempRealToStr(PU_Bem(1)) + " "
                                        AcadCom.SendCommand(Cmd)

                                    Case False
                                        'wird immer noch nicht richtig bem
                                        'geht nicht ordinate zeigt immer auf den genannten Punkt 
                                        Dim Cmd_UCS As String
                                        Cmd_UCS = "_UCS _WORLD _UCS _NEW _3P " + _
                                                   tempRealToStr(P1L(0)) + "," + tempRealToStr(P1L(1)) + " " + _
                                                   tempRealToStr(PU_Line(0)) + "," + tempRealToStr(PU_Line(1)) + " " + _
                                                   tempRealToStr(POrtho90(0)) + "," + tempRealToStr(POrtho90(1)) + " "
                                        AcadCom.SendCommand(Cmd_UCS)

                                        ''Wieso geht es nicht über UCS ???
                                        'jetzt ordinate
                                        Dim Cmd_Ordinate As String
                                        Cmd_Ordinate = "_dimordinate " + tempRealToStr(PU_Bem(0)) + "," + tempRealToStr(PU_Bem(1)) + " _Y " + _
                                                       tempRealToStr(PU_Bem(0)) + "," + tempRealToStr(PU_Bem(1)) + " "
                                        AcadCom.SendCommand(Cmd_Ordinate)
                                    ' Builds the dimension in its own transaction from the WCS
                                    ' base, direction and picked points, all at Z = 0. The
                                    ' transaction commits only for a valid id; otherwise disposing
                                    ' it uncommitted rolls the work back.
                                    Case True
                                        Dim TrActADoc As Transaction = Nothing
                                        Try
                                            ' The lock is taken at most once per pass. It is
                                            ' released in the Finally of the editing transaction,
                                            ' or after the loop when that step is never reached.
                                            If AcadLock Is Nothing Then
                                                AcadLock = Acad.LockDocument()
                                            End If

                                            TrActADoc = Acad.Database.TransactionManager.StartTransaction()
                                            Dim Pu1 As New Point3d(P1L(0), P1L(1), 0.0)
                                            Dim Pu2 As New Point3d(PU_Line(0), PU_Line(1), 0.0)
                                            Dim PuBem As New Point3d(PU_Temp(0), PU_Temp(1), 0.0)
                                            BemMassID = createBemLaufmass2(TrActADoc, Acad.Database, Pu1, Pu2, PuBem)

                                            If BemMassID.IsValid Then
                                                TrActADoc.Commit()
                                            Else
                                                'wenn nicht gültig --> Transaktion abbrechen --> Rollback
                                            End If
                                        Catch ex As Exception
                                            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler bei Erstellung Laufmaß", ex, MsgTypes.All, False, Nothing)
                                            ' Clearing the id makes the check below end the loop
                                            ' after a failed creation.
                                            BemMassID = ObjectId.Null
                                        Finally
                                            If Not TrActADoc Is Nothing Then
                                                TrActADoc.Dispose()
                                                TrActADoc = Nothing
                                            End If
                                        End Try

                                End Select

                                Dim blnBemID As Boolean = False

                                blnBemID = BemMassID.IsValid

                                If blnBemID Then 'Bemassungsobjekt Ok

                                    Dim TrActADoc As Transaction = Nothing
                                    Try
                                        If AcadLock Is Nothing Then
                                            AcadLock = Acad.LockDocument()
                                        End If

                                        ' A second transaction edits the dimension that the first
                                        ' one committed.
                                        TrActADoc = Acad.Database.TransactionManager.StartTransaction()

                                        Dim OrdiDimWCS As OrdinateDimension
                                        ' The object is opened as an OrdinateDimension. Any
                                        ' failure here is reported by the Catch below, and the
                                        ' loop then goes on to the next prompt.
                                        OrdiDimWCS = TrActADoc.GetObject(BemMassID, OpenMode.ForWrite)

                                        'und jetzt Text verschieben 'Text auf der anderen Seite - sonst kollidiert es mit der Maßzahl für den --> PuBem
                                        With OrdiDimWCS
                                            ' Moves the text half a scaled text height to the left
                                            ' of the run direction. Example: Dimtxt 2.5 and
                                            ' Dimscale 0.5 give a shift of 0.625 drawing units at
                                            ' UCSAngle + 90 degrees.
                                            Dim PLMTxt As Point3d = getPolarPoint(OrdiDimWCS.TextPosition, OrdiDimWCS.Dimtxt * OrdiDimWCS.Dimscale / 2, UCSAngle + (PI / 2))
                                            .TextPosition = PLMTxt
                                        End With

                                        If My.Settings.HMapDim_OnActiveLayer Then 'aktueller Layer
                                            ' Clayer is the database's current layer.
                                            OrdiDimWCS.LayerId = Acad.Database.Clayer

                                        Else 'eigener Layer
                                            ' createLayer is called on every pass. When the
                                            ' active-layer setting is on, ndwgLayID stays Null and
                                            ' is passed that way to the block inserts.
                                            ndwgLayID = createLayer(TrActADoc, Acad.Database, My.Settings.HMapDim_Layer, My.Settings.HMapDim_LayerColor, -1, 0.0, "", True, True, 0S)
                                            OrdiDimWCS.LayerId = ndwgLayID

                                        End If

                                        'und jetzt der Pfeil am Anfang der Linie
                                        If UseBemLinie Then 'BlockName = "GD_PF1neu")
                                            'und jetzt einen Pfeil als Block einsetzen am Anfang 
                                            Dim ModSp As BlockTableRecord = getModelSpace(TrActADoc, Acad.Database, OpenMode.ForWrite)
                                            Dim BlkPfeilDef As String = ""
                                            ' Two search directories are passed. The preferred one
                                            ' is uppercased before the placeholder is replaced, so
                                            ' its match ignores case; the second is replaced
                                            ' case-sensitively.
                                            BlkPfeilDef = BlockNameToFullName(TrActADoc, Acad, "GD_PF1neu", _
                                                                              New String() {Replace(My.Settings.HMapSymbolDirPreferred.ToUpper(), _
                                                                                                    "<TORTERIOAcadAppsPath>".ToUpper(), _
                                                                                                    My.Settings.TORTERIOAcadAppsPath), _
                                                                                            Replace(My.Settings.HMapSymbolDir, "<TORTERIOAcadAppsPath>", _
                                                                                                    My.Settings.TORTERIOAcadAppsPath)}, True)
                                            If BlkPfeilDef.Length > 0 Then
                                                Dim BlkPfeilRefID As ObjectId
                                                ' The arrow sits on the base point, rotated to the
                                                ' run direction. Its scale is HMapDWGMassstab /
                                                ' 1000, so 500 gives 0.5.
                                                BlkPfeilRefID = BlockRefInsert(TrActADoc, Acad, ModSp, BlkPfeilDef, _
                                                                              New Point3d(P1L), ndwgLayID, _
                                                                              HMapDWGMassstab / 1000, UCSAngle, True, MsgTypes.All)
                                                If BlkPfeilRefID.IsValid Then
                                                    Dim PfeilRef As BlockReference = getObjectByObjectID(TrActADoc, BlkPfeilRefID, OpenMode.ForRead)
                                                    PfeilRef.Draw()
                                                End If
                                            Else 'If BlkPfeilDef.Length > 0 Then
                                                MessageAdd2("Block 'GD_PF1neu' kann nicht gefunden werden", Nothing, MsgTypes.All, False, Nothing)
                                            End If


                                            Dim BlkWBGDef As String = ""
                                            BlkWBGDef = BlockNameToFullName(TrActADoc, Acad, "GD_L2Eneu", _
                                                                              New String() {Replace(My.Settings.HMapSymbolDirPreferred.ToUpper(), _
                                                                                                    "<TORTERIOAcadAppsPath>".ToUpper(), _
                                                                                                    My.Settings.TORTERIOAcadAppsPath), _
                                                                                            Replace(My.Settings.HMapSymbolDir, "<TORTERIOAcadAppsPath>", _
                                                                                                    My.Settings.TORTERIOAcadAppsPath)}, True)
                                            If BlkWBGDef.Length > 0 Then
                                                Dim BlkWBGrefID As ObjectId = ObjectId.Null
                                                Dim PWBG As New Point3d(PU_Temp)
                                                ' The symbol point starts at the dimensioned point,
                                                ' moves half a scaled text height to the left of the
                                                ' run, then a full scaled text height back along it.
                                                PWBG = getPolarPoint(PWBG, OrdiDimWCS.Dimtxt * OrdiDimWCS.Dimscale / 2, UCSAngle + (PI / 2))
                                                PWBG = getPolarPoint(PWBG, OrdiDimWCS.Dimtxt * OrdiDimWCS.Dimscale, UCSAngle - PI)
                                                BlkWBGrefID = BlockRefInsert(TrActADoc, Acad, ModSp, BlkWBGDef, _
                                                                              PWBG, ndwgLayID, _
                                                                              HMapDWGMassstab / 1000, UCSAngle + (PI / 2), True, MsgTypes.All)
                                                If BlkWBGrefID.IsValid Then
                                                    Dim WBGRef As BlockReference = getObjectByObjectID(TrActADoc, BlkWBGrefID, OpenMode.ForRead)
                                                    WBGRef.Draw()
                                                End If
                                            Else 'If BlkWBGDef.Length > 0 Then
                                                MessageAdd2("Block 'GD_L2Eneu' kann nicht gefunden werden", Nothing, MsgTypes.All, False, Nothing)
                                            End If
                                            ' From here on, each pass prompts for a new point and
                                            ' no blocks are inserted.
                                            UseBemLinie = False
                                        End If

                                        TrActADoc.Commit()
                                    Catch ex As Exception
                                        TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler bei Laufmaßerstellung aufgetreten", ex, MsgTypes.All, False, Nothing)
                                    Finally
                                        If Not TrActADoc Is Nothing Then
                                            TrActADoc.Dispose()
                                            TrActADoc = Nothing
                                        End If
                                        ' The lock is released at the end of every pass, and the
                                        ' next pass takes it again before its first transaction.
                                        If Not AcadLock Is Nothing Then
                                            AcadLock.Dispose()
                                            AcadLock = Nothing
                                        End If
                                    End Try

                                Else ' blnBemID Then: Nicht ok -> Abbruch
                                    Exit Do ' While True
                                End If

                            Catch ex As Exception
                                ' An error anywhere in a pass ends the command with no message of
                                ' its own.
                                Exit Do
                            End Try

                            Continue Do

                        Loop 'While true
                        ' Releases a lock still held when the loop left before the editing
                        ' transaction, for example after an invalid id.
                        If Not AcadLock Is Nothing Then
                            AcadLock.Dispose()
                            AcadLock = Nothing
                        End If

                    Catch ex As Exception
                        TORTERIOTools.TORTERIOMessaging.MessageAdd("Bemassungsstil '" + My.Settings.HMapDim_StyleNameLaufmass + "' nicht gefunden ", _
                                                         "TORTERIO.HMap.AppGlobal.createBemLaufmass", ex, MsgTypes.All, False, Nothing)
                    End Try

                End If

            End If


        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Bemassungsvoreinstellungen", _
                                             "TORTERIO.HMap.AppGlobal.createBemLaufmass", ex, MsgTypes.All, False, Nothing)
            ' The Finally block still runs after Exit Sub, so the UCS is restored on this path
            ' too.
            Exit Sub
        Finally
            ' The UCS is restored through the editor, although the temporary one was activated
            ' through COM ActiveUCS.
            If isUCSModified Then Acad.Editor.CurrentUserCoordinateSystem = UCSScpMem
        End Try

    End Sub

    ''' <summary>
    ''' Returns the point at distance d from P in direction w, in radians, measured in the XY plane.
    ''' Z is copied from P when P has a third element. Example: P = (1,2,5), w = PI/2, d = 1 gives
    ''' about (1,3,5).
    ''' </summary>
    Private Shared Function tempPolarpoint(ByVal P As Double(), ByVal w As Double, ByVal d As Double) As Double()
        Dim NP(2) As Double
        NP(0) = P(0) + Cos(w) * d
        NP(1) = P(1) + Sin(w) * d
        ' Arrays of two elements are accepted and get Z = 0.
        If UBound(P) > 1 Then
            NP(2) = P(2)
        Else
            NP(2) = 0.0
        End If
        Return NP
    End Function

    ''' <summary>
    ''' ToString follows the current culture, so a comma decimal separator is turned into a dot for
    ''' command-line input. Example: 12,5 becomes "12.5".
    ''' </summary>
    Private Shared Function tempRealToStr(ByVal N As Double) As String
        Return N.ToString.Replace(",", ".")
    End Function

    'Bemassungen 
    'Rechtwinkelmaß
    Public Shared Sub createBemRechtWinkelMass()
        Dim Acad As Autodesk.AutoCAD.ApplicationServices.Document = Nothing
        Dim AcadCom As Autodesk.AutoCAD.Interop.IAcadDocument = Nothing

        Dim AcadLock As DocumentLock = Nothing
        Dim TrActADoc As Transaction = Nothing
        Dim ndwgLayID As ObjectId
        Dim DimStylID As ObjectId

        Dim P1gs As New Point3d(0, 0, 0), P1gsGes As New Point3d(0, 0, 0)

        ' -1 marks that OSMODE was not read yet, so the Finally block restores it only after a
        ' real read.
        Dim AcadOSnapValOld As Integer = -1

        Try
            Acad = AcadDocHandler.AcadDoc

            AcadCom = getAcadDocCOM(Acad, False)

            ' One lock and one transaction span the whole command; every dimension made in the
            ' loop is committed together below.
            AcadLock = Acad.LockDocument()
            TrActADoc = Acad.Database.TransactionManager.StartTransaction()

            'aktuellen OSmode wegschreiben
            AcadOSnapValOld = AcadCom.GetVariable("OSMODE")

            Dim ModSp As BlockTableRecord = getModelSpace(TrActADoc, Acad.Database, OpenMode.ForWrite)
            If Not My.Settings.HMapDim_OnActiveLayer Then 'eigener Layer
                ' The dimension layer is made up front, once. With the active-layer setting,
                ' ndwgLayID stays Null and createBemRechtWinkelMassSingle leaves the layer alone.
                ndwgLayID = createLayer(TrActADoc, Acad.Database, My.Settings.HMapDim_Layer, My.Settings.HMapDim_LayerColor, -1, 0.0, "", True, True, 0S)
            End If

            Try
                Dim DimStl As DimStyleTable = getObjectByObjectID(TrActADoc, Acad.Database.DimStyleTableId, OpenMode.ForRead)
                ' The style must exist in the drawing. If it does not, the message below is shown
                ' and the transaction is disposed uncommitted, which also drops the layer just
                ' created.
                If DimStl.Has(My.Settings.HMapDim_StyleNameRechtWinkelMass) Then
                    DimStylID = DimStl.Item(My.Settings.HMapDim_StyleNameRechtWinkelMass)

                    ' If the first pick is cancelled, the loop is skipped and the transaction
                    ' still commits, keeping only the layer.
                    Dim sdmResult As PromptPointResult = Acad.Editor.GetPoint(vbCr + "Erster Punkt des RechtWinkelmaßes: ")
                    If sdmResult.Status = PromptStatus.OK Then

                        P1gs = getWcsPoint(Acad, sdmResult.Value)
                        Dim P1 As New Point3d(P1gs.X, P1gs.Y, 0.0)

                        Do While True
                            Dim sdmOption As New PromptPointOptions(vbCrLf + "Nächster Punkt: ")
                            sdmOption.UseBasePoint = True
                            sdmOption.BasePoint = getUcsPoint(Acad, P1)
                            sdmOption.UseDashedLine = True
                            ' AllowNone lets Enter end the chain: it returns status None, which
                            ' leaves the loop like a cancel.
                            sdmOption.AllowNone = True
                            ' OSMODE is forced to this value before every prompt; the value read
                            ' on entry is written back in the Finally block.
                            AcadCom.SetVariable("OSMODE", 4224)
                            sdmResult = Acad.Editor.GetPoint(sdmOption)

                            If sdmResult.Status = PromptStatus.OK Then
                                P1gsGes = getWcsPoint(Acad, sdmResult.Value)
                                Dim P1G As New Point3d(P1gsGes.X, P1gsGes.Y, 0.0)

                                ' A failed segment ends the chain, but the dimensions already made
                                ' are still committed below.
                                If Not createBemRechtWinkelMassSingle(TrActADoc, ModSp, P1, P1G, DimStylID, ndwgLayID) Then Exit Do
                                ' Chaining: picks A, B, C give dimensions A-B and B-C, each next
                                ' segment starting at the last picked point.
                                P1 = P1G

                            Else
                                Exit Do
                            End If

                        Loop

                    End If
                    ' Commits every segment of the chain at once.
                    TrActADoc.Commit()

                Else
                    MessageAdd("Bemassungsstil '" + My.Settings.HMapDim_StyleNameRechtWinkelMass + "' nicht definiert", _
                               "TORTERIO.HMap.AppGlobal.createBemRechtWinkelMass", Nothing, MsgTypes.All, False, Nothing)
                End If



            Catch ex As Exception
                TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Bemassungserstellung", _
                                                 "TORTERIO.HMap.AppGlobal.createBemRechtWinkelMass", ex, MsgTypes.All, False, Nothing)
            End Try

        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Bemassungsvoreinstellungen", _
                                             "TORTERIO.HMap.AppGlobal.createBemRechtWinkelMass", ex, MsgTypes.All, False, Nothing)
        Finally
            If Not TrActADoc Is Nothing Then
                TrActADoc.Dispose()
                TrActADoc = Nothing
            End If
            If Not AcadLock Is Nothing Then
                AcadLock.Dispose()
                AcadLock = Nothing
            End If

            If Not Acad Is Nothing Then
                Acad = Nothing
            End If

            ' Restores OSMODE whether the command ended normally, by cancel or by an exception.
            If AcadOSnapValOld >= 0 Then
                AcadCom.SetVariable("OSMODE", AcadOSnapValOld)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Creates one aligned dimension from Pnt1 to Pnt2 in the caller's transaction and model space.
    ''' It returns True on success and False after reporting an exception; on False the caller ends
    ''' its chain.
    ''' </summary>
    Private Shared Function createBemRechtWinkelMassSingle(ByRef TrAct As Transaction, ByRef ModSp As BlockTableRecord, _
                                                       ByVal Pnt1 As Point3d, ByVal Pnt2 As Point3d, _
                                                       ByVal DimStyleID As ObjectId, ByVal LayID As ObjectId) As Boolean
        Dim RSult As Boolean = False

        ' The dimension line point is the midpoint of the segment, so the dimension line lies on
        ' the measured segment itself. Example: (0,0) and (4,2) give (2,1).
        Try
            'mitte berechnen
            Dim P1L As Point3d = (Pnt1 + Pnt2.GetAsVector()) / 2

            'Bemassung als Strichmaß generieren
            Dim RechWMass As New AlignedDimension(Pnt1, Pnt2, P1L, "", DimStyleID)

            If Not RechWMass Is Nothing Then
                If Not My.Settings.HMapDim_OnActiveLayer Then 'wenn nicht der aktive Layer --> anderer
                    ' A layer is set only when the active-layer setting is off and the caller
                    ' created a valid layer.
                    If LayID.IsValid Then
                        RechWMass.LayerId = LayID
                    End If
                End If

                ' Same scale rule as the block inserts: HMapDWGMassstab 500 gives Dimscale 0.5.
                RechWMass.Dimscale = HMapDWGMassstab / 1000

                'while ich es an MODSP hänge funzt es mit der Maßzahl
                ModSp.AppendEntity(RechWMass)
                ' The entity must be appended to model space before it is registered with the
                ' transaction, so that it is committed or rolled back together with the rest of
                ' the chain.
                TrAct.AddNewlyCreatedDBObject(RechWMass, True)

                RechWMass.Draw()

                ' Runs after the entity is in the database, because it receives the transaction
                ' and the dimension together.
                F_HMapScaleListEdit.updateDimensionsAnnoScalable_Single(TrAct, RechWMass, Nothing)

                RSult = True
            End If


        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Bemassungserstellung", _
                                             "TORTERIO.HMap.AppGlobal.createBemRechtWinkelMassSingle", ex, MsgTypes.All, False, Nothing)
        End Try

        Return RSult

    End Function


#End Region

End Class
