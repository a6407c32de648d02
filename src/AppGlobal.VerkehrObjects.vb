' Holds commands that edit the active drawing: one makes the attributes of a fixed set of
' survey-symbol blocks visible, and the others create traffic objects, link traffic blocks to a
' parent block and redraw their reference lines, or draw a background block for a sign block. Each
' command locks the document and does its work in a transaction. The Finally block disposes that
' transaction before it releases the lock. Most commands commit only when the helper from
' HMapObjects or HMapVerkDB2 reports success, because disposing an uncommitted transaction
' discards everything drawn in it. The linking commands decide which blocks may be paired from the
' role that HMapVerkPunkt.getVerkehrBlockType returns: Befestigung, Betrachtung or
' VerkehrsZeichen.
Imports HMapDGM
Imports HMapVerkDB2
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOTools
Imports TORTERIO.HMap.HMapObjects
Imports TORTERIO.HMap.HMapVerkDB
Imports TORTERIO.HMap.HMapVerkDB.HMapSkatInt
Imports TORTERIO.HMap.HMapVerkDB.HMapSkatInt.BlNames


Partial Public Class AppGlobal

  ''' <summary>
  ''' Makes attributes visible in the listed survey-symbol blocks in two passes: first on every
  ''' existing block reference, then on the block definitions. Both passes are needed because
  ''' references carry their own attribute objects, so changing only the definitions would leave
  ''' existing inserts unchanged. Both passes share one transaction, and any exception rolls back
  ''' both and is reported through TORTERIOMessaging.
  ''' </summary>
  Public Shared Sub HMapDkmAttVisible()
    ' These locals are declared outside Try so that Finally can release whatever was created
    ' before a failure. Each one is checked against Nothing there, because an exception may occur
    ' before it is assigned.
    Dim acadDoc As Autodesk.AutoCAD.ApplicationServices.Document = Nothing
    Dim acadDocLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = Nothing
    Dim Transaction As Autodesk.AutoCAD.DatabaseServices.Transaction = Nothing
    Try
      ' Takes the active document straight from the document manager, whereas the other commands
      ' get it through AcadDocHandler.AcadDoc.
      acadDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument()
      ' The lock reserves the document for the edits below and is held until Finally disposes it,
      ' after the transaction.
      acadDocLock = acadDoc.LockDocument()

      Transaction = acadDoc.TransactionManager.StartTransaction()

      ' Comma-separated list of the block names handled by both passes. The first pass passes it
      ' to the selection helper, and the second pass searches it after wrapping it in commas.
      Dim strFIGBlockNames As String = "FIG003,FIG011,FIG012,FIG013,FIG014,FIG017,FIG018,FIG020,FIG024,FIG025,FIG026,FIG027,FIG130,FIG154,FIG155,FIG220,FIG224,FIG225,FIG124"

      ' An empty or cancelled selection gives Nothing or no ids, which skips the reference pass
      ' and goes straight to the definition pass.
      Dim acSelSet As Autodesk.AutoCAD.EditorInput.SelectionSet _
              = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getSelectionSet_ByBlockNames(acadDoc.Editor, strFIGBlockNames, "*", True, False, "")

      '------------------------------------------------------>
      If Not acSelSet Is Nothing AndAlso acSelSet.GetObjectIds.Length > 0 Then

        For Each objId As Autodesk.AutoCAD.DatabaseServices.ObjectId In acSelSet.GetObjectIds
          ' Ids from the selection can point to erased or invalid objects, so they are skipped
          ' before anything is opened.
          If Not objId.IsValid OrElse objId.IsErased Then
            Continue For
          End If

          Dim acBlockRef As Autodesk.AutoCAD.DatabaseServices.BlockReference =
              TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(Transaction, objId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)

          ' A reference without attributes has nothing to change.
          If acBlockRef Is Nothing OrElse acBlockRef.AttributeCollection Is Nothing OrElse acBlockRef.AttributeCollection.Count <= 0 Then
            Continue For
          End If

          For Each objId_Att As Autodesk.AutoCAD.DatabaseServices.ObjectId In acBlockRef.AttributeCollection
            If Not objId_Att.IsValid OrElse objId_Att.IsErased Then
              Continue For
            End If

            Dim acAttRef As Autodesk.AutoCAD.DatabaseServices.AttributeReference =
                TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(Transaction, objId_Att, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)

            ' An attribute that is already shown (Invisible False and Visible True) stays open for
            ' read only, so only attributes that actually change are upgraded to write.
            If acAttRef Is Nothing OrElse (Not acAttRef.Invisible AndAlso acAttRef.Visible) Then
              Continue For
            End If

            ' The attribute was opened ForRead. UpgradeOpen switches it to write mode within the
            ' same transaction before its flags are set.
            acAttRef.UpgradeOpen()
            ' Invisible and Visible are separate properties, so each is checked on its own. For
            ' example, an attribute with Invisible False but Visible False still needs Visible set
            ' to True.
            If acAttRef.Invisible Then
              acAttRef.Invisible = False
            End If
            If Not acAttRef.Visible Then
              acAttRef.Visible = True
            End If

          Next
        Next

      Else
        'Keine Blöcke gefunden
      End If


      '-----------------------------------------------------------------<

      strFIGBlockNames = "," & strFIGBlockNames & ","

      ' Second pass: every block definition in the block table is checked, so matching definitions
      ' are changed even when no reference was selected in the first pass.
      Dim acBlkTbl As Autodesk.AutoCAD.DatabaseServices.BlockTable
      acBlkTbl = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(Transaction, acadDoc.Database.BlockTableId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)

      ' A missing block table only produces a message. The transaction is still committed
      ' afterwards, so the changes made to references in the first pass are kept.
      If acBlkTbl Is Nothing Then
        Call TORTERIOMessaging.MessageAdd(
                    "Fehler bei Abfrage der 'Blocktable' aufgetreten",
                    "TORTERIO.HMap.HMapLoad.HMapCommands.HMapDkmAttVisible",
                    Nothing,
                    TORTERIOMessaging.MsgTypes.Undefined,
                    False,
                    Nothing)
      Else
        '// Block-Definitionen durchsuchen nach FIG-Blöcken. Alle Attributes visible 
        For Each blkdefID As Autodesk.AutoCAD.DatabaseServices.ObjectId In acBlkTbl
          ' Invalid or erased table entries are skipped before being opened.
          If Not blkdefID.IsValid OrElse blkdefID.IsErased Then
            Continue For
          End If

          Dim acBlRecDef As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord
          acBlRecDef = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(Transaction, blkdefID, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)

          ' The list was wrapped in commas so that only whole names match. "FIG012" becomes
          ' ",FIG012," and is found, while "FIG01" becomes ",FIG01," and appears nowhere in
          ' ",FIG003,FIG011,...". ToUpper matches definition names in any case against the
          ' upper-case list.
          If strFIGBlockNames.Contains("," & acBlRecDef.Name.ToUpper & ",") Then

            '// Attributes visible
            For Each objId As Autodesk.AutoCAD.DatabaseServices.ObjectId In acBlRecDef
              If Not objId.IsValid OrElse objId.IsErased Then
                Continue For
              End If
              ' The class name is read from the id itself, so only attribute definitions are
              ' opened and the other entities of the definition are never opened.
              If objId.ObjectClass.DxfName = "ATTDEF" Then
                Dim acAttDef As Autodesk.AutoCAD.DatabaseServices.AttributeDefinition =
                    TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(Transaction, objId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                ' This is the same two-flag check as for references: only a definition hidden by
                ' either flag is upgraded to write.
                If acAttDef.Invisible OrElse Not acAttDef.Visible Then
                  acAttDef.UpgradeOpen()
                  If acAttDef.Invisible Then
                    acAttDef.Invisible = False
                  End If
                  If Not acAttDef.Visible Then
                    acAttDef.Visible = True
                  End If
                End If
              End If
            Next
          End If
        Next
      End If
      '------------------------------------------------------------------------------------->
      Transaction.Commit()

    Catch ex As System.Exception
      ' An exception ends both passes before Commit runs, so disposing the transaction in Finally
      ' discards every change made in this call.
      Call TORTERIOMessaging.MessageAdd(
                "Unbekanter Fehler aufgetreten",
                "TORTERIO.HMap.HMapLoad.HMapCommands.HMapDkmAttVisible",
                ex,
                TORTERIOMessaging.MsgTypes.Undefined,
                False,
                Nothing)
    Finally
      ' The transaction is disposed before the lock is released, so the database work ends while
      ' the document is still locked.
      If Not Transaction Is Nothing Then
        Transaction.Dispose()
        Transaction = Nothing
      End If
      If Not acadDocLock Is Nothing Then
        acadDocLock.Dispose()
        acadDocLock = Nothing
      End If
    End Try
    '----------------------------------------------------
  End Sub

#Region "Verkehr"

  ''' <summary>
  ''' Creates traffic lines. The transaction is committed only when createObjMultiple reports
  ''' success; otherwise, or on any exception, disposing it rolls back whatever was drawn.
  ''' Exceptions are reported through TORTERIOMessaging.
  ''' </summary>
  Public Shared Sub addVerkehrObj_Linie()

    Dim acadDoc As Autodesk.AutoCAD.ApplicationServices.Document = Nothing
    Dim acadDocLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = Nothing
    Dim Transaction As Autodesk.AutoCAD.DatabaseServices.Transaction = Nothing
    Try
      ' The document comes from AcadDocHandler, as in all the following commands.
      acadDoc = TORTERIO.HMap.AcadDocHandler.AcadDoc
      acadDocLock = acadDoc.LockDocument

      Transaction = acadDoc.Database.TransactionManager.StartTransaction

      ' createObjMultiple draws inside this transaction and returns a Boolean. False leaves the
      ' transaction uncommitted, so Finally discards whatever it had drawn.
      If HMapObjects.HMapVerkLinie.createObjMultiple(Transaction, acadDoc) Then
        Transaction.Commit()
      End If

    Catch ex As System.Exception
      Call TORTERIOMessaging.MessageAdd(
                "Unbekanter Fehler aufgetreten",
                "TORTERIO.HMap.HMapLoad.HMapCommands.addVerkehrObj_Linie",
                ex,
                TORTERIOMessaging.MsgTypes.Undefined,
                False,
                Nothing)
    Finally

      ' After a Commit, Dispose only releases the transaction. Without a Commit, it rolls back the
      ' changes.
      If Not Transaction Is Nothing Then
        Transaction.Dispose()
        Transaction = Nothing
      End If

      If Not acadDocLock Is Nothing Then
        acadDocLock.Dispose()
        acadDocLock = Nothing
      End If

      If Not acadDoc Is Nothing Then
        acadDoc = Nothing
      End If

    End Try
  End Sub

  ''' <summary>
  ''' Creates one traffic area with HMapVerkFlaeche.createObj, committing only when it returns an
  ''' object. The Catch block is empty, so an exception ends the command without a message, and
  ''' Finally then discards the uncommitted work.
  ''' </summary>
  Public Shared Sub addVerkehrObj_Flaeche()
    Dim acadDoc As Autodesk.AutoCAD.ApplicationServices.Document = Nothing
    Dim acadDocLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = Nothing
    Dim Transaction As Autodesk.AutoCAD.DatabaseServices.Transaction = Nothing
    Try
      acadDoc = TORTERIO.HMap.AcadDocHandler.AcadDoc

      acadDocLock = acadDoc.LockDocument
      Transaction = acadDoc.Database.TransactionManager.StartTransaction

      ' createObj returns Nothing when no area is created; that result skips the commit.
      Dim qryVerkFlaeche As HMapObjects.HMapVerkFlaeche =
        HMapObjects.HMapVerkFlaeche.createObj(Transaction, acadDoc)

      If Not qryVerkFlaeche Is Nothing Then
        Transaction.Commit()
      End If

    Catch ex As System.Exception
    Finally
      ' Disposing here also covers the case where createObj returned Nothing, and so rolls back
      ' anything it drew before returning.
      If Not Transaction Is Nothing Then
        Transaction.Dispose()
        Transaction = Nothing
      End If

      If Not acadDocLock Is Nothing Then
        acadDocLock.Dispose()
        acadDocLock = Nothing
      End If

      If Not acadDoc Is Nothing Then
        acadDoc = Nothing
      End If

    End Try
  End Sub

  ''' <summary>
  ''' Creates a point of type Befestigung through HMapVerkPunkt.createObj, following the same
  ''' commit-on-object pattern as the area command, including the silent Catch.
  ''' </summary>
  Public Shared Sub addVerkehrObj_Befestigung()
    Dim acadDoc As Autodesk.AutoCAD.ApplicationServices.Document = Nothing
    Dim acadDocLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = Nothing
    Dim Transaction As Autodesk.AutoCAD.DatabaseServices.Transaction = Nothing
    Try
      acadDoc = TORTERIO.HMap.AcadDocHandler.AcadDoc
      acadDocLock = acadDoc.LockDocument
      Transaction = acadDoc.Database.TransactionManager.StartTransaction

      Dim qryBefestigungPoint As HMapObjects.HMapVerkPunkt =
        HMapObjects.HMapVerkPunkt.createObj(Transaction, acadDoc, HMapObjects.HMapVerkPunkt.HMapVerkehrPointType.Befestigung)

      ' Nothing from createObj means no point was created, so nothing is kept.
      If Not qryBefestigungPoint Is Nothing Then
        Transaction.Commit()
      End If

    Catch ex As System.Exception
    Finally
      If Not Transaction Is Nothing Then
        Transaction.Dispose()
        Transaction = Nothing
      End If

      If Not acadDocLock Is Nothing Then
        acadDocLock.Dispose()
        acadDocLock = Nothing
      End If

      If Not acadDoc Is Nothing Then
        acadDoc = Nothing
      End If

    End Try
  End Sub

  ''' <summary>
  ''' Same as the Befestigung command, but passes the Betrachtung point type to createObj.
  ''' </summary>
  Public Shared Sub addVerkehrObj_Betrachtung()
    Dim acadDoc As Autodesk.AutoCAD.ApplicationServices.Document = Nothing
    Dim acadDocLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = Nothing
    Dim Transaction As Autodesk.AutoCAD.DatabaseServices.Transaction = Nothing
    Try
      acadDoc = TORTERIO.HMap.AcadDocHandler.AcadDoc

      acadDocLock = acadDoc.LockDocument
      Transaction = acadDoc.Database.TransactionManager.StartTransaction

      Dim qryBetrachtungPoint As HMapObjects.HMapVerkPunkt =
        HMapObjects.HMapVerkPunkt.createObj(Transaction, acadDoc, HMapObjects.HMapVerkPunkt.HMapVerkehrPointType.Betrachtung)

      If Not qryBetrachtungPoint Is Nothing Then
        Transaction.Commit()
      End If


    Catch ex As System.Exception
    Finally
      If Not Transaction Is Nothing Then
        Transaction.Dispose()
        Transaction = Nothing
      End If

      If Not acadDocLock Is Nothing Then
        acadDocLock.Dispose()
        acadDocLock = Nothing
      End If

      If Not acadDoc Is Nothing Then
        acadDoc = Nothing
      End If

    End Try
  End Sub

  ''' <summary>
  ''' Same pattern again, with the BodenMarkText point type.
  ''' </summary>
  Public Shared Sub addVerkehrObj_BodenText()
    Dim acadDoc As Autodesk.AutoCAD.ApplicationServices.Document = Nothing
    Dim acadDocLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = Nothing
    Dim Transaction As Autodesk.AutoCAD.DatabaseServices.Transaction = Nothing
    Try
      acadDoc = TORTERIO.HMap.AcadDocHandler.AcadDoc

      acadDocLock = acadDoc.LockDocument
      Transaction = acadDoc.Database.TransactionManager.StartTransaction

      Dim qryBodenTextPoint As HMapObjects.HMapVerkPunkt =
             HMapObjects.HMapVerkPunkt.createObj(Transaction, acadDoc, HMapObjects.HMapVerkPunkt.HMapVerkehrPointType.BodenMarkText)

      If Not qryBodenTextPoint Is Nothing Then
        Transaction.Commit()
      End If


    Catch ex As System.Exception
    Finally
      If Not Transaction Is Nothing Then
        Transaction.Dispose()
        Transaction = Nothing
      End If

      If Not acadDocLock Is Nothing Then
        acadDocLock.Dispose()
        acadDocLock = Nothing
      End If

      If Not acadDoc Is Nothing Then
        acadDoc = Nothing
      End If

    End Try
  End Sub

  ''' <summary>
  ''' Creates a direction arrow. Unlike the point commands, its helper reports success as a Boolean
  ''' instead of returning an object.
  ''' </summary>
  Public Shared Sub addVerkehrObj_Richtungspfeil()
    Dim acadDoc As Autodesk.AutoCAD.ApplicationServices.Document = Nothing
    Dim acadDocLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = Nothing
    Dim Transaction As Autodesk.AutoCAD.DatabaseServices.Transaction = Nothing
    Try
      acadDoc = TORTERIO.HMap.AcadDocHandler.AcadDoc

      acadDocLock = acadDoc.LockDocument
      Transaction = acadDoc.Database.TransactionManager.StartTransaction

      ' createObj_Richtungspfeil belongs to HMapVerkFlaeche, not HMapVerkPunkt. Only True leads to
      ' a commit.
      Dim qryRichtungspfeil As Boolean = HMapObjects.HMapVerkFlaeche.createObj_Richtungspfeil(Transaction, acadDoc)

      If qryRichtungspfeil = True Then
        Transaction.Commit()
      End If


    Catch ex As System.Exception
    Finally
      If Not Transaction Is Nothing Then
        Transaction.Dispose()
        Transaction = Nothing
      End If

      If Not acadDocLock Is Nothing Then
        acadDocLock.Dispose()
        acadDocLock = Nothing
      End If

      If Not acadDoc Is Nothing Then
        acadDoc = Nothing
      End If

    End Try
  End Sub

  ''' <summary>
  ''' Links detail blocks to a parent block in rounds. The user picks a parent, then any number of
  ''' matching detail blocks. Each accepted detail gets reference lines and attribute links, and the
  ''' round is committed when the user makes an empty pick. An empty parent pick, or a parent of the
  ''' wrong type, ends the command.
  ''' </summary>
  Public Shared Sub zuweisenVerkehr_VZMastBetrachtung()
    Dim acadDoc As Autodesk.AutoCAD.ApplicationServices.Document = Nothing
    Dim acadDocLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = Nothing
    Dim acModelSpaceRec As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord = Nothing
    Dim Transaction As Autodesk.AutoCAD.DatabaseServices.Transaction = Nothing
    Try
      acadDoc = TORTERIO.HMap.AcadDocHandler.AcadDoc

      acadDocLock = acadDoc.LockDocument

      ' endlessLoop is never changed. The outer loop ends only through Exit While or an exception.
      Dim endlessLoop As Boolean = True
      ' The same point variable is passed to every pick in this command.
      Dim selectGeomPt As New Autodesk.AutoCAD.Geometry.Point3d

      While endlessLoop = True
        ' Each round gets its own transaction, which is committed and disposed at the end of the
        ' round. Finished rounds therefore stay in the drawing even if a later round fails.
        Transaction = acadDoc.Database.TransactionManager.StartTransaction

        ' Model space is opened for write because the reference lines drawn later in the round go
        ' into it.
        acModelSpaceRec =
        TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(Transaction,
                                                  acadDoc.Database,
                                                  Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite)

        Dim acBlkRef As Autodesk.AutoCAD.DatabaseServices.BlockReference
        acBlkRef = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.selectSingle_byGeomName(Transaction,
                                                         acadDoc,
                                                         "Übergeordnetes Element wählen: ",
                                                         GetType(Autodesk.AutoCAD.DatabaseServices.BlockReference).ToString,
                                                         Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead,
                                                         -1,
                                                         selectGeomPt)
        ' An empty pick ends the whole command. This round's transaction is left uncommitted, but
        ' no changes have been made in it yet.
        If acBlkRef Is Nothing Then
          Exit While
        End If

        Dim VerkPunktTypMast As HMapObjects.HMapVerkPunkt.HMapVerkehrPointType '// Zweck
        VerkPunktTypMast =
            HMapObjects.HMapVerkPunkt.getVerkehrBlockType(Transaction, acBlkRef)

        Dim VerkPunktTypDetail As HMapObjects.HMapVerkPunkt.HMapVerkehrPointType '// Detail
        VerkPunktTypDetail = HMapObjects.HMapVerkPunkt.HMapVerkehrPointType.unknown

        ' The parent type decides which detail type is accepted: a Befestigung takes Betrachtung
        ' blocks, and a Betrachtung takes VerkehrsZeichen blocks. Any other parent type ends the
        ' command after a message.
        Select Case VerkPunktTypMast
          Case HMapObjects.HMapVerkPunkt.HMapVerkehrPointType.Befestigung
            VerkPunktTypDetail = HMapObjects.HMapVerkPunkt.HMapVerkehrPointType.Betrachtung
          Case HMapObjects.HMapVerkPunkt.HMapVerkehrPointType.Betrachtung
            VerkPunktTypDetail = HMapObjects.HMapVerkPunkt.HMapVerkehrPointType.VerkehrsZeichen
          Case Else
            TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage(
                                     "Keine Befestigung oder Betrachtung gewählt", True, False, True)
            ' This Exit While leaves the outer loop, because the Select Case sits directly inside
            ' it and the inner loop has not started.
            Exit While
        End Select

        ' Keeps asking for detail blocks for the same parent until the user makes an empty pick.
        ' Each accepted detail is processed before the next prompt.
        While True

          Dim acBlkRefDetail As Autodesk.AutoCAD.DatabaseServices.BlockReference =
                        Nothing

          Select Case VerkPunktTypDetail

            Case HMapObjects.HMapVerkPunkt.HMapVerkehrPointType.Betrachtung

              ' Detail blocks are opened ForWrite because their rotation, reference lines and
              ' attributes may be changed below.
              acBlkRefDetail = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.selectSingle_byGeomName(Transaction,
                                                         acadDoc,
                                                         "Betrachtung wählen: ",
                                                         GetType(Autodesk.AutoCAD.DatabaseServices.BlockReference).ToString,
                                                         Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite,
                                                         -1,
                                                         selectGeomPt)

              ' An empty pick leaves only the inner loop. The round is then committed and a new
              ' parent is requested.
              If acBlkRefDetail Is Nothing Then
                Exit While
              ElseIf HMapObjects.HMapVerkPunkt.getVerkehrBlockType(Transaction, acBlkRefDetail) _
                                 <> HMapObjects.HMapVerkPunkt.HMapVerkehrPointType.Betrachtung Then
                ' A block of the wrong type is dropped with a message, and the loop prompts again
                ' without ending the round.
                acBlkRefDetail = Nothing
                TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage(
                                     "Keine Betrachtung gewählt", True, False, True)
              End If

            Case HMapObjects.HMapVerkPunkt.HMapVerkehrPointType.VerkehrsZeichen


              acBlkRefDetail = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.selectSingle_byGeomName(
                                                         Transaction,
                                                         acadDoc,
                                                         "Verkehrszeichen wählen: ",
                                                         GetType(Autodesk.AutoCAD.DatabaseServices.BlockReference).ToString,
                                                         Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite,
                                                         -1,
                                                         selectGeomPt)
              ' These are the same rules as for a Betrachtung detail, applied to traffic signs.
              If acBlkRefDetail Is Nothing Then
                Exit While
              ElseIf HMapObjects.HMapVerkPunkt.getVerkehrBlockType(Transaction, acBlkRefDetail) _
                                <> HMapObjects.HMapVerkPunkt.HMapVerkehrPointType.VerkehrsZeichen Then
                acBlkRefDetail = Nothing
                TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage(
                                     "Kein Verkehrszeichen gewählt", True, False, True)
              End If

          End Select

          If Not acBlkRefDetail Is Nothing Then

            '// Rotation übernehmen bei VZ
            If VerkPunktTypDetail = HMapObjects.HMapVerkPunkt.HMapVerkehrPointType.VerkehrsZeichen Then

              ' Only traffic signs take over the parent's rotation. For example, a sign picked for
              ' a Betrachtung rotated by 1.57 rad is set to 1.57 rad.
              TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockRefRotation(
                                Transaction, acBlkRefDetail, acBlkRef.Rotation)

            End If

            ' Chooses the two points passed on for the reference lines. For a Befestigung parent
            ' they run from the parent's position to the detail's position. For a Betrachtung
            ' parent they run from the position of the parent attribute matching
            ' "$BlInsLine_MAST;*" to the parent's position. If that attribute is not found, Geo1
            ' keeps the value from New Point3d.
            Dim Geo1 As New Autodesk.AutoCAD.Geometry.Point3d
            Dim Geo2 As New Autodesk.AutoCAD.Geometry.Point3d

            Select Case VerkPunktTypMast

              Case HMapObjects.HMapVerkPunkt.HMapVerkehrPointType.Befestigung
                Geo1 = acBlkRef.Position
                Geo2 = acBlkRefDetail.Position

              Case HMapObjects.HMapVerkPunkt.HMapVerkehrPointType.Betrachtung
                '// Masttext
                Dim acAttRef As Autodesk.AutoCAD.DatabaseServices.AttributeReference
                acAttRef =
                                  HMapObjects.HMapVerkPunkt.getVerkehrBlockAtt(Transaction,
                                                                           acBlkRef,
                                                                           "$BlInsLine_MAST;*",
                                                                           Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                If Not acAttRef Is Nothing Then
                  Geo1 = acAttRef.Position
                End If

                Geo2 = acBlkRef.Position
            End Select

            ' The detail block, both points and the model space record opened at the start of the
            ' round are passed to setVerkehrBlockVerweisLinien.
            HMapObjects.HMapVerkPunkt.setVerkehrBlockVerweisLinien(
              acadDoc, Transaction, acModelSpaceRec, acBlkRefDetail, Geo1, Geo2, True)

            ' setVerkehrBlockAttIDs gets the parent and the detail in the same transaction, so the
            ' lines and this update are committed or discarded together.
            HMapObjects.HMapVerkPunkt.setVerkehrBlockAttIDs(Transaction, acBlkRef, acBlkRefDetail)

          End If

        End While

        ' Commits this parent's round before the next parent is picked.
        Transaction.Commit()

        Transaction.Dispose()
        ' The variable is cleared right after disposal so that Finally never disposes this round's
        ' transaction a second time, for example if starting the next one throws.
        Transaction = Nothing

      End While

    Catch ex As System.Exception
      Call TORTERIOMessaging.MessageAdd(
                "Unbekanter Fehler aufgetreten",
                "TORTERIO.HMap.HMapLoad.HMapCommands.zuweisenVerkehr_VZMastBetrachtung",
                ex,
                TORTERIOMessaging.MsgTypes.Undefined,
                False,
                Nothing)
    Finally
      If Not Transaction Is Nothing Then
        Transaction.Dispose()
        Transaction = Nothing
      End If
      If Not acadDocLock Is Nothing Then
        acadDocLock.Dispose()
        acadDocLock = Nothing
      End If

      If Not acadDoc Is Nothing Then
        acadDoc = Nothing
      End If

    End Try
  End Sub

  ''' <summary>
  ''' Redraws the reference lines of the selected traffic blocks in one transaction. It is an
  ''' instance method, unlike the others, because it reads the member
  ''' pZuweisenVerkehr_VerweisLinieDraw_Selectmanually.
  ''' </summary>
  Public Sub zuweisenVerkehr_VerweisLinieDraw()
    Dim acadDoc As Autodesk.AutoCAD.ApplicationServices.Document = Nothing
    Dim acadDocLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = Nothing
    Dim acModelSpaceRec As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord = Nothing
    Dim Transaction As Autodesk.AutoCAD.DatabaseServices.Transaction = Nothing
    Try
      acadDoc = TORTERIO.HMap.AcadDocHandler.AcadDoc

      acadDocLock = acadDoc.LockDocument

      ' Counts the valid traffic blocks. VB names are case-insensitive, so VerkPointS below is
      ' this same variable.
      Dim VerkPoints As Integer = 0

      ' Selects INSERT entities (block references). The member
      ' pZuweisenVerkehr_VerweisLinieDraw_Selectmanually and the prompt text are passed through to
      ' the helper.
      Dim acSelSetVerkPoints As Autodesk.AutoCAD.EditorInput.SelectionSet =
        TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getSelectionSet_ByObjectType(acadDoc.Editor,
                                                                "INSERT",
                                                                "*",
                                                                True, pZuweisenVerkehr_VerweisLinieDraw_Selectmanually,
                                                                "Befestigung/Betrachtung/VZ wählen: ")

      If Not acSelSetVerkPoints Is Nothing AndAlso acSelSetVerkPoints.GetObjectIds.Length > 0 Then

        ' The transaction starts only when the selection has ids. With an empty selection
        ' VerkPoints stays 0, so the Commit branch that needs the transaction is never reached.
        Transaction = acadDoc.Database.TransactionManager.StartTransaction()

        acModelSpaceRec =
        TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(Transaction,
                                                  acadDoc.Database,
                                                  Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite)

        ' Chooses the redraw flag passed to every update. With 40 selected blocks it is True; with
        ' 250 it is False.
        Dim redraw As Boolean =
         (acSelSetVerkPoints.GetObjectIds.Length < 100)

        For Each VerkPunktId As Autodesk.AutoCAD.DatabaseServices.ObjectId In acSelSetVerkPoints.GetObjectIds

          If Not VerkPunktId.IsValid OrElse VerkPunktId.IsErased Then
            Continue For
          End If

          '// Füreinanderobjekte aktualisieren
          Dim acBlkRef As Autodesk.AutoCAD.DatabaseServices.BlockReference =
            TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(Transaction, VerkPunktId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)

          If acBlkRef Is Nothing Then
            Continue For
          End If

          Dim VerkPunktType As HMapObjects.HMapVerkPunkt.HMapVerkehrPointType =
            HMapObjects.HMapVerkPunkt.getVerkehrBlockType(Transaction, acBlkRef)

          '// Linie zur Betrachtung updaten
          Dim acAttRefBl As Autodesk.AutoCAD.DatabaseServices.AttributeReference = Nothing

          ' A Befestigung is counted but has no line of its own to update. A Betrachtung updates
          ' the line from its "$BlInsLine_MAST;*" attribute. A VerkehrsZeichen updates two lines,
          ' from "$BlInsLine_MASTSICHT;*" and "$BlInsLine_MAST;*". Any other block only gives a
          ' message. For example, a Befestigung, an unrelated block and a sign give a count of 2,
          ' one message and a commit.
          Select Case VerkPunktType
            Case HMapObjects.HMapVerkPunkt.HMapVerkehrPointType.Befestigung
              VerkPointS = VerkPointS + 1

            Case HMapObjects.HMapVerkPunkt.HMapVerkehrPointType.Betrachtung
              ' The attribute is opened ForWrite before being handed to updateVerweisLinie
              ' together with its block.
              acAttRefBl =
              HMapObjects.HMapVerkPunkt.getVerkehrBlockAtt(Transaction, acBlkRef,
                                                      "$BlInsLine_MAST;*",
                                                      Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite)
              If Not acAttRefBl Is Nothing Then
                HMapVerkDB2.VerkehrObjFunctions.updateVerweisLinie(
                        acadDoc, Transaction, acModelSpaceRec, acBlkRef, acAttRefBl, redraw)

              End If
              ' A Betrachtung is counted even when the attribute is missing, so the commit can
              ' happen without anything having been redrawn.
              VerkPointS = VerkPointS + 1

            Case HMapObjects.HMapVerkPunkt.HMapVerkehrPointType.VerkehrsZeichen
              '// BG
              acAttRefBl =
                HMapObjects.HMapVerkPunkt.getVerkehrBlockAtt(Transaction, acBlkRef,
                                             "$BlInsLine_MASTSICHT;*",
                                             Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite)
              ' Each of the sign's two attributes is looked up and updated on its own, so a
              ' missing one does not stop the other.
              If Not acAttRefBl Is Nothing Then
                HMapVerkDB2.VerkehrObjFunctions.updateVerweisLinie(
                           acadDoc, Transaction, acModelSpaceRec, acBlkRef, acAttRefBl, redraw)
              End If

              '// ML
              acAttRefBl =
                HMapObjects.HMapVerkPunkt.getVerkehrBlockAtt(Transaction, acBlkRef,
                                             "$BlInsLine_MAST;*",
                                             Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite)

              If Not acAttRefBl Is Nothing Then
                HMapVerkDB2.VerkehrObjFunctions.updateVerweisLinie(
                           acadDoc, Transaction, acModelSpaceRec, acBlkRef, acAttRefBl, redraw)
              End If
              VerkPointS = VerkPointS + 1

            Case Else
              TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage(
                                       "Kein gültiger Block gewählt", True, False, True)
          End Select

        Next

      End If

      ' Commits only when at least one traffic block was found. Otherwise the invalid-block
      ' message is shown and Finally discards any transaction that was started.
      If VerkPoints = 0 Then
        TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage(
                                 "Kein gültiger Block gewählt", True, False, True)
      Else
        Transaction.Commit()
      End If

    Catch ex As System.Exception
      Call TORTERIOMessaging.MessageAdd(
                "Unbekanter Fehler aufgetreten",
                "TORTERIO.HMap.HMapLoad.HMapCommands.zuweisenVerkehr_VerweisLinieDraw",
                ex,
                TORTERIOMessaging.MsgTypes.Undefined,
                False,
                Nothing)
    Finally
      If Not Transaction Is Nothing Then
        Transaction.Dispose()
        Transaction = Nothing
      End If
      If Not acadDocLock Is Nothing Then
        acadDocLock.Dispose()
        acadDocLock = Nothing
      End If
      If Not acadDoc Is Nothing Then
        acadDoc = Nothing
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Lets the user pick one sign block and draws the VT_VZ_VZ00_BackGround block for it through
  ''' drawExtentsBlRef, in a single transaction.
  ''' </summary>
  Public Sub drawVzBackgroundBlock()
    Dim acadDoc As Autodesk.AutoCAD.ApplicationServices.Document = Nothing
    Dim acadDocLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = Nothing
    Dim acModelSpaceRec As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord = Nothing
    Dim Transaction As Autodesk.AutoCAD.DatabaseServices.Transaction = Nothing
    Try
      acadDoc = TORTERIO.HMap.AcadDocHandler.AcadDoc

      acadDocLock = acadDoc.LockDocument
      Transaction = acadDoc.Database.TransactionManager.StartTransaction


      ' This single pick uses the six-argument form of selectSingle_byGeomName, ending in True,
      ' unlike the seven-argument calls above.
      Dim acBlkRef As Autodesk.AutoCAD.DatabaseServices.BlockReference = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.selectSingle_byGeomName(Transaction,
                                                         acadDoc,
                                                         "Verkehrszeichenblock wählen: ",
                                                         GetType(Autodesk.AutoCAD.DatabaseServices.BlockReference).ToString,
                                                         Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead,
                                                         True)

      ' An empty pick skips the drawing, and the Commit below then closes a transaction with no
      ' changes.
      If Not acBlkRef Is Nothing Then

        ' Model space is opened for write only after a successful pick, because only the drawing
        ' step needs it.
        acModelSpaceRec =
          TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(Transaction,
                                                 acadDoc.Database,
                                                  Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite)

        ' The selected reference, the background block name and the reference's own layer id are
        ' passed, so the background block is drawn on the same layer as the sign block.
        Call BlNames.BlInsDefItem.drawExtentsBlRef(acadDoc,
                            Transaction,
                            acModelSpaceRec,
                            acBlkRef,
                            "VT_VZ_VZ00_BackGround",
                            acBlkRef.LayerId,
                            True)

      End If

      Transaction.Commit()

    Catch ex As System.Exception
      ' An exception is reported and Commit is skipped, so disposing the transaction in Finally
      ' discards anything drawn.
      Call TORTERIOMessaging.MessageAdd(
                "Unbekanter Fehler aufgetreten",
                "TORTERIO.HMap.HMapLoad.HMapCommands.drawVzBackgroundBlock",
                ex,
                TORTERIOMessaging.MsgTypes.Undefined,
                False,
                Nothing)
    Finally
      If Not Transaction Is Nothing Then
        Transaction.Dispose()
        Transaction = Nothing
      End If

      If Not acadDocLock Is Nothing Then
        acadDocLock.Dispose()
        acadDocLock = Nothing
      End If

      If Not acadDoc Is Nothing Then
        acadDoc = Nothing
      End If

    End Try
  End Sub

#End Region

End Class
