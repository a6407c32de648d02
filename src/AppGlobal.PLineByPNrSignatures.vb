' Interactive AutoCAD commands for the HMap point set: they draw polylines through surveyed
' points, either picked by point number or joined by line code, and they create, update and
' explode signature geometry. Each command locks the active document and does its database work
' inside one transaction. A Finally block then releases the transaction first and the lock second.
' The polyline command shows its path as a COM 3D polyline that grows through
' drawPlineByPNr_PLineAddVertex; in 2D mode a lightweight polyline replaces it at the end. The
' signature commands hand the transaction to HMapObjects or HMapSelection routines and commit only
' when those return or collect something.
Imports System.Text
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput

Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcConn
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcSolids
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports TORTERIO.TORTERIOGisConn
Imports TORTERIO.TORTERIO_OraVersion
Imports TORTERIO.TORTERIOTypeDescriptor


Partial Public Class AppGlobal

  ' *****************************************************************
  ' ******** HMap-commands (_HM.VB) *********************************
  ' *****************************************************************

  Private Shared Sub drawPlineByPNr(ByRef AcadDoc As Document, Draw3D As Boolean)
    ' DragCoords is the flat X,Y,Z list of every vertex picked so far, and DragPoly3D is the
    ' on-screen COM 3D polyline built from it. Both go ByRef to drawPlineByPNr_PLineAddVertex and
    ' are read again in Finally for the 2D conversion.
    Dim tr As Transaction = Nothing
    Dim curHMapPoints As SortedList(Of String, HMapObjects.HMapBlock)
    Dim DocLock As DocumentLock = Nothing
    Dim DragCoords() As Double = Nothing
    Dim DragPoly3D As Autodesk.AutoCAD.Interop.Common.Acad3DPolyline = Nothing
    Dim blockentity3DPline As BlockTableRecord
    Dim lastPnt As HMapObjects.HMapBlock = Nothing

    ' Points are keyed "TORTERIOKey_" plus their sort string, so the list order is the
    ' point-number order that both the range fill and the line-code pass rely on. With no points
    ' the command does nothing, and the command prompt is not resent either.
    curHMapPoints = HMap.AppGlobal.getHMapPointsAsList(True)

    If curHMapPoints IsNot Nothing AndAlso curHMapPoints.Count > 0 Then

      ' True means each entered number adds just that point. False means the next number adds
      ' every point after the previous one up to and including it. The keywords Fortlaufend and
      ' Einzelpunkt flip this flag.
      Dim continousPoly As Boolean = True
      ' The lock is held across all prompts and is released only in the outer Finally, after any
      ' transaction there has ended.
      DocLock = HMap.AcadDocHandler.AcadDoc.LockDocument

      Try
        ' The leading carriage return, 79 spaces and a second carriage return blank the previous
        ' text on the command line before the prompt is shown.
        Dim prSelStrP As New PromptStringOptions("" & vbCr & Space(79) & vbCr & "von Punktnummer (ENTER fuer Verbindung ueber LCode): ")
        Dim prStrP As PromptResult = HMap.AcadDocHandler.AcadDocED.GetString(prSelStrP)

        ' A non-blank answer starts the pick-by-number loop, and a bare ENTER takes the line-code
        ' branch. On cancel, neither branch runs and only cleanup happens.
        If prStrP.Status <> PromptStatus.Cancel AndAlso Not prStrP.StringResult Is Nothing AndAlso prStrP.StringResult.Trim.Length > 0 Then
          While prStrP.Status <> PromptStatus.Cancel AndAlso Not prStrP.StringResult Is Nothing AndAlso prStrP.StringResult.Trim.Length > 0
            ' A keyword answer only toggles the mode; it adds no vertex and leaves lastPnt
            ' unchanged.
            Select Case prStrP.StringResult
              Case "Fortlaufend", "Einzelpunkt"
                continousPoly = Not continousPoly
              Case Else
                Dim sSelectedPNr As String = prStrP.StringResult.Trim
                ' The lookup uses the sort form of the typed number, so the input must map to the
                ' same sort string the point list was keyed with. An unknown number only prints a
                ' message and keeps lastPnt.
                Dim sPNrSort As String = HMapObjects.HMapBlock.PnrToSortStr(sSelectedPNr)
                ' Punkt in splitlist suchen
                If curHMapPoints.ContainsKey("TORTERIOKey_" & sPNrSort) Then
                  ' Nummer akzeptiert
                  Dim actPoint As HMapObjects.HMapBlock = curHMapPoints.Item("TORTERIOKey_" & sPNrSort)
                  Dim nextPnt() As Double = {actPoint.PntX, actPoint.PntY, actPoint.PntZ}
                  ' In single-point mode, and for the first number in range mode, only the chosen
                  ' point is appended.
                  If continousPoly Then
                    drawPlineByPNr_PLineAddVertex(HMap.AcadDocHandler.AcadDocCOM, DragPoly3D, DragCoords, nextPnt)
                  Else
                    If lastPnt Is Nothing Then
                      drawPlineByPNr_PLineAddVertex(HMap.AcadDocHandler.AcadDocCOM, DragPoly3D, DragCoords, nextPnt)
                    Else
                      ' These are indices in the sorted list, and the range starts one after the
                      ' previous point. Example: a previous point at index 2 and a current one at
                      ' index 5 give 3 and 5, so the array holds (6 - 3) * 3 = 9 values, for the
                      ' points at 3, 4 and 5.
                      Dim TmpSortListLastValIndex As Integer = curHMapPoints.IndexOfKey("TORTERIOKey_" & lastPnt.PNrSortStr) + 1
                      Dim TmpSortListActValIndex As Integer = curHMapPoints.IndexOfKey("TORTERIOKey_" & actPoint.PNrSortStr)

                      ' If the current point sorts at or before the previous one, nothing is
                      ' added, but lastPnt still moves to it below.
                      If TmpSortListActValIndex >= TmpSortListLastValIndex Then
                        Dim manualOrderedDragCoords() As Double = _
                          New Double(((TmpSortListActValIndex + 1) - TmpSortListLastValIndex) * 3 - 1) {}
                        Dim ManualCoordsCount As Integer = 0

                        ' The loop walks the list in order and copies points whose sort string
                        ' lies after the previous point and up to the current one. It stops at the
                        ' first point beyond the current one.
                        For Each kvp As KeyValuePair(Of String, HMapObjects.HMapBlock) In curHMapPoints
                          Dim curIterationPoint As HMapObjects.HMapBlock = kvp.Value
                          If curIterationPoint.PNrSortStr > lastPnt.PNrSortStr AndAlso curIterationPoint.PNrSortStr <= actPoint.PNrSortStr Then
                            manualOrderedDragCoords(ManualCoordsCount) = curIterationPoint.PntX
                            manualOrderedDragCoords(ManualCoordsCount + 1) = curIterationPoint.PntY
                            manualOrderedDragCoords(ManualCoordsCount + 2) = curIterationPoint.PntZ
                            ManualCoordsCount += 3
                          ElseIf curIterationPoint.PNrSortStr > actPoint.PNrSortStr Then
                            Exit For
                          End If
                        Next kvp
                        ' The whole range is passed in one call, so the preview polyline is
                        ' rebuilt once per entered number.
                        drawPlineByPNr_PLineAddVertex(HMap.AcadDocHandler.AcadDocCOM, DragPoly3D, DragCoords, manualOrderedDragCoords)
                      End If
                    End If
                  End If
                  ' Every accepted number becomes the start of the next range, whether or not a
                  ' range was added.
                  lastPnt = actPoint
                Else
                  ' Nummer nicht gefunden
                  TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("Punktnummer '" & sSelectedPNr & "' nicht gültig", True, False, True)
                End If
            End Select

            ' Follow-up prompts use GetKeywords with arbitrary input, so either a point number or
            ' the keyword for the inactive mode can be typed. An empty answer or a cancel ends the
            ' loop.
            Dim prKeyOpt As PromptKeywordOptions = Nothing
            If lastPnt Is Nothing Then
              prKeyOpt = New PromptKeywordOptions("" & vbCr & Space(79) & vbCr & "von Punktnummer: ")
              prKeyOpt.AllowArbitraryInput = True
            Else
              If continousPoly Then
                prKeyOpt = New PromptKeywordOptions("" & vbCr & Space(79) & vbCr & "Nächster EinzelPunkt: ")
                prKeyOpt.Keywords.Add("Fortlaufend")
                prKeyOpt.AllowArbitraryInput = True
              Else
                prKeyOpt = New PromptKeywordOptions("" & vbCr & Space(79) & vbCr & "fortlaufend bis Punkt: ")
                prKeyOpt.Keywords.Add("Einzelpunkt")
                prKeyOpt.AllowArbitraryInput = True
              End If
            End If
            prStrP = HMap.AcadDocHandler.AcadDocED.GetKeywords(prKeyOpt)
          End While
        ElseIf prStrP.Status <> PromptStatus.Cancel AndAlso Not prStrP.StringResult Is Nothing AndAlso prStrP.StringResult.Trim.Length = 0 Then
          ' In the line-code branch, consecutive points in sort order are joined when the later
          ' one carries line code '-'. Each unbroken run of such joins becomes one linestring in
          ' ColliderLinestringLookup.
          Dim activePnr As Point3d = New Point3d()
          Dim ColliderLinestringLookup As Collection = New Collection()
          Dim ColliderLinestring As Point3dCollection = Nothing
          ' The counter i makes the first point only a start position, because it has no
          ' predecessor to join to.
          Dim i As Integer = 0

          ' ColliderLine-Linestrings finden
          For Each curItem As KeyValuePair(Of String, HMapObjects.HMapBlock) In curHMapPoints
            Dim nextPnt As HMapObjects.HMapBlock = curItem.Value
            Dim nextPntPnr3d As Point3d = New Point3d(nextPnt.PntX, nextPnt.PntY, nextPnt.PntZ)
            Dim curLCode041 As String
            If i > 0 Then
              curLCode041 = ""
              Try
                ' The LCODE attribute is used when it is set and non-empty. Otherwise, or if
                ' reading it throws, LCodeInternal is used; if that also throws, the code stays
                ' empty and the point breaks the run.
                If nextPnt("LCODE") Is Nothing OrElse nextPnt("LCODE").ToString = "" Then
                  curLCode041 = nextPnt.LCodeInternal.ToString
                ElseIf Not nextPnt("LCODE") Is Nothing Then
                  curLCode041 = nextPnt("LCODE").ToString
                End If
              Catch ex As Exception
                Try
                  curLCode041 = nextPnt.LCodeInternal.ToString
                Catch ex2 As Exception
                  curLCode041 = ""
                End Try
              End Try

              ' Example: for points A, B, C, D with codes B='-', C='-' and D='x', one linestring
              ' A, B, C is built and closed off when D is reached. Contains skips coordinates
              ' already in the run, so a point that repeats an earlier position is not added
              ' twice.
              If curLCode041 = "-" Then
                ' discontinous PNr from L-code?
                If ColliderLinestring Is Nothing Then
                  ColliderLinestring = New Point3dCollection()
                End If
                If Not ColliderLinestring.Contains(activePnr) Then ColliderLinestring.Add(activePnr)
                If Not ColliderLinestring.Contains(nextPntPnr3d) Then ColliderLinestring.Add(nextPntPnr3d)
              ElseIf Not ColliderLinestring Is Nothing Then
                ColliderLinestringLookup.Add(ColliderLinestring)
                ColliderLinestring = Nothing
              End If
            End If
            activePnr = nextPntPnr3d
            i += 1
          Next
          ' A run still open after the last point is kept as well.
          If Not ColliderLinestring Is Nothing Then
            ColliderLinestringLookup.Add(ColliderLinestring)
            ColliderLinestring = Nothing
          End If
          Try
            ' A transaction is opened only when at least one linestring exists; otherwise the user
            ' gets a message and the drawing is untouched.
            If Not ColliderLinestringLookup Is Nothing AndAlso ColliderLinestringLookup.Count > 0 Then
              tr = HMap.AcadDocHandler.AcadDocDB.TransactionManager.StartTransaction()
              Dim blockTabRec As BlockTableRecord = getModelSpace(tr, HMap.AcadDocHandler.AcadDocDB, OpenMode.ForWrite)

              ' Linestrings erzeugen
              For Each curLinestring3DCollection As Point3dCollection In ColliderLinestringLookup
                Dim blockentity3DPoly As Entity = Nothing
                ' With Draw3D set, the Z values are kept in a simple, open Polyline3d. Otherwise
                ' only X and Y go into a lightweight Polyline with zero bulge and width.
                If Draw3D Then
                  blockentity3DPoly = New Polyline3d(Poly3dType.SimplePoly, curLinestring3DCollection, False)
                Else
                  Dim poly As Polyline = New Polyline()
                  For Each curPnt As Point3d In curLinestring3DCollection
                    poly.AddVertexAt(poly.NumberOfVertices, New Point2d(curPnt.X, curPnt.Y), 0.0, 0.0, 0.0)
                  Next curPnt
                  blockentity3DPoly = poly
                End If
                blockTabRec.AppendEntity(blockentity3DPoly)
                tr.AddNewlyCreatedDBObject(blockentity3DPoly, True)
              Next curLinestring3DCollection
              ' One commit covers all linestrings. If any step throws first, the transaction is
              ' disposed uncommitted and none of them is kept.
              tr.Commit()
            Else
              TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage(vbCrLf & "Keine Punkte mit LinienCode '-' vorhanden", True, False, True)
            End If
          Catch ex As Exception
            MessageAdd("Fehler bei Linienerstellung ueber LCode", "TORTERIO.HMap.AppGlobal.drawPlineByPNr", ex, MsgTypes.All, False, Nothing)
          Finally
            If Not tr Is Nothing Then
              tr.Dispose()
              tr = Nothing
            End If
          End Try
        End If

      Catch ex As Exception
        MessageAdd("Fehler bei Linienerstellung", "TORTERIO.HMap.AppGlobal.drawPlineByPNr", ex, MsgTypes.All, False, Nothing)
      Finally
        ' In 2D mode the preview 3D polyline is replaced: its X and Y become a lightweight
        ' polyline, and the COM object is erased by handle in the same transaction. In 3D mode the
        ' preview itself stays as the result. The line-code branch never sets DragPoly3D, so it
        ' skips this step.
        If Draw3D = False AndAlso Not DragPoly3D Is Nothing Then
          Try
            tr = HMap.AcadDocHandler.AcadDocDB.TransactionManager.StartTransaction()
            blockentity3DPline = getModelSpace(tr, HMap.AcadDocHandler.AcadDocDB, OpenMode.ForWrite)
            Dim blockentity3DPoly As New Polyline
            ' DragCoords holds three values per vertex. Nine values give vertices 0 to 2, built
            ' from elements 0-1, 3-4 and 6-7, and the Z values are dropped.
            For i As Integer = 0 To CInt((DragCoords.GetUpperBound(0) + 1) / 3) - 1
              blockentity3DPoly.AddVertexAt(blockentity3DPoly.NumberOfVertices, New Point2d(DragCoords(i * 3), DragCoords(i * 3 + 1)), 0.0, 0.0, 0.0)
            Next i
            blockentity3DPline.AppendEntity(blockentity3DPoly)
            tr.AddNewlyCreatedDBObject(blockentity3DPoly, True)

            getObjectByHandle(tr, HMap.AcadDocHandler.AcadDocDB, DragPoly3D.Handle, OpenMode.ForWrite).Erase(True)

            tr.Commit()
          Catch ex As Exception
            MessageAdd("Fehler bei Linienerstellung (2D)", "TORTERIO.HMap.AppGlobal.drawPlineByPNr", ex, MsgTypes.All, False, Nothing)
          Finally
            If Not tr Is Nothing Then
              tr.Dispose()
              tr = Nothing
            End If
          End Try
        End If

        ' The lock is released only after the conversion transaction above has been disposed.
        If Not DocLock Is Nothing Then
          DocLock.Dispose()
          DocLock = Nothing
        End If

        ' The command prompt is resent on every exit path once points existed, including after
        ' errors.
        TORTERIOAcadConn.TORTERIOAcConn.AcSendCommandPrompt()
      End Try

    End If
  End Sub

  ''' <summary>
  ''' The method appends NextPnt's values to the flat list and keeps the preview in step. The COM 3D
  ''' polyline is created in model space only once six values, or two points, exist. Later calls
  ''' replace its Coordinates as a whole, and Update redraws it. Example: the first single point
  ''' makes the list 3 values long and creates nothing; the second makes it 6 long and creates the
  ''' polyline.
  ''' </summary>
  Private Shared Sub drawPlineByPNr_PLineAddVertex(ByRef AcadDocCOM As Autodesk.AutoCAD.Interop.IAcadDocument, _
                                                   ByRef Poly3DCOM As Autodesk.AutoCAD.Interop.Common.Acad3DPolyline, _
                                                   ByRef PLineCoords() As Double, NextPnt() As Double)
    ' Punkt zu Drag hinzufügen
    If PLineCoords Is Nothing Then
      ' The first call takes over the passed array itself; ReDim Preserve in later calls allocates
      ' a new one.
      PLineCoords = NextPnt
    Else
      Dim DragCoordsMaxIndex As Integer = PLineCoords.GetUpperBound(0) + 1
      ' The new upper bound is the old upper bound plus the length of NextPnt, and copying starts
      ' at the old length. For example, 6 existing values plus 3 new ones fill indices 6 to 8.
      ReDim Preserve PLineCoords(PLineCoords.GetUpperBound(0) + NextPnt.GetUpperBound(0) + 1)
      NextPnt.CopyTo(PLineCoords, DragCoordsMaxIndex)
    End If
    If Poly3DCOM Is Nothing And PLineCoords.GetUpperBound(0) >= 5 Then
      Poly3DCOM = HMap.AcadDocHandler.AcadDocCOM.ModelSpace.Add3DPoly(PLineCoords)
    ElseIf Not Poly3DCOM Is Nothing Then
      Poly3DCOM.Coordinates = PLineCoords
    End If
    If Not Poly3DCOM Is Nothing Then
      Poly3DCOM.Update()
    End If
  End Sub

  ''' <summary>
  ''' create CAD-Signatur 'Boeschung'
  ''' </summary>
  ''' <remarks></remarks>
  Public Shared Sub createSigBoesch()
    ' The transaction is committed only when createSig returns an object. Otherwise the
    ' transaction is disposed uncommitted, which rolls back whatever createSig wrote through it.
    Dim AcadDoc As Document = Nothing
    Dim DocLock As DocumentLock = Nothing
    Dim tr As Transaction = Nothing

    Try
      AcadDoc = HMap.AcadDocHandler.AcadDoc
      DocLock = AcadDoc.LockDocument

      tr = AcadDoc.Database.TransactionManager.StartTransaction()

      Dim sigCAD As HMapObjects.HMapSigBoesch = HMapObjects.HMapSigBoesch.createSig(tr, AcadDoc)

      If Not sigCAD Is Nothing Then
        tr.Commit()
      End If

    Catch ex As Exception
      MessageAdd("Fehler bei Boeschungserstellung", "TORTERIO.HMap.AppGlobal.createSigBoesch", ex, MsgTypes.All, False, Nothing)
    Finally
      ' The transaction is ended before the document lock is released. The same order is kept in
      ' every command here.
      If Not tr Is Nothing Then
        tr.Dispose()
        tr = Nothing
      End If
      If Not DocLock Is Nothing Then
        DocLock.Dispose()
        DocLock = Nothing
      End If
      If Not AcadDoc Is Nothing Then
        AcadDoc = Nothing
      End If
    End Try

  End Sub

  ''' <summary>
  ''' create CAD-Signatur 'Mauer' (1-seitig)
  ''' </summary>
  ''' <remarks></remarks>
  Public Shared Sub createSigMauer1K()
    createSigMauer(False)
  End Sub

  ''' <summary>
  ''' create CAD-Signatur 'Mauer' (2-seitig)
  ''' </summary>
  ''' <remarks></remarks>
  Public Shared Sub createSigMauer2K()
    createSigMauer(True)
  End Sub

  ''' <summary>
  ''' twoK is False from createSigMauer1K and True from createSigMauer2K. The cleanup has its own
  ''' Try, so an exception while disposing is reported rather than left to escape the command.
  ''' </summary>
  Private Shared Sub createSigMauer(ByVal twoK As Boolean)
    Dim AcadDoc As Document = Nothing
    Dim DocLock As DocumentLock = Nothing
    Dim tr As Transaction = Nothing

    Try
      AcadDoc = HMap.AcadDocHandler.AcadDoc
      DocLock = AcadDoc.LockDocument

      tr = AcadDoc.Database.TransactionManager.StartTransaction()

      Dim sigCAD As HMapObjects.HMapSigMauer = HMapObjects.HMapSigMauer.createSig(tr, AcadDoc, twoK)

      If Not sigCAD Is Nothing Then
        tr.Commit()
      End If

    Catch ex As Exception
      MessageAdd("Fehler bei Mauererstellung", "TORTERIO.HMap.AppGlobal.createSigMauer", ex, MsgTypes.All, False, Nothing)
    Finally
      Try
        If Not tr Is Nothing Then
          tr.Dispose()
          tr = Nothing
        End If
        If Not DocLock Is Nothing Then
          DocLock.Dispose()
          DocLock = Nothing
        End If
        If Not AcadDoc Is Nothing Then
          AcadDoc = Nothing
        End If
      Catch ex As Exception
        MessageAdd("Fehler bei Mauererstellung (2)", "TORTERIO.HMap.AppGlobal.createSigMauer", ex, MsgTypes.All, False, Nothing)
      End Try
    End Try

  End Sub

  ''' <summary>
  ''' create CAD-Signatur 'Zaun' (Variante 0)
  ''' </summary>
  ''' <remarks></remarks>
  Public Shared Sub createSigZaun0()
    createSigZaun(0)
  End Sub
  ''' <summary>
  ''' create CAD-Signatur 'Zaun' (Variante 1)
  ''' </summary>
  ''' <remarks></remarks>
  Public Shared Sub createSigZaun1()
    createSigZaun(1)
  End Sub

  ''' <summary>
  ''' create CAD-Signatur 'Zaun' (Variante 2)
  ''' </summary>
  ''' <remarks></remarks>
  Public Shared Sub createSigZaun2()
    createSigZaun(2)
  End Sub

  ''' <summary>
  ''' create CAD-Signatur 'Zaun' (Variante 3)
  ''' </summary>
  ''' <remarks></remarks>
  Public Shared Sub createSigZaun3()
    createSigZaun(3)
  End Sub

  ''' <summary>
  ''' create CAD-Signatur 'Zaun' (variabler Zaun)
  ''' </summary>
  ''' <remarks></remarks>
  Public Shared Sub createSigZaun4()
    createSigZaun(4)
  End Sub

  ''' <summary>
  ''' CalcType is 0 to 3 for the fixed variants and 4 for the variable fence, and it is passed
  ''' unchanged to HMapSigZaun.createSig.
  ''' </summary>
  Private Shared Sub createSigZaun(ByVal CalcType As Integer)
    Dim AcadDoc As Document = Nothing
    Dim DocLock As DocumentLock = Nothing
    Dim tr As Transaction = Nothing

    Try
      AcadDoc = HMap.AcadDocHandler.AcadDoc
      DocLock = AcadDoc.LockDocument

      tr = AcadDoc.Database.TransactionManager.StartTransaction()

      Dim sigCAD As HMapObjects.HMapSigZaun = HMapObjects.HMapSigZaun.createSig(tr, AcadDoc, CalcType)

      If Not sigCAD Is Nothing Then
        tr.Commit()
      End If

    Catch ex As Exception
      MessageAdd("Fehler bei Zaunerstellung", "TORTERIO.HMap.AppGlobal.createSigZaun", ex, MsgTypes.All, False, Nothing)
    Finally
      If Not tr Is Nothing Then
        tr.Dispose()
        tr = Nothing
      End If
      If Not DocLock Is Nothing Then
        DocLock.Dispose()
        DocLock = Nothing
      End If
      If Not AcadDoc Is Nothing Then
        AcadDoc = Nothing
      End If
    End Try

  End Sub

  ''' <summary>
  ''' create CAD-Signatur 'Treppe'
  ''' </summary>
  ''' <remarks></remarks>
  Public Shared Sub createSigTreppe()
    Dim AcadDoc As Document = Nothing
    Dim DocLock As DocumentLock = Nothing
    Dim tr As Transaction = Nothing

    Try
      AcadDoc = HMap.AcadDocHandler.AcadDoc
      DocLock = AcadDoc.LockDocument

      tr = AcadDoc.Database.TransactionManager.StartTransaction()

      Dim sigCAD As HMapObjects.HMapSigTreppe = HMapObjects.HMapSigTreppe.createSig(tr, AcadDoc, True)

      If Not sigCAD Is Nothing Then
        tr.Commit()
      End If

    Catch ex As Exception
      MessageAdd("Fehler bei Treppenerstellung", "TORTERIO.HMap.AppGlobal.createSigTreppe", ex, MsgTypes.All, False, Nothing)
    Finally
      If Not tr Is Nothing Then
        tr.Dispose()
        tr = Nothing
      End If
      If Not DocLock Is Nothing Then
        DocLock.Dispose()
        DocLock = Nothing
      End If
      If Not AcadDoc Is Nothing Then
        AcadDoc = Nothing
      End If
    End Try

  End Sub

  ''' <summary>
  ''' Signatur updaten
  ''' </summary>
  ''' <remarks></remarks>
  Public Shared Sub updateSig1()
    updateSig(True)
  End Sub
  Public Shared Sub updateSig2()
    updateSig(False)
  End Sub
  ''' <summary>
  ''' SelectManual is True from updateSig1 and False from updateSig2, and it goes to the selection
  ''' helper together with the HMapSig extended-data name. Document events are switched off for the
  ''' whole update and switched back on in Finally, even after an error.
  ''' </summary>
  Private Shared Sub updateSig(ByVal SelectManual As Boolean)
    Dim AcadDoc As Document = Nothing
    Dim DocLock As DocumentLock = Nothing
    Dim tr As Transaction = Nothing
    Dim ss As SelectionSet
    Dim hmapSel As HMapSelection

    Try
      AcadDoc = HMap.AcadDocHandler.AcadDoc
      DocLock = AcadDoc.LockDocument

      tr = AcadDoc.Database.TransactionManager.StartTransaction()

      HMap.AcadDocHandler.EnableEvents = False

      ss = getSelectionSet_ByEEDAppName(AcadDoc.Editor, "HMapSig", SelectManual, vbCr & "Signaturen für Update auswählen: ", False)

      If Not ss Is Nothing AndAlso ss.GetObjectIds.Length > 0 Then
        Dim dbObj As DBObject
        hmapSel = New HMapSelection

        ' Each selected object is opened for read and folded into one HMapSelection. The geometry
        ' update and the commit run only if that selection ended up non-empty.
        For Each so As SelectedObject In ss
          dbObj = getObjectByObjectID(tr, so.ObjectId, OpenMode.ForRead)
          HMapObjects.getHMapSelFromDBObj(tr, AcadDoc, dbObj, hmapSel)
        Next

        If hmapSel.Count("") > 0 Then
          HMapSelection.updateSigGeoms(tr, AcadDoc, hmapSel)
          tr.Commit()
        End If

      End If

    Catch ex As Exception
      MessageAdd("Fehler bei Signatur-Update", "TORTERIO.HMap.AppGlobal.updateSig", ex, MsgTypes.All, False, Nothing)
    Finally
      If Not tr Is Nothing Then
        tr.Dispose()
        tr = Nothing
      End If
      If Not DocLock Is Nothing Then
        DocLock.Dispose()
        DocLock = Nothing
      End If
      If Not AcadDoc Is Nothing Then
        AcadDoc = Nothing
      End If

      HMap.AcadDocHandler.EnableEvents = True
    End Try
  End Sub

  ''' <summary>
  ''' Signatur explodieren
  ''' </summary>
  ''' <remarks></remarks>
  Public Shared Sub explodeSig1()
    explodeSig("HMapSig", False)
  End Sub
  Public Shared Sub explodeSig2()
    explodeSig("HMapSig", True)
  End Sub
  Public Shared Sub explodeBM1()
    explodeSig("HMapSig", True)
  End Sub
  ''' <summary>
  ''' explodeSig1 keeps the signature lines by passing False, while explodeSig2 and explodeBM1 pass
  ''' True to erase them; all three use the HMapSig application name. Selection here always passes
  ''' True for the manual flag, and the event switching and conditional commit work as in updateSig.
  ''' </summary>
  Private Shared Sub explodeSig(ByVal XDataAppName As String, ByVal EraseSigLines As Boolean)
    Dim AcadDoc As Document = Nothing
    Dim DocLock As DocumentLock = Nothing
    Dim tr As Transaction = Nothing
    Dim ss As SelectionSet
    Dim hmapSel As HMapSelection

    Try
      AcadDoc = HMap.AcadDocHandler.AcadDoc
      DocLock = AcadDoc.LockDocument

      tr = AcadDoc.Database.TransactionManager.StartTransaction()

      HMap.AcadDocHandler.EnableEvents = False

      ss = getSelectionSet_ByEEDAppName(AcadDoc.Editor, XDataAppName, True, vbCr & "Elemente für 'Ursprung' auswählen: ", False)

      If Not ss Is Nothing AndAlso ss.GetObjectIds.Length > 0 Then
        Dim dbObj As DBObject
        hmapSel = New HMapSelection

        For Each so As SelectedObject In ss
          dbObj = getObjectByObjectID(tr, so.ObjectId, OpenMode.ForRead)
          HMapObjects.getHMapSelFromDBObj(tr, AcadDoc, dbObj, hmapSel)
        Next

        If hmapSel.Count("") > 0 Then
          HMapSelection.explodeSigGeoms(tr, AcadDoc, hmapSel, EraseSigLines)
          tr.Commit()
        End If
      End If

    Catch ex As Exception
      MessageAdd("Fehler beim Explodieren der Signatur", "TORTERIO.HMap.AppGlobal.explodeSig", ex, MsgTypes.All, False, Nothing)
    Finally
      If Not tr Is Nothing Then
        tr.Dispose()
        tr = Nothing
      End If
      If Not DocLock Is Nothing Then
        DocLock.Dispose()
        DocLock = Nothing
      End If
      If Not AcadDoc Is Nothing Then
        AcadDoc = Nothing
      End If

      HMap.AcadDocHandler.EnableEvents = True
    End Try
  End Sub

End Class
