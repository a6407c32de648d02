' Defines AutoCAD commands that act on the active drawing's traffic objects: sign block
' references, mast blocks and their ID attributes. Most commands follow one frame: snapshot the
' message log's last ID, switch off AcadDocHandler events, lock the document, work inside a
' transaction, dispose everything in Finally, show only the messages added during the run, then
' restore the event flag. The edits store each sign's DB_ID as an OLDID entry, clear the ID
' attributes, and remove mast blocks that match database rows by position and ID. Removing a mast
' also erases the sign blocks attached to it. The last command hands off to a shared database
' query routine.
Option Explicit On
Imports System.Math
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOTools
Imports TORTERIO.HMap.HMapVerkDB2
Imports System.ComponentModel
Imports System.ComponentModel.Design

Partial Public Class HMapLoad
    Partial Public Class HMapCommands

        <CommandMethod("HMapVerkehr_SaveOldIDs", CommandFlags.Session)>
        Public Shared Sub HMapVerkehr_SaveOldIDs()

            ' The current last message ID is kept so the check after Finally shows only messages
            ' this command added, not older ones.
            Dim errLastID As Long = TORTERIOMessaging.MessagesLastID

            Dim doc As Document = Nothing
            Dim docLock As DocumentLock = Nothing
            Dim acTrans As Transaction = Nothing
            ' The previous event flag is saved and restored afterwards instead of forcing True, so
            ' a caller that already had events off keeps them off.
            Dim enableEvents_old As Boolean = AcadDocHandler.EnableEvents
            AcadDocHandler.EnableEvents = False

            Try
                doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
                ' Session commands run in application context, so the document must be locked
                ' explicitly before the transaction can change it; the lock is released in
                ' Finally.
                docLock = doc.LockDocument
                acTrans = doc.TransactionManager.StartTransaction
                Dim verkehrObjs As VerkehrObjects

                If M_Declaration.ModuleEnabled_VerkehrDB Then

                    ' The returned collection supplies both the object wrappers and the ObjectIds
                    ' of their geometry, which are opened below.
                    verkehrObjs = VerkehrObjFunctions.getObjectsFromDWG(doc, acTrans, True, False)
                    If verkehrObjs IsNot Nothing AndAlso verkehrObjs.Count > 0 Then

                        For Each verkObj As HMapVerkDB2.VerkehrObj_Base In verkehrObjs.VerkehrObjArr

                            ' An exact type comparison, so only objects whose runtime type is
                            ' VerkehrObj_VZ itself are processed and subclasses are skipped.
                            If verkObj.GetType.Equals(GetType(VerkehrObj_VZ)) Then
                                Dim blkRef As BlockReference = TORTERIOAcTools.getObjectByObjectID(acTrans, verkObj.GeomObjID, OpenMode.ForRead)

                                Dim DB_ID As String = TORTERIOAcTools.BlockRefGetAttValue(acTrans, blkRef.AttributeCollection, "DB_ID").Trim
                                Dim DB_IDSTR As String = TORTERIOAcTools.BlockRefGetAttValue(acTrans, blkRef.AttributeCollection, "DB_IDSTR").Trim
                                Dim DB_IDSTR_new As String = DB_IDSTR

                                Dim save As Boolean = False
                                ' Builds the new DB_IDSTR value. With DB_ID "123": an empty
                                ' DB_IDSTR becomes "OLDID:123", and "ABC" becomes "ABC|OLDID:123".
                                ' A value that already contains "OLDID:" in any letter case stays
                                ' unchanged, so running the command twice appends nothing.
                                If DB_IDSTR_new.Trim.Length = 0 Then
                                    DB_IDSTR_new = "OLDID:" & DB_ID
                                    save = True
                                Else
                                    If DB_IDSTR_new.ToUpper.Contains("OLDID:") Then
                                        ' OLDID ist bereits gesetzt, nichts zu tun
                                    Else
                                        DB_IDSTR_new = DB_IDSTR_new & "|OLDID:" & DB_ID
                                        save = True
                                    End If
                                End If

                                If save Then
                                    ' A failed write only adds a message, and the loop moves on to
                                    ' the next sign; the other edits are still committed.
                                    If Not TORTERIOAcTools.BlockRefSetAttValue(acTrans, blkRef.AttributeCollection, "DB_IDSTR", DB_IDSTR_new, False, False) Then
                                        TORTERIOMessaging.MessageAdd("Die OLDID-Eintragung '" & DB_ID & "' konnte nicht am VZ gespeichert werden", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_SaveOldIDs")
                                    End If
                                End If

                            End If

                        Next
                        ' The commit happens only when objects were found; on any other path the
                        ' transaction is disposed uncommitted and nothing is written.
                        acTrans.Commit()

                    End If

                Else
                    TORTERIOMessaging.MessageAdd("Keine Verkehrszeichen in der aktuellen Zeichnung gefunden, Abbruch", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_SaveOldIDs")
                End If

            Catch ex As Exception
                TORTERIOMessaging.MessageAdd("Unbekannter Fehler aufgetreten", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_SaveOldIDs", ex)
            Finally
                ' Disposing a transaction that was not committed rolls it back, so an exception
                ' partway through the loop discards every attribute change made so far.
                If acTrans IsNot Nothing Then
                    acTrans.Dispose()
                    acTrans = Nothing
                End If
                If docLock IsNot Nothing Then
                    docLock.Dispose()
                    docLock = Nothing
                End If
            End Try

            If errLastID < TORTERIOMessaging.MessagesLastID Then
                TORTERIOMessaging.MessagesShow(errLastID)
            End If
            AcadDocHandler.EnableEvents = enableEvents_old
        End Sub


        <CommandMethod("HMapVerkehr_ResetVzIDs", CommandFlags.Session)>
        Public Shared Sub HMapVerkehr_ResetVzIDs()

            Dim errLastID As Long = TORTERIOMessaging.MessagesLastID

            Dim doc As Document = Nothing
            Dim docLock As DocumentLock = Nothing
            Dim acTrans As Transaction = Nothing
            Dim enableEvents_old As Boolean = AcadDocHandler.EnableEvents
            AcadDocHandler.EnableEvents = False

            Try
                doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
                docLock = doc.LockDocument
                acTrans = doc.TransactionManager.StartTransaction

                ' Model space is opened for read only; each matching attribute is upgraded to
                ' write on its own below.
                Dim bTr_model As BlockTableRecord = TORTERIOAcTools.getModelSpace(acTrans, doc.Database, OpenMode.ForRead)
                Dim counter As Integer = 0
                For Each objID As ObjectId In bTr_model
                    ' Checking the DXF class name on the ObjectId skips anything that is not a
                    ' block reference without opening it.
                    If objID.IsValid AndAlso (Not objID.IsErased) AndAlso objID.ObjectClass.DxfName = "INSERT" Then
                        Dim blkRef As BlockReference = acTrans.GetObject(objID, OpenMode.ForRead)
                        If blkRef.AttributeCollection IsNot Nothing AndAlso blkRef.AttributeCollection.Count > 0 Then
                            For Each attId As ObjectId In blkRef.AttributeCollection
                                If attId.IsValid AndAlso (Not attId.IsErased) Then

                                    ' Attributes are opened for read first, so only those with a
                                    ' matching tag are upgraded to write.
                                    Dim attRef As AttributeReference = acTrans.GetObject(attId, OpenMode.ForRead)

                                    'AttReplacement
                                    Select Case attRef.Tag.ToUpper
                                        ' The tag is compared in upper case, so "mast_id" and
                                        ' "Mast_Id" are cleared too. The counter counts cleared
                                        ' attributes, not blocks.
                                        Case "MAST_ID"
                                            attRef.UpgradeOpen()
                                            attRef.TextString = ""
                                            counter += 1

                                        Case "MASTSICHT_ID"
                                            attRef.UpgradeOpen()
                                            attRef.TextString = ""
                                            counter += 1

                                        Case "DB_ID"
                                            attRef.UpgradeOpen()
                                            attRef.TextString = ""
                                            counter += 1
                                    End Select
                                    ' Progress goes to the command line with a carriage return, so
                                    ' each report overwrites the previous one. It prints whenever
                                    ' the running count is a multiple of 100 after an attribute
                                    ' has been handled.
                                    If counter Mod 100 = 0 Then
                                        doc.Editor.WriteMessage(vbCr & counter.ToString & " modified    ")
                                    End If
                                End If
                            Next
                        End If
                    End If
                Next

                ' All cleared attributes in the drawing are committed together in a single
                ' transaction.
                acTrans.Commit()

            Catch ex As Exception
                TORTERIOMessaging.MessageAdd("Fehler beim Zurücksetzen der IDs", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_ResetVzIDs", ex)
            Finally
                If acTrans IsNot Nothing Then acTrans.Dispose()
                If docLock IsNot Nothing Then
                    docLock.Dispose()
                    docLock = Nothing
                End If
                ' The event flag is restored inside Finally here, so it is reset even before the
                ' message display runs.
                AcadDocHandler.EnableEvents = enableEvents_old
                ' Returns input focus to the AutoCAD window after the command.
                TORTERIOAcConn.AcSetFocus()
            End Try

            If errLastID < TORTERIOMessaging.MessagesLastID Then
                TORTERIOMessaging.MessagesShow(errLastID)
            End If
        End Sub


        <CommandMethod("HMapVerkehr_getObjectsFromDWG", CommandFlags.Session)>
        Public Shared Sub HMapVerkehr_getObjectsFromDWG()

            Dim errLastID As Long = TORTERIOMessaging.MessagesLastID

            Dim doc As Document = Nothing
            Dim docLock As DocumentLock = Nothing
            Dim acTrans As Transaction = Nothing
            Dim enableEvents_old As Boolean = AcadDocHandler.EnableEvents
            AcadDocHandler.EnableEvents = False

            Try
                doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
                docLock = doc.LockDocument
                acTrans = doc.TransactionManager.StartTransaction

                If M_Declaration.ModuleEnabled_VerkehrDB Then

                    ' acTrans is never committed in this command, so anything written through it
                    ' during this call is rolled back when it is disposed in Finally.
                    Dim verkehrObjs As VerkehrObjects = VerkehrObjFunctions.getObjectsFromDWG(doc, acTrans, True, True)

                Else
                    TORTERIOMessaging.MessageAdd("Modul VerkehrDB ist nicht aktiviert, Abbruch", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_getObjectsFromDWG")
                End If

            Catch ex As Exception
                TORTERIOMessaging.MessageAdd("Unbekannter Fehler aufgetreten", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_getObjectsFromDWG", ex)
            Finally
                If acTrans IsNot Nothing Then
                    acTrans.Dispose()
                    acTrans = Nothing
                End If
                If docLock IsNot Nothing Then
                    docLock.Dispose()
                    docLock = Nothing
                End If
            End Try

            If errLastID < TORTERIOMessaging.MessagesLastID Then
                TORTERIOMessaging.MessagesShow(errLastID)
            End If
            AcadDocHandler.EnableEvents = enableEvents_old
        End Sub

        <CommandMethod("HMapVerkehr_delMastObjsThatExistsInDB", CommandFlags.Session)>
        Public Shared Sub HMapVerkehr_delMastObjsThatExistsInDB()

            Dim errLastID As Long = TORTERIOMessaging.MessagesLastID

            Dim doc As Document = Nothing
            Dim docLock As DocumentLock = Nothing
            Dim acTrans As Transaction = Nothing
            Dim enableEvents_old As Boolean = AcadDocHandler.EnableEvents
            AcadDocHandler.EnableEvents = False

            Try
                doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
                docLock = doc.LockDocument
                acTrans = doc.TransactionManager.StartTransaction

                ' Model space is opened for write because mismatch labels may be appended to it
                ' further down.
                Dim bTr_model As BlockTableRecord = TORTERIOAcTools.getModelSpace(acTrans, doc.Database, OpenMode.ForWrite)

                If M_Declaration.ModuleEnabled_VerkehrDB Then

                    ' Loads the mast rows from the database; the position and ID columns read
                    ' below come from this table.
                    Dim rd As System.Data.DataTable = HMapVerkDB2.DBConn.getFromDB_MAST(Nothing, False)
                    If rd IsNot Nothing AndAlso rd.Rows.Count > 0 Then

                        ' DXF group 0 restricts the selection to block references, and group 2
                        ' restricts it to the block name AL_AL_Mast_allgemein.
                        Dim filter As New SelectionFilter({New TypedValue(0, "INSERT"), New TypedValue(2, "AL_AL_Mast_allgemein")})
                        Dim psr As PromptSelectionResult = doc.Editor.SelectAll(filter)
                        If psr IsNot Nothing AndAlso psr.Status = PromptStatus.OK AndAlso psr.Value.GetObjectIds.Length > 0 Then

                            Dim delObjs As New DBObjectCollection
                            For Each objID As ObjectId In psr.Value.GetObjectIds
                                If objID.IsValid AndAlso (Not objID.IsErased) Then
                                    Dim blkRef As BlockReference = TORTERIOAcTools.getObjectByObjectID(acTrans, objID, OpenMode.ForRead)
                                    Dim loc As Point3d = blkRef.Position
                                    Dim MAST_ID As String = TORTERIOAcTools.BlockRefGetAttValue(acTrans, blkRef.AttributeCollection, "MAST_ID")

                                    ' Builds a square search window of ±0.1 drawing units around
                                    ' the insertion point for DataTable.Select. For a point X =
                                    ' 1000.25 it yields "VS_Geom2D_X >= 1000.15" and "<= 1000.35".
                                    ' InvariantCulture keeps the decimal point a period under any
                                    ' locale, which the filter expression syntax needs.
                                    Dim tolerance As Double = 0.1
                                    Dim qry As String = ""
                                    qry = "(     (VS_Geom2D_X >= " & (loc.X - tolerance).ToString(Globalization.CultureInfo.InvariantCulture) & ")"
                                    qry = qry & " AND (VS_Geom2D_Y >= " & (loc.Y - tolerance).ToString(Globalization.CultureInfo.InvariantCulture) & ")"
                                    qry = qry & " AND (VS_Geom2D_X <= " & (loc.X + tolerance).ToString(Globalization.CultureInfo.InvariantCulture) & ")"
                                    qry = qry & " AND (VS_Geom2D_Y <= " & (loc.Y + tolerance).ToString(Globalization.CultureInfo.InvariantCulture) & "))"

                                    Dim rows As System.Data.DataRow() = rd.Select(qry)
                                    If rows IsNot Nothing AndAlso rows.GetLength(0) > 0 Then
                                        For Each row As DataRow In rows
                                            ' The ID comparison ignores case. The first row whose
                                            ' VS_ID equals MAST_ID marks the mast for deletion and
                                            ' ends the row loop, so later rows are not examined.
                                            If row("VS_ID").ToString.ToUpper = MAST_ID.ToUpper Then
                                                ' The mast is collected while it is still open for
                                                ' read; it is reopened for write by its ObjectId
                                                ' when it is erased.
                                                delObjs.Add(blkRef)
                                                Exit For

                                            Else
                                                ' A row that lies within the window but has a
                                                ' different ID is reported to the debug output. A
                                                ' text label of height 1 on layer "0" is also placed
                                                ' at the mast position, showing both IDs for manual
                                                ' review.
                                                Debug.Print("Datenbank: " & row("VS_ID").ToString & " / AutoCAD: " & MAST_ID)

                                                Dim t As New DBText
                                                t.SetDatabaseDefaults()
                                                t.TextString = "Datenbank: " & row("VS_ID").ToString & " / AutoCAD: " & MAST_ID
                                                t.Height = 1
                                                t.Layer = "0"
                                                t.Position = loc
                                                bTr_model.AppendEntity(t)
                                                acTrans.AddNewlyCreatedDBObject(t, True)

                                            End If
                                        Next
                                    End If
                                End If
                            Next

                            If delObjs IsNot Nothing AndAlso delObjs.Count > 0 Then
                                Dim delBlkRefs As New DBObjectCollection
                                ' Loads all traffic objects and keeps only those whose geometry is
                                ' a live block reference; these are the candidates to be erased
                                ' along with a deleted mast.
                                Dim verkehrObjs As VerkehrObjects = VerkehrObjFunctions.getObjectsFromDWG(doc, acTrans, False, False)
                                For Each verkObj As VerkehrObj_Base In verkehrObjs.VerkehrObjArr
                                    If verkObj.GeomObjID.IsValid AndAlso (Not verkObj.GeomObjID.IsErased) AndAlso verkObj.GeomObjID.ObjectClass.DxfName = "INSERT" Then
                                        delBlkRefs.Add(TORTERIOAcTools.getObjectByObjectID(acTrans, verkObj.GeomObjID, OpenMode.ForRead))
                                    End If
                                Next
                                For Each objOwner As BlockReference In delBlkRefs
                                    ' The attribute whose tag matches "$BlInsLine_MAST;*" gives
                                    ' the point where the sign links to its mast. A sign counts as
                                    ' attached when a collected mast lies within 0.01 units of
                                    ' that point.
                                    Dim attRef As AttributeReference = TORTERIOAcTools.BlockRefGetAttRefLike(acTrans, objOwner.AttributeCollection, "$BlInsLine_MAST;*", OpenMode.ForRead)
                                    If attRef IsNot Nothing Then
                                        Dim attRef_Loc As Point3d = attRef.Position
                                        Dim found As Boolean = False
                                        For Each objMast As BlockReference In delObjs
                                            ' This check skips erased masts, which is why masts
                                            ' are erased only after this loop; erasing them first
                                            ' would leave every attached sign in place.
                                            If objMast IsNot Nothing AndAlso objMast.ObjectId.IsValid AndAlso (Not objMast.ObjectId.IsErased) Then
                                                If objMast.Position.DistanceTo(attRef_Loc) <= 0.01 Then
                                                    found = True
                                                    Exit For
                                                End If
                                            End If
                                        Next
                                        ' The sign block is reopened for write by ObjectId before
                                        ' erasing, because it was collected while open for read.
                                        If found Then
                                            Dim obj As DBObject = TORTERIOAcTools.getObjectByObjectID(acTrans, objOwner.ObjectId, OpenMode.ForWrite)
                                            obj.Erase()
                                            found = False
                                        End If
                                    End If
                                Next

                                'Erasing MastBlock
                                For Each mastObj As BlockReference In delObjs
                                    Dim obj As DBObject = TORTERIOAcTools.getObjectByObjectID(acTrans, mastObj.ObjectId, OpenMode.ForWrite)
                                    obj.Erase()
                                Next

                            End If

                        End If

                        ' This commit runs whenever the database returned rows, even if no mast
                        ' matched. A fresh transaction is then started, so the following selection
                        ' works on the drawing with the erasures already committed.
                        acTrans.Commit()
                        acTrans.Dispose()
                        acTrans = Nothing

                        Dim MastMismatchFound As Boolean = False
                        acTrans = doc.TransactionManager.StartTransaction

                        ' This second pass covers every block reference in the drawing, not just
                        ' masts or signs.
                        Dim filterA As New SelectionFilter({New TypedValue(0, "INSERT")})
                        Dim psrA As PromptSelectionResult = doc.Editor.SelectAll(filterA)
                        If psrA IsNot Nothing AndAlso psrA.Status = PromptStatus.OK AndAlso psrA.Value.GetObjectIds.Length > 0 Then

                            For Each objID As ObjectId In psrA.Value.GetObjectIds
                                If objID.IsValid AndAlso (Not objID.IsErased) Then
                                    Dim blkRef As BlockReference = TORTERIOAcTools.getObjectByObjectID(acTrans, objID, OpenMode.ForRead)
                                    If blkRef.AttributeCollection IsNot Nothing Then
                                        For Each attId As ObjectId In blkRef.AttributeCollection
                                            Dim attRef As AttributeReference = TORTERIOAcTools.getObjectByObjectID(acTrans, attId, OpenMode.ForRead)

                                            'AttReplacement
                                            Select Case attRef.Tag.ToUpper
                                                Case "DB_ID"

                                                Case "MAST_ID"

                                                Case "MASTSICHT_ID"

                                                Case Else
                                                    Continue For
                                            End Select

                                            attRef = TORTERIOAcTools.getObjectByObjectID(acTrans, attId, OpenMode.ForWrite)
                                            attRef.TextString = ""

                                            ' Set whenever at least one attribute has been
                                            ' cleared; only then is the second transaction
                                            ' committed. Otherwise Finally disposes it with no
                                            ' changes.
                                            MastMismatchFound = True
                                        Next
                                    End If
                                End If
                            Next
                        End If
                        If MastMismatchFound Then acTrans.Commit()

                    Else
                        ' Reached when the mast query returned Nothing or an empty table; in that
                        ' case no transaction is committed.
                        TORTERIOMessaging.MessageAdd("Keine MastBlöcke gefunden, Abbruch", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_delMastObjsThatExistsInDB")
                    End If

                Else
                    TORTERIOMessaging.MessageAdd("Modul VerkehrDB ist nicht aktiviert, Abbruch", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_delMastObjsThatExistsInDB")
                End If

            Catch ex As Exception
                TORTERIOMessaging.MessageAdd("Unbekannter Fehler aufgetreten", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_delMastObjsThatExistsInDB", ex)
            Finally
                ' acTrans may be the second transaction here; whichever one is current is
                ' disposed, and an uncommitted one is rolled back.
                If acTrans IsNot Nothing Then
                    acTrans.Dispose()
                    acTrans = Nothing
                End If
                If docLock IsNot Nothing Then
                    docLock.Dispose()
                    docLock = Nothing
                End If
            End Try

            If errLastID < TORTERIOMessaging.MessagesLastID Then
                TORTERIOMessaging.MessagesShow(errLastID)
            End If
            AcadDocHandler.EnableEvents = enableEvents_old
        End Sub

        <CommandMethod("HMapVerkehr_VZQueryFromDB2", CommandFlags.Session)>
        Public Shared Sub HMapVerkehr_VZQueryFromDB2()

            ' Event handling is suppressed for the query as well. This command keeps no message
            ' snapshot and shows no messages itself; errors are only recorded.
            Dim enableEvents_old As Boolean = AcadDocHandler.EnableEvents
            AcadDocHandler.EnableEvents = False

            Try
                ' All of the work is delegated to the shared application routine; exceptions from
                ' it are caught and logged below.
                AppGlobal.HMapVerkDB2_VZQueryFromDB()
            Catch ex As Exception
                TORTERIOMessaging.MessageAdd2("Unbekannter Fehler aufgetreten", ex)
            Finally
            End Try

            AcadDocHandler.EnableEvents = enableEvents_old
        End Sub

    End Class
End Class
