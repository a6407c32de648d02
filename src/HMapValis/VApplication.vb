' Keeps process-wide Valis state for AutoCAD: one VDocument per drawing, the active one, a running
' command counter, the query type and a cached list of Valis databases. activeDocument finds and
' caches the VDocument for AutoCAD's MDI-active drawing, and DocActivationChanged forces that
' lookup after a switch. The update routines lock the active drawing, open one transaction and
' change tagged entities or VDocument display items. They commit only when every step reports
' success.
Imports System.Data.OleDb
Imports TORTERIO.TORTERIOAcadConn
Imports Autodesk.AutoCAD.DatabaseServices

Imports TORTERIO.TORTERIOTools
Imports TORTERIO.HMap.HMapValis
Imports Autodesk.AutoCAD.ApplicationServices

Namespace HMapValis
Public Class VApplication

  ''' <summary>
  ''' Last resolved VDocument; it is reused only while its isValid is true.
  ''' </summary>
  Shared pDocActive As VDocument
  ''' <summary>
  ''' VDocument instances keyed by VDocument.getKeyFromAcadDoc, so returning to a drawing reuses its
  ''' instance while that instance stays valid.
  ''' </summary>
  Shared pDocColl As New Dictionary(Of String, VDocument)

  'Kommandoids, die für einen speziellen Aufruf benötigt werden
  Public Shared pValisCommandID As Integer = 0

  Shared pValisDbQueryType As Integer = -1


  'vorübergehend hier die Datentabelle der Dbs aus PLU speichern
  Shared pValisDbTables As DataTable = Nothing
  ''' <summary>
  ''' Connection IP for which pValisDbTables was filled; a different IP forces a reload.
  ''' </summary>
  Shared pValisDbTables_chacheValidForDBConnIP As String = ""

  ''' <summary>
  ''' Clears the cached active document. If the given or active drawing has a database, it then
  ''' reads activeDocument so the document is found and cached again at once. The getter always uses
  ''' the MDI-active drawing, so AcadDoc only decides whether that read happens.
  ''' </summary>
  Public Shared Sub DocActivationChanged(Optional ByVal AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document = Nothing)
    pDocActive = Nothing

    Dim actDocument As Autodesk.AutoCAD.ApplicationServices.Document = Core.Application.DocumentManager.MdiActiveDocument
    If Not AcadDoc Is Nothing Then
      actDocument = AcadDoc
    End If

    If Not actDocument Is Nothing Then
      If Not actDocument.Database Is Nothing Then
        Dim actValisDoc As VDocument = activeDocument
      End If
    End If
  End Sub

  ''' <summary>
  ''' Returns the cached document if it is still valid. Otherwise it looks up the MDI-active
  ''' drawing's key in pDocColl and, if no valid entry exists, builds a new VDocument and replaces
  ''' the entry. Only a valid document is cached as active, so an invalid new one is returned but
  ''' looked up again on the next access. Returns Nothing when no drawing or database is open. The
  ''' setter stores the value without adding it to pDocColl.
  ''' </summary>
  Public Shared Property activeDocument As VDocument
    Get
      Dim retDoc As VDocument = pDocActive


      If Not retDoc Is Nothing AndAlso retDoc.isValid Then
        'Aktuelles ok
      Else
        Dim acadDoc As Autodesk.AutoCAD.ApplicationServices.Document = Core.Application.DocumentManager.MdiActiveDocument

        If Not acadDoc Is Nothing AndAlso Not acadDoc.Database Is Nothing Then
          'Key ermitteln
          Dim acDocKey As String = VDocument.getKeyFromAcadDoc(acadDoc)
          If pDocColl.ContainsKey(acDocKey) Then
            Dim existingDoc As VDocument = pDocColl(acDocKey)
            If existingDoc.isValid Then
              retDoc = existingDoc
            End If
          End If

          'es konnte keines aus den Dokumentimage geholt werden
          If retDoc Is Nothing Then
            Dim newVDoc As New VDocument(acadDoc)
            If Not newVDoc Is Nothing Then
              If pDocColl.ContainsKey(acDocKey) Then
                pDocColl.Remove(acDocKey)
              End If

              pDocColl.Add(acDocKey, newVDoc)

              retDoc = newVDoc
            End If
          End If
        End If

        If Not retDoc Is Nothing AndAlso retDoc.isValid Then
          pDocActive = retDoc
        End If
      End If

      Return retDoc
    End Get
    Set(value As VDocument)
      pDocActive = value
    End Set
  End Property

  ''' <summary>
  ''' Increments the shared counter and returns the new value, so the first call yields 1.
  ''' ValisCommandID then reports that number until the next call.
  ''' </summary>
  Public Shared Function createValisCommandID() As Integer
    pValisCommandID = pValisCommandID + 1
    createValisCommandID = pValisCommandID
  End Function

  Public Shared ReadOnly Property ValisCommandID As Integer
    Get
      ValisCommandID = pValisCommandID
    End Get
  End Property

  Public Shared Property HMapEventsEnabled As Boolean
    Get
      Return AcadDocHandler.EnableEvents
    End Get
    Set(value As Boolean)
      AcadDocHandler.EnableEvents = value
    End Set
  End Property

  ''' <summary>
  ''' Reads VALIS_DbQueryType from settings on first use. If the setting is zero or negative the
  ''' cache stays unset, and the setting is read again on every access.
  ''' </summary>
  Public Shared ReadOnly Property ValidDbQueryType As Integer
    Get
      If pValisDbQueryType <= 0 Then
        pValisDbQueryType = My.Settings.VALIS_DbQueryType
      End If
      Return pValisDbQueryType
    End Get
  End Property

  ''' <summary>
  ''' Returns a table with DbID, DbName and FullStr columns, reusing the cache when it has rows and
  ''' the current connection IP matches the one it was filled for. Each row comes from the query's
  ''' ID and NAME, e.g. ID 12 and NAME "Test" give FullStr "Test [12]"; Val turns a non-numeric ID
  ''' into 0. An empty result leaves an empty table and the old IP, so the next call queries again.
  ''' Any exception returns Nothing.
  ''' </summary>
  Public Shared Function getDbTables(ByVal ValisDbConnIP As String) As DataTable
    Try
      Dim dbConn As New ValisDbConnect


      If pValisDbTables IsNot Nothing AndAlso
         pValisDbTables.Rows.Count > 0 AndAlso
         dbConn.DBConnIP = pValisDbTables_chacheValidForDBConnIP Then
        'already loaded
      Else
        pValisDbTables = New DataTable
        pValisDbTables.Columns.Add("DbID", GetType(Integer))
        pValisDbTables.Columns.Add("DbName", GetType(String))
        pValisDbTables.Columns.Add("FullStr", GetType(String))


        Dim valisTableData As DataTable = ValisDbConnect.getData(My.Settings.VALIS_SQL_DbTablesQueryUser, False, False, "V_DATENBANK_TEMP", True, False, True)
        If valisTableData IsNot Nothing AndAlso valisTableData.Rows.Count > 0 Then
          Dim rowCount As Integer = 0
          Dim currRow As System.Data.DataRow

          For Each currRow In valisTableData.Rows
            Dim dbId As Integer = Val(currRow.Item("ID").ToString)
            Dim DbName As String = currRow.Item("NAME").ToString
            Dim DbStr As String = DbName & " [" & dbId & "]"
            pValisDbTables.Rows.Add(dbId, DbName, DbStr)
          Next

          pValisDbTables_chacheValidForDBConnIP = dbConn.DBConnIP

        Else
          ' While HMapLoad is initialising, the message is sent with MsgTypes.Force.
          If HMapLoad.pIsInitializing = False Then
            TORTERIOMessaging.MessageAdd2("no valid Valis DB-Tables found")
          Else
            TORTERIOMessaging.MessageAdd2("no valid Valis DB-Tables found", Nothing, TORTERIOMessaging.MsgTypes.Force)
          End If
        End If
      End If


    Catch ex As Exception
      TORTERIOMessaging.MessageAdd2("Error getting Valis DB-Tables to SelectionList", ex)
      pValisDbTables = Nothing
    End Try


    Return pValisDbTables
  End Function

  ''' <summary>
  ''' Rescales every valid, non-erased block reference that carries the GisPunkt EED application
  ''' name to the X factor of the drawing scale. Only X is compared, so a block whose Y or Z alone
  ''' differs is left as it is. The lock is taken before the transaction and released after the
  ''' transaction is disposed. An exception skips Commit, and disposing the uncommitted transaction
  ''' discards any rescaling already done.
  ''' </summary>
  Public Shared Sub updateGisPntScale()
    Dim acadDoc As Autodesk.AutoCAD.ApplicationServices.Document = Core.Application.DocumentManager.MdiActiveDocument

    If Not acadDoc Is Nothing AndAlso Not acadDoc.Database Is Nothing Then
      Dim docLock As DocumentLock = Nothing
      Dim acadTrans As Transaction = Nothing

      Try
        docLock = acadDoc.LockDocument
        acadTrans = acadDoc.Database.TransactionManager.StartTransaction

        Dim taCommit As Boolean = True


        Dim curDwgScale As Autodesk.AutoCAD.Geometry.Scale3d = ValisEnvironmentContent.getScaleFromScaleCode(AppGlobal.getDwgScale)

        Dim gisPntOIDs As Autodesk.AutoCAD.EditorInput.SelectionSet = TORTERIOAcTools.getSelectionSet_ByEEDAppName(acadDoc.Editor, ValisEEDAppName_EntType_GisPunkt, False, "", False)
        If Not gisPntOIDs Is Nothing AndAlso gisPntOIDs.Count > 0 Then
          For Each currObjId As ObjectId In gisPntOIDs.GetObjectIds
            If currObjId.IsValid AndAlso currObjId.IsErased = False AndAlso
               currObjId.ObjectClass.DxfName = "INSERT" Then
              Dim typedEnt As BlockReference = acadTrans.GetObject(currObjId, OpenMode.ForWrite)
              If Not typedEnt.ScaleFactors.X = curDwgScale.X Then
                TORTERIOAcTools.BlockRefScale(acadTrans, typedEnt, curDwgScale.X)
              End If
            End If
          Next
        End If

        If taCommit Then
          acadTrans.Commit()
        End If

      Catch ex As Exception
        TORTERIOMessaging.MessageAdd2("Error updating Valis GIS point scale", ex)

      Finally
        If Not acadTrans Is Nothing Then
          acadTrans.Dispose()
          acadTrans = Nothing
        End If
        If Not docLock Is Nothing Then
          docLock.Dispose()
          docLock = Nothing
        End If
      End Try
    End If
  End Sub


  ''' <summary>
  ''' Rebuilds the VDocument display items in one transaction: removal first, then regeneration,
  ''' each reporting success. If regeneration fails, Commit is skipped and the removal is rolled
  ''' back with the transaction, so the drawing keeps its previous items. A new command ID is drawn
  ''' before the work starts.
  ''' </summary>
  Public Shared Sub updateDispRep()
    Dim acadDoc As Autodesk.AutoCAD.ApplicationServices.Document = Core.Application.DocumentManager.MdiActiveDocument

    If Not acadDoc Is Nothing AndAlso Not acadDoc.Database Is Nothing Then
      Dim docLock As DocumentLock = Nothing
      Dim acadTrans As Transaction = Nothing
      Dim aVDoc As HMapValis.VDocument = Nothing

      Try
        Dim curCmd As Integer = HMapValis.VApplication.createValisCommandID
        docLock = acadDoc.LockDocument
        acadTrans = acadDoc.Database.TransactionManager.StartTransaction

        Dim taCommit As Boolean = True
        If taCommit Then
          aVDoc = HMapValis.VApplication.activeDocument
          If aVDoc Is Nothing OrElse aVDoc.isValid = False Then
            TORTERIOMessaging.MessageAdd2("Kein gültiges HMapValis.VDocument aktiv.")
            taCommit = False
          End If
        End If

        If taCommit Then
          taCommit = aVDoc.removeDispRepItems(acadTrans)
        End If

        If taCommit Then
          taCommit = aVDoc.regenDispRepItems(acadTrans)
        End If

        If taCommit Then
          acadTrans.Commit()
        End If

      Catch ex As Exception
        TORTERIOMessaging.MessageAdd2("Error updating Valis display items", ex)

      Finally
        If Not acadTrans Is Nothing Then
          acadTrans.Dispose()
          acadTrans = Nothing
        End If
        If Not docLock Is Nothing Then
          docLock.Dispose()
          docLock = Nothing
        End If
      End Try
    End If
  End Sub

  ''' <summary>
  ''' Reads the ID from UC_ValisMain.SharedInstance.
  ''' </summary>
  Public Shared Function getDbID() As Integer
    getDbID = UC_ValisMain.SharedInstance.getDbId
  End Function

  ''' <summary>
  ''' Prefixes the main name with V_ and the current database ID, e.g. ID 7 and "PUNKT" give
  ''' "V_7_PUNKT".
  ''' </summary>
  Public Shared Function getTableName(ByVal TableMainName As String) As String
    getTableName = "V_" & getDbID.ToString & "_" & TableMainName
  End Function

End Class
End Namespace
