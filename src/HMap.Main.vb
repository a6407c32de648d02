' Holds AutoCAD commands that work on the traffic objects (masts, Betrachtung blocks and VZ
' blocks) which VerkehrObjFunctions.getObjectsFromDWG collects from the active drawing. They
' re-anchor the reference attributes of these blocks to their linked objects, scale blocks about
' their mast by a prompted factor, and append GZ entries from a text file to the DB_IDSTR
' attribute. The three drawing-editing commands share one sequence: save the last message ID and
' the AcadDocHandler event flag, switch events off, lock the document and open a single
' transaction, commit only on the success path, dispose transaction and lock in Finally, then show
' new messages and restore the event flag. A fourth command re-runs pAppGlobal's reference-line
' drawing routine with manual selection turned off.
Imports ISHOBDBASAECACXOTHERLib
Imports TORTERIO.HMap.HMapVerkDB2
Imports System.Windows.Forms
Imports TORTERIO.HMap.BBUtils
Imports System.ComponentModel
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports TORTERIO.TORTERIOTools.TORTERIOHelpers
Imports TORTERIO.HMap.HMapDGM.DGMCode
Imports TORTERIO.HMap.HMapDGM.DGMDatamanagement.DGMTile
Imports TORTERIO.HMap.HMapDGM.DGMBaumDB
Imports TORTERIO.TORTERIOAcadConn
Imports System.Runtime.InteropServices.Marshal
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools

Partial Public Class HMapLoad

  Partial Public Class HMapCommands


    '***** AutoCAD Commands for VerkehrDB *****'

    <Autodesk.AutoCAD.Runtime.CommandMethod("HMapVerkehr_ResetVerweisAttByID", CommandFlags.Redraw)> _
    Public Shared Sub HMapVerkehr_ResetVerweisAttByID()
      ' Saving the current message ID lets the end of the command show only the messages added
      ' while it ran.
      Dim LastMsgID As Long = TORTERIOTools.TORTERIOMessaging.MessagesLastID
      Dim acDoc As Document = Nothing
      Dim acDLock As DocumentLock = Nothing
      Dim acTrans As Transaction = Nothing
      ' The event flag is saved before it is switched off, so the caller's setting comes back at
      ' the end rather than being forced to True.
      Dim acEvents_Old As Boolean = AcadDocHandler.EnableEvents


      AcadDocHandler.EnableEvents = False

      Try

        ' With no active document acDoc stays Nothing, and LockDocument throws; the Catch turns
        ' this into an "unknown error" message.
        acDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        acDLock = acDoc.LockDocument
        ' All edits go through this one transaction, and Commit is called only inside the
        ' non-empty branch. Any other path, including an exception, reaches Dispose without a
        ' commit, so the attribute changes are rolled back together.
        acTrans = acDoc.TransactionManager.StartTransaction

        If ModuleEnabled_VerkehrDB = True Then

          Dim verkObjects As VerkehrObjects = VerkehrObjFunctions.getObjectsFromDWG(acDoc, acTrans, True, False)

          If Not verkObjects Is Nothing AndAlso verkObjects.Count() > 0 Then

            ' The Select Case dispatches on the runtime type name. Masts are skipped because they
            ' are only targets of references, never holders of them.
            For Each verkObject As VerkehrObj_Base In verkObjects.VerkehrObjArr

              Select Case verkObject.GetType.Name

                Case GetType(VerkehrObj_Mast).Name
                  'nichts unternehmen

                Case GetType(VerkehrObj_Betrachtung).Name

                  Dim bref As BlockReference = getObjectByObjectID(acTrans, verkObject.GeomObjID, OpenMode.ForRead)
                  Dim mastID As String = BlockRefGetAttValue(acTrans, bref.AttributeCollection, "MAST_ID")
                  ' The reference attribute is found by a wildcard tag pattern and opened for
                  ' write. Blocks without such an attribute are left untouched.
                  Dim attRef_Mast As AttributeReference = BlockRefGetAttRefLike(acTrans, bref.AttributeCollection, "$BLINSLINE_MAST;*", OpenMode.ForWrite)

                  If Not attRef_Mast Is Nothing Then
                    Dim mastFounds() As VerkehrObj_Base = verkObjects.getVerkehrObject_ByID(GetType(VerkehrObj_Mast), mastID, False)
                    ' GetUpperBound(0) = 0 means exactly one mast matched. With no match or with
                    ' duplicates the Else branch runs. For example, two masts sharing the same ID
                    ' give an upper bound of 1, and the attribute is then placed at the block's
                    ' own position.
                    If Not mastFounds Is Nothing AndAlso mastFounds.GetUpperBound(0) = 0 Then
                      Dim bref_mast As BlockReference = getObjectByObjectID(acTrans, mastFounds(0).GeomObjID, OpenMode.ForRead)
                      setPositionPoint(attRef_Mast, bref_mast.Position)
                      ' Both branches write "X", so after the command every found reference
                      ' attribute holds the same text and differs only in position.
                      attRef_Mast.TextString = "X"
                    Else
                      setPositionPoint(attRef_Mast, bref.Position)
                      attRef_Mast.TextString = "X"
                    End If
                  End If

                Case GetType(VerkehrObj_VZ).Name

                  Dim bref As BlockReference = getObjectByObjectID(acTrans, verkObject.GeomObjID, OpenMode.ForRead)
                  Dim mastID As String = BlockRefGetAttValue(acTrans, bref.AttributeCollection, "MAST_ID")
                  Dim attRef_Mast As AttributeReference = BlockRefGetAttRefLike(acTrans, bref.AttributeCollection, "$BLINSLINE_MAST;*", OpenMode.ForWrite)

                  If Not attRef_Mast Is Nothing Then
                    ' The same exactly-one rule applies here, but the lookup is called with True
                    ' as its third argument, whereas the Betrachtung case passes False.
                    Dim mastFounds() As VerkehrObj_Base = verkObjects.getVerkehrObject_ByID(GetType(VerkehrObj_Mast), mastID, True)
                    If Not mastFounds Is Nothing AndAlso mastFounds.GetUpperBound(0) = 0 Then
                      Dim bref_mast As BlockReference = getObjectByObjectID(acTrans, mastFounds(0).GeomObjID, OpenMode.ForRead)
                      setPositionPoint(attRef_Mast, bref_mast.Position)
                      attRef_Mast.TextString = "X"
                    Else
                      setPositionPoint(attRef_Mast, bref.Position)
                      attRef_Mast.TextString = "X"
                    End If
                  End If

                  ' A VZ carries a second reference, to its Betrachtung through MASTSICHT_ID. It
                  ' is handled with the same exactly-one rule, independently of the mast reference
                  ' above.
                  Dim attRef_Sicht As AttributeReference = BlockRefGetAttRefLike(acTrans, bref.AttributeCollection, "$BLINSLINE_MASTSICHT;*", OpenMode.ForWrite)
                  Dim sichtID As String = BlockRefGetAttValue(acTrans, bref.AttributeCollection, "MASTSICHT_ID")

                  If Not attRef_Sicht Is Nothing Then
                    Dim betrFounds() As VerkehrObj_Base = verkObjects.getVerkehrObject_ByID(GetType(VerkehrObj_Betrachtung), sichtID, True)
                    If Not betrFounds Is Nothing AndAlso betrFounds.GetUpperBound(0) = 0 Then
                      Dim bref_betr As BlockReference = getObjectByObjectID(acTrans, betrFounds(0).GeomObjID, OpenMode.ForRead)
                      setPositionPoint(attRef_Sicht, bref_betr.Position)
                      attRef_Sicht.TextString = "X"
                    Else
                      setPositionPoint(attRef_Sicht, bref.Position)
                      attRef_Sicht.TextString = "X"
                    End If
                  End If

              End Select
            Next

            ' The commit is reached only when objects were found, so a drawing without traffic
            ' objects is left unchanged.
            acTrans.Commit()

          Else
            MessageAdd("Keine Verkehrszeichen in der aktuellen Zeichnung gefunden, Abbruch", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_ResetVerweisAttByID", , , False)
          End If
        Else
          MessageAdd("Modul VerkehrDB ist nicht aktiviert, Abbruch", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_ResetVerweisAttByID", , , False)
        End If

      Catch ex As System.Exception
        MessageAdd("Unbekannter Fehler aufgetreten", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_ResetVerweisAttByID", ex, , False)
      Finally
        If Not acTrans Is Nothing Then
          acTrans.Dispose()
          acTrans = Nothing
        End If
        If Not acDLock Is Nothing Then
          acDLock.Dispose()
          acDLock = Nothing
        End If
      End Try

      '---------------      Fehler anzeigen      ---------------
      If LastMsgID < TORTERIOTools.TORTERIOMessaging.MessagesLastID Then               'wurde eine Fehlermeldung erzeugt?
        ' Shows all messages with IDs above LastMsgID, covering both the abort notices and the
        ' exception text.
        TORTERIOTools.TORTERIOMessaging.MessagesShow(LastMsgID, , , , False)
      End If

      ' Events are restored only after the messages are shown, because every exception inside the
      ' Try is caught and never skips this line.
      AcadDocHandler.EnableEvents = acEvents_Old

    End Sub

    <Autodesk.AutoCAD.Runtime.CommandMethod("HMapVerkehr_updateVerweisLinienAll", CommandFlags.Redraw)> _
    Public Shared Sub HMapVerkehr_updateVerweisLinienAll()
      Try
        ' The flag is cleared for this call and set back to True afterwards, so other
        ' uses of the drawing routine see it True.
        pAppGlobal.pZuweisenVerkehr_VerweisLinieDraw_Selectmanually = False
        pAppGlobal.zuweisenVerkehr_VerweisLinieDraw()
        pAppGlobal.pZuweisenVerkehr_VerweisLinieDraw_Selectmanually = True
      Catch ex As System.Exception
        MsgBox("Fehler bei HMapVerkehr_updateVerweisLinienAll: " & vbNewLine & ex.Message)
      Finally
        ' The flag is also reset here so that it is True again even if the drawing routine threw
        ' and the line after the call never ran.
        pAppGlobal.pZuweisenVerkehr_VerweisLinieDraw_Selectmanually = True
      End Try
    End Sub

    <Autodesk.AutoCAD.Runtime.CommandMethod("HMapVerkehr_ScaleVzGlobal", CommandFlags.Redraw)> _
    Public Shared Sub HMapVerkehr_ScaleVzGlobal()
      Dim LastMsgID As Long = TORTERIOTools.TORTERIOMessaging.MessagesLastID
      Dim acDoc As Document = Nothing
      Dim acDLock As DocumentLock = Nothing
      Dim acTrans As Transaction = Nothing
      Dim acEvents_Old As Boolean = AcadDocHandler.EnableEvents


      ' Events are disabled for the whole command so that the scaling transforms are applied
      ' without triggering document event handling.
      AcadDocHandler.EnableEvents = False

      Try

        acDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        acDLock = acDoc.LockDocument
        acTrans = acDoc.TransactionManager.StartTransaction

        If ModuleEnabled_VerkehrDB = True Then

          Dim verkObjects As VerkehrObjects = VerkehrObjFunctions.getObjectsFromDWG(acDoc, acTrans, True, False)

          If Not verkObjects Is Nothing AndAlso verkObjects.Count() > 0 Then

            'Scale festlegen
            Dim pP_SCL As Autodesk.AutoCAD.EditorInput.PromptDoubleOptions = New Autodesk.AutoCAD.EditorInput.PromptDoubleOptions("Skalierungsfaktor: ")
            ' Negative, zero and empty input is rejected. Pressing Enter returns the default of 1,
            ' which the check below treats as nothing to do.
            pP_SCL.AllowNegative = False
            pP_SCL.AllowNone = False
            pP_SCL.AllowZero = False
            pP_SCL.DefaultValue = 1
            pP_SCL.UseDefaultValue = True
            Dim pRST_SCL As Autodesk.AutoCAD.EditorInput.PromptDoubleResult = acDoc.Editor.GetDouble(pP_SCL)

            ' A cancelled prompt or a factor of exactly 1 skips the loop, but the transaction is
            ' still committed below with no changes.
            If pRST_SCL.Status = Autodesk.AutoCAD.EditorInput.PromptStatus.OK AndAlso pRST_SCL.Value <> 1 Then

              For Each verkObject As VerkehrObj_Base In verkObjects.VerkehrObjArr

                Select Case verkObject.GetType.Name

                  Case GetType(VerkehrObj_Mast).Name
                    'nichts unternehmen

                  Case GetType(VerkehrObj_Betrachtung).Name

                    Dim betrObj As VerkehrObj_Betrachtung = verkObject
                    ' The Betrachtung is scaled about the position of its parent mast. If no
                    ' parent is found, an error naming the block handle in hex is recorded and the
                    ' loop continues with the next object.
                    Dim mastObj As VerkehrObj_Mast = betrObj.getParentObj(acTrans, verkObjects, False)

                    If Not mastObj Is Nothing Then
                      Dim bref_mast As BlockReference = getObjectByObjectID(acTrans, mastObj.GeomObjID, OpenMode.ForRead)
                      Dim mastObj_Pos As Point3d = bref_mast.Position
                      Dim betrObj_BrefEnt As Entity = getObjectByObjectID(acTrans, betrObj.GeomObjID, OpenMode.ForWrite)

                      ' Matrix3d.Scaling moves every point away from the base point by the factor.
                      ' For example, with factor 2 and the mast at (100,50,0), a block at
                      ' (103,54,0) moves to (106,58,0) and doubles in size.
                      Dim oMatrix As Matrix3d = Matrix3d.Scaling(pRST_SCL.Value, mastObj_Pos)
                      betrObj_BrefEnt.TransformBy(oMatrix)
                    Else
                      MessageAdd("Fehler: Betrachtung ohne Befestigung/Mast gefunden (Handle: '&h" & Hex(betrObj.GeomObjID.Handle.Value) & "')", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_ScaleVzGlobal")
                    End If

                  Case GetType(VerkehrObj_VZ).Name

                    Dim vzObj As VerkehrObj_VZ = verkObject
                    ' A VZ is scaled about its mast, reached through its Betrachtung, not about
                    ' the Betrachtung itself. Because the Betrachtung and its VZ share the same
                    ' base point, their layout relative to each other is kept while both grow or
                    ' shrink.
                    Dim betrObj As VerkehrObj_Betrachtung = vzObj.getParentObj(acTrans, verkObjects, False)

                    If Not betrObj Is Nothing Then

                      Dim mastObj As VerkehrObj_Mast = betrObj.getParentObj(acTrans, verkObjects, False)

                      If Not mastObj Is Nothing Then

                        Dim bref_mast As BlockReference = getObjectByObjectID(acTrans, mastObj.GeomObjID, OpenMode.ForRead)
                        Dim mastObj_Pos As Point3d = bref_mast.Position

                        Dim VZObj_BrefEnt As Entity = getObjectByObjectID(acTrans, verkObject.GeomObjID, OpenMode.ForWrite)
                        Dim oMatrix As Matrix3d = Matrix3d.Scaling(pRST_SCL.Value, mastObj_Pos)
                        VZObj_BrefEnt.TransformBy(oMatrix)

                      Else
                        MessageAdd("Fehler: Verkehrszeichen ohne Befestigung/Mast gefunden (Handle: '&h" & Hex(verkObject.GeomObjID.Handle.Value) & "')", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_ScaleVzGlobal")
                      End If
                    Else
                      ' A missing Betrachtung and a missing mast produce separate messages, so the
                      ' handle tells which link in the chain is broken.
                      MessageAdd("Fehler: Verkehrszeichen ohne Betrachtung gefunden (Handle: '&h" & Hex(verkObject.GeomObjID.Handle.Value) & "')", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_ScaleVzGlobal")
                    End If

                End Select
              Next
            Else
              'keinen Scalierungsfaktor bestimmt oder 1 (also nichts zu tun)
            End If

            ' The commit covers all successfully scaled objects. Objects that were only reported
            ' as errors stay unchanged.
            acTrans.Commit()

          Else
            MessageAdd("Keine Verkehrszeichen in der aktuellen Zeichnung gefunden, Abbruch", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_ScaleVzGlobal", , , False)
          End If
        Else
          MessageAdd("Modul VerkehrDB ist nicht aktiviert, Abbruch", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_ScaleVzGlobal", , , False)
        End If

      Catch ex As System.Exception
        MessageAdd("Unbekannter Fehler aufgetreten", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_ScaleVzGlobal", ex, , False)
      Finally
        If Not acTrans Is Nothing Then
          acTrans.Dispose()
          acTrans = Nothing
        End If
        If Not acDLock Is Nothing Then
          acDLock.Dispose()
          acDLock = Nothing
        End If
      End Try

      '---------------      Fehler anzeigen      ---------------
      If LastMsgID < TORTERIOTools.TORTERIOMessaging.MessagesLastID Then               'wurde eine Fehlermeldung erzeugt?
        TORTERIOTools.TORTERIOMessaging.MessagesShow(LastMsgID, , , , False)
      End If

      AcadDocHandler.EnableEvents = acEvents_Old

    End Sub

    <Autodesk.AutoCAD.Runtime.CommandMethod("HMapVerkehr_SetDBIDSTR_fromGZFile", CommandFlags.Redraw)> _
    Public Shared Sub HMapVerkehr_SetDBIDSTR_fromGZFile()
      Dim LastMsgID As Long = TORTERIOTools.TORTERIOMessaging.MessagesLastID
      Dim acDoc As Document = Nothing
      Dim acDLock As DocumentLock = Nothing
      Dim acTrans As Transaction = Nothing
      Dim acEvents_Old As Boolean = AcadDocHandler.EnableEvents

      AcadDocHandler.EnableEvents = False

      Try

        acDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        acDLock = acDoc.LockDocument
        acTrans = acDoc.TransactionManager.StartTransaction

        If ModuleEnabled_VerkehrDB = True Then

          Dim verkObjects As VerkehrObjects = VerkehrObjFunctions.getObjectsFromDWG(acDoc, acTrans, True, False)

          If Not verkObjects Is Nothing AndAlso verkObjects.Count() > 0 Then

            'Dateiname mit Zuordnungen abfragen
            Dim pP_FILE As Autodesk.AutoCAD.EditorInput.PromptStringOptions = New Autodesk.AutoCAD.EditorInput.PromptStringOptions("Datei mit GZ angeben: ")
            ' AllowSpaces lets the path contain spaces; without it, the space key would end the
            ' input.
            pP_FILE.AllowSpaces = True
            Dim pRST_File As Autodesk.AutoCAD.EditorInput.PromptResult = acDoc.Editor.GetString(pP_FILE)

            ' Cancelling the path prompt ends the command without a message and without a commit.
            If pRST_File.Status = Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then

              Dim sourceFile As String = pRST_File.StringResult

              If My.Computer.FileSystem.FileExists(sourceFile) = True Then

                'Datei einlesen
                Dim fileLines() As String = Split(My.Computer.FileSystem.ReadAllText(sourceFile).Replace(vbCrLf, vbLf), vbLf)
                ' CRLF is first turned into LF so that both line-ending styles split the same way.
                ' An upper bound above 0 needs at least one line break. A single line "4711;9"
                ' with no trailing newline gives upper bound 0 and is rejected. "4711;9" followed
                ' by a newline passes, and the empty last element is skipped by the length check
                ' below.
                If fileLines.GetUpperBound(0) > 0 Then

                  'Datenzeilen abarbeiten
                  For Each dzeile As String In fileLines

                    Dim s_dbid As String = TORTERIOString.TORTERIO_StringPart(dzeile, 0, ";")
                    ' Mid starts after the first part plus one separator character. For
                    ' "4711;GZ-9" with first part "4711" it starts at position 6, giving "GZ-9".
                    ' s_dbid is trimmed only after this line, so the offset uses the untrimmed
                    ' length.
                    Dim s_gz As String = Mid(dzeile, s_dbid.Length + 2).Trim
                    s_dbid = s_dbid.Trim

                    ' Lines lacking either the ID or the GZ value, including empty lines, are
                    ' skipped without a message.
                    If s_dbid.Length > 0 AndAlso s_gz.Length > 0 Then

                      Dim verkObjFounds() As VerkehrObj_Base = verkObjects.getVerkehrObject_ByID(GetType(VerkehrObj_VZ), s_dbid, False)
                      ' The check means at least one VZ matched. Every match is updated, not just
                      ' the first.
                      If Not verkObjFounds Is Nothing AndAlso Not verkObjFounds.GetUpperBound(0) < 0 Then

                        For Each vzObj As VerkehrObj_VZ In verkObjFounds

                          Dim bref As BlockReference = getObjectByObjectID(acTrans, vzObj.GeomObjID, OpenMode.ForRead)

                          'Abfrage Attribut
                          Dim tempStr As String = ""
                          tempStr = BlockRefGetAttValue(acTrans, bref.AttributeCollection, "DB_IDSTR")

                          'neue ID ergänzen
                          Dim newdbid As String = tempStr
                          If tempStr.Trim.Length > 0 Then
                            ' The existing value is split on "|" and searched for the exact entry,
                            ' so re-running the same file adds nothing. For example, "A|GZ:5" with
                            ' GZ "5" stays as it is, while "A" becomes "A|GZ:5".
                            If Array.IndexOf(newdbid.Split("|"c), "GZ:" & s_gz) < 0 Then
                              newdbid = newdbid & "|" & "GZ:" & s_gz
                            End If
                          Else
                            ' An empty or whitespace-only attribute is replaced by the single
                            ' entry, with no leading separator.
                            newdbid = "GZ:" & s_gz
                          End If

                          Dim bValAssigned As Boolean
                          bValAssigned = BlockRefSetAttValue(acTrans, bref.AttributeCollection, "DB_IDSTR", newdbid)
                          ' A failed write is reported with the source line and does not stop the
                          ' remaining matches or lines.
                          If bValAssigned = False Then
                            MessageAdd("Die GZ-Eintragung '" & dzeile & "' konnte nicht am VZ gespeichert werden", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_SetDBIDSTR_fromGZFile")
                          End If


                        Next

                        ' Duplicates are reported only after all of them were updated, so each VZ
                        ' with this ID still receives the GZ entry.
                        If verkObjFounds.GetUpperBound(0) > 0 Then
                          MessageAdd("Für die DB_ID '" & s_dbid & "' gibt es mehrfache VZ", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_SetDBIDSTR_fromGZFile")
                        End If
                      Else
                        'kein VZ gefunden mit entsprechender DB_ID
                        MessageAdd("Für die GZ-Eintragung '" & dzeile & "' konnte kein VZ gefunden werden", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_SetDBIDSTR_fromGZFile")
                      End If

                    End If

                  Next

                  ' The commit comes after the whole file is processed and includes successful
                  ' lines even when other lines produced messages.
                  acTrans.Commit()

                Else
                  MessageAdd("Fehler beim Einlesen der Datei, keine Datenzeilen, Abbruch", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_SetDBIDSTR_fromGZFile", , , False)
                End If

              Else
                MessageAdd("Angegebene Datei existiert nicht, Abbruch", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_SetDBIDSTR_fromGZFile", , , False)
              End If
            End If
          Else
            ' This message appears when the drawing yields no traffic objects at all; no selection
            ' prompt is involved in this command.
            MessageAdd("Keine Verkehrszeichen gewählt, Abbruch", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_SetDBIDSTR_fromGZFile", , , False)
          End If
        Else
          MessageAdd("Modul VerkehrDB ist nicht aktiviert, Abbruch", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_SetDBIDSTR_fromGZFile", , , False)
        End If

      Catch ex As System.Exception
        MessageAdd("Unbekannter Fehler aufgetreten", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_SetDBIDSTR_fromGZFile", ex, , False)
      Finally
        If Not acTrans Is Nothing Then
          acTrans.Dispose()
          acTrans = Nothing
        End If
        If Not acDLock Is Nothing Then
          acDLock.Dispose()
          acDLock = Nothing
        End If
      End Try

      '---------------      Fehler anzeigen      ---------------
      If LastMsgID < TORTERIOTools.TORTERIOMessaging.MessagesLastID Then               'wurde eine Fehlermeldung erzeugt?
        TORTERIOTools.TORTERIOMessaging.MessagesShow(LastMsgID, , , , False)
      End If
      AcadDocHandler.EnableEvents = acEvents_Old

    End Sub

  End Class


End Class
