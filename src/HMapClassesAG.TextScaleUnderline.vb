' Three AutoCAD commands driven from a property grid, each a nested class derived from
' HMapClassBaseAG: one changes the height of selected TEXT and MTEXT objects, one draws one or two
' lines under texts and single-line attributes, and one only shows an info entry. Both working
' commands follow the same path: take the pickfirst selection if it holds objects, otherwise
' prompt the user, then change the drawing inside one transaction under a document lock and commit
' once at the end. Values chosen in the grid are kept in My.Settings. The message ID taken at the
' start of a run is compared with the last ID at the end, so only messages added during that run
' are shown.
Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports TORTERIO.TORTERIOAcadConn

Partial Public Class HMapClassesAG

#Region "        -------------- Klasse AGTextScale             --------------------      "
    Partial Public Class AGTextScale : Inherits HMapClassBaseAG

#Region "Properties"

#End Region


#Region "HMap-Import mit allen Methoden "

        ''' <summary>
        ''' Applies pScaleFactor to the collected texts. Object IDs are gathered first, and the
        ''' document is locked only after selection, so prompting happens without a lock. Each text
        ''' is changed in its own Try, so one that rejects the new height is counted as failed while
        ''' the others still change. All changes become visible together with the single Commit.
        ''' </summary>
        Public Function startCommand() As Boolean

            Dim iReturn As Boolean

            ' Any message added later raises MessagesLastID above this value. At the end, that
            ' decides between showing messages and saving defaults.
            Dim LastMsg As Long = MessagesLastID(MsgTypes.All)
            Dim DocAct As Document = Nothing
            Dim DocLock As DocumentLock = Nothing
            Dim TrAct As Transaction = Nothing

            Dim iCntChangedOK As Integer = 0
            Dim iCntChangedFail As Integer = 0

            Try

                DocAct = Core.Application.DocumentManager.MdiActiveDocument

                If Not DocAct.Database Is Nothing Then

                    Dim ObjIDColl_Texts As ObjectIdCollection = New ObjectIdCollection

                    '-- Suchen die aktuelle Selektion
                    Dim Result_Impl As PromptSelectionResult = DocAct.Editor.SelectImplied
                    ' The pickfirst set holds the objects highlighted before the command started.
                    ' Only valid, not erased TEXT and MTEXT entries are kept and anything else is
                    ' skipped, so a pickfirst set without texts falls through to the prompt below.
                    If Not Result_Impl Is Nothing AndAlso Not Result_Impl.Value Is Nothing AndAlso Result_Impl.Value.GetObjectIds.Length > 0 Then
                        For Each ObjID_act In Result_Impl.Value.GetObjectIds
                            If ObjID_act.IsValid AndAlso Not ObjID_act.IsErased AndAlso
                                    (ObjID_act.ObjectClass.DxfName = "TEXT" OrElse ObjID_act.ObjectClass.DxfName = "MTEXT") Then
                                ObjIDColl_Texts.Add(ObjID_act)
                            End If
                            '-- alle Objekte
                        Next
                    End If

                    '-- keine Objekte gewählt, dann direkte Selektion
                    If ObjIDColl_Texts.Count <= 0 Then

                        '--Editor setzen
                        TORTERIOAcConn.AcSetFocus()

                        '-- Texte direkt wählen lassen
                        Dim SelSet As SelectionSet = TORTERIOAcTools.getSelectionSet_ByObjectType(DocAct.Editor, "TEXT,MTEXT", "*", True, True, "Textobjekte wählen: ")
                        ' The prompt already filters by TEXT,MTEXT, yet each ID is checked again
                        ' with the same rule as for the pickfirst set. If the helper returns
                        ' Nothing or an empty set, the collection stays empty and nothing below
                        ' runs.
                        If Not SelSet Is Nothing AndAlso SelSet.GetObjectIds.Length > 0 Then
                            For Each ObjID_act In SelSet.GetObjectIds
                                If ObjID_act.IsValid AndAlso Not ObjID_act.IsErased AndAlso
                                       (ObjID_act.ObjectClass.DxfName = "TEXT" OrElse ObjID_act.ObjectClass.DxfName = "MTEXT") Then
                                    '-- nach Wahl durch den Benutzer sind die Objekte bereits im Focus, es muss keine zeilenweise Markierung mehr erfolgen ...
                                    ObjIDColl_Texts.Add(ObjID_act)
                                End If
                                '-- alle Objekte
                            Next
                        End If
                    End If

                    If ObjIDColl_Texts.Count > 0 Then
                        '-- Zurück fokusieren auf AutoCAD 
                        TORTERIOAcConn.AcSetFocus()

                        ' Lock and transaction are taken only here, once there is work. Both are
                        ' released in Finally, and a transaction disposed without Commit discards
                        ' its changes.
                        DocLock = DocAct.LockDocument()
                        TrAct = DocAct.Database.TransactionManager.StartTransaction

                        ' Objects are processed in selection order; TEXT goes through
                        ' DBText.Height and MTEXT through MText.TextHeight.
                        For Each tmpObj In ObjIDColl_Texts
                            Dim ObjID_act As ObjectId = tmpObj
                            If ObjID_act.ObjectClass.DxfName = "TEXT" Then

                                ' Opening for write sits outside the inner Try. If it throws,
                                ' control leaves the loop for the outer handler and the
                                ' transaction is disposed without Commit, so no height from this
                                ' run is kept.
                                Dim DBText_Act As DBText = TrAct.GetObject(ObjID_act, OpenMode.ForWrite)

                                Try

                                    ' Relative mode multiplies and absolute mode assigns: with
                                    ' Height 2.5 and pScaleFactor 2, relative gives 5.0 and
                                    ' absolute gives 2.0.
                                    If pScaleFactorIsRelative Then
                                        DBText_Act.Height = DBText_Act.Height * pScaleFactor
                                    Else
                                        DBText_Act.Height = pScaleFactor
                                    End If

                                    iCntChangedOK += 1

                                Catch ex As Exception
                                    '-- kann genau nicht unterschieden werden zwischen den Fehlerfällen
                                    iCntChangedFail += 1
                                End Try

                            ElseIf ObjID_act.ObjectClass.DxfName = "MTEXT" Then

                                ' The same rule applies to MText, here on TextHeight, the
                                ' character height rather than the height of the whole text box.
                                Dim MText_Act As MText = TrAct.GetObject(ObjID_act, OpenMode.ForWrite)

                                Try

                                    If pScaleFactorIsRelative Then
                                        MText_Act.TextHeight = MText_Act.TextHeight * pScaleFactor
                                    Else
                                        MText_Act.TextHeight = pScaleFactor
                                    End If

                                    iCntChangedOK += 1

                                Catch ex As Exception
                                    '-- kann genau nicht unterschieden werden zwischen den Fehlerfällen
                                    iCntChangedFail += 1
                                End Try

                            Else
                            End If

                        Next

                        ' One Commit covers all objects; the counts of changed and failed texts go
                        ' to the command line afterwards.
                        TrAct.Commit()

                        DocAct.Editor.UpdateScreen()

                        '-- sonst noch eine Meldung 
                        TORTERIOAcConn.AcSendMessage("Texte bearbeitet: " & iCntChangedOK.ToString & " / nicht bearbeitbar: " & iCntChangedFail, True, False, True)

                    End If

                End If

            Catch ex As Exception
                ' Any exception outside the per-object Try lands here. The message it adds makes
                ' the check below show messages instead of saving defaults.
                MessageAdd2("Unbekannter Fehler aufgetreten:", ex, MsgTypes.All, False, Nothing)
            Finally
                If Not TrAct Is Nothing Then
                    TrAct.Dispose()
                    TrAct = Nothing
                End If
                If Not DocLock Is Nothing Then
                    DocLock.Dispose()
                    DocLock = Nothing
                End If
            End Try

            ' Defaults are saved only when no message was added during the run. Texts counted as
            ' not changeable produce only a command-line line and no message, so they do not block
            ' saving.
            If MessagesLastID(MsgTypes.All) > LastMsg Then
                MessagesShow(LastMsg, MsgTypes.All, Nothing, False, False, False)
            Else
                saveAsDefaults()
            End If

        End Function

#End Region

#Region "Funktionen"

        ''' <summary>
        ''' Writes the current scale factor and its mode to the application settings and persists
        ''' them; a failure to save becomes a message, not an exception.
        ''' </summary>
        Public Function saveAsDefaults() As Boolean

            Dim iReturn As New Boolean

            Dim DoSave As Boolean = False
            Try

                My.Settings.HMapAG_TextScale_ScaleFactor = pScaleFactor
                My.Settings.HMapAG_TextScale_ScaleFactorIsRelative = pScaleFactorIsRelative

                My.Settings.Save()

            Catch ex As Exception
                MessageAdd2("Fehler beim Speichern der Vorgabewerte", ex, MsgTypes.All, False, Nothing)
            End Try

        End Function

        ''' <summary>
        ''' Shows this instance in the property grid unless only the command name is to be
        ''' refreshed; setCommandName runs in both cases.
        ''' </summary>
        Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean, Optional ByVal NewBlockName As String = "") As Boolean

            If updateCommandNameOnly = False Then
                pPG.SelectedObject = Me
            End If
            setCommandName()

        End Function

#End Region

    End Class
#End Region

#Region "        -------------- Klasse AGTextUnderline             --------------------      "
    ''' <summary>
    ''' Command AG_TEXTUNDERLINE draws one or two Line entities under texts, MTexts and single-line
    ''' attributes, on the text's layer and in the text's owner record, following the text's
    ''' rotation. The text objects themselves are not changed.
    ''' </summary>
    Public Class AGTextUnderline : Inherits HMapClassBaseAG

#Region "Constructor"

        Private Const thisCommandName As String = "AG_TEXTUNDERLINE"

        ''' <summary>
        ''' Both constructors pass the fixed command name to the base class and then load the saved
        ''' double-underline choice, so the grid starts with the value used last time.
        ''' </summary>
        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)
            MyBase.New(PG, TxtBox, thisCommandName)

            pTextUnderlineDouble = My.Settings.HMapAG_TextUnderline_Double

        End Sub

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, ByVal calledFrom As ValueSource)
            MyBase.New(PG, TxtBox, thisCommandName, calledFrom)

            pTextUnderlineDouble = My.Settings.HMapAG_TextUnderline_Double

        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' Backing field for TextUnderlineDouble. When True, doUnderline adds a second line twice
        ''' as far below the text as the first.
        ''' </summary>
        Private pTextUnderlineDouble As Boolean
        <System.ComponentModel.DisplayName("Doppelt unterstreichen"),
         System.ComponentModel.Description("Unterstreichen des Textes mit zwei Linien (alternativ nur eine Linie)"),
         System.ComponentModel.Category("Text unterstreichen")>
        Public Property TextUnderlineDouble As Boolean
            Get
                Return pTextUnderlineDouble
            End Get
            Set(value As Boolean)
                pTextUnderlineDouble = value
            End Set
        End Property

#End Region

#Region "HMap-Import mit allen Methoden "

        ''' <summary>
        ''' Unlike the scale command, this one keeps the lock and transaction open while prompting,
        ''' because each pick is underlined at once inside the same transaction. When the pickfirst
        ''' set holds objects, it is the whole input and the interactive loop does not run. All
        ''' lines of a run are committed together.
        ''' </summary>
        Public Function startCommand() As Boolean

            Dim iReturn As Boolean

            Dim LastMsg As Long = MessagesLastID(MsgTypes.All)
            Dim DocAct As Document = Nothing
            Dim DocLock As DocumentLock = Nothing
            Dim TrAct As Transaction = Nothing

            Try
                ' Saving first keeps the grid value even if the run fails or the user cancels.
                saveAsDefaults()

                DocAct = Core.Application.DocumentManager.MdiActiveDocument

                If Not DocAct.Database Is Nothing Then
                    DocLock = DocAct.LockDocument()
                    TrAct = DocAct.Database.TransactionManager.StartTransaction

                    ' The flag has two roles: it marks that the pickfirst set was used, so no
                    ' prompt follows, and it marks that something may need committing. The
                    ' transaction is committed only when it is True.
                    Dim bOnlySingleUsedForImplied As Boolean = False

                    '-- Suchen die aktuelle Selektion
                    Dim Result_Impl As PromptSelectionResult = DocAct.Editor.SelectImplied
                    ' Pickfirst objects other than TEXT and MTEXT are skipped, so attributes can
                    ' only be underlined through the prompt below. Once the pickfirst set is
                    ' non-empty, the flag is set even if none of its objects were texts, which
                    ' ends the command without a prompt.
                    If Not Result_Impl Is Nothing AndAlso Not Result_Impl.Value Is Nothing AndAlso Result_Impl.Value.GetObjectIds.Length > 0 Then
                        For Each ObjID_act In Result_Impl.Value.GetObjectIds
                            If ObjID_act.IsValid AndAlso Not ObjID_act.IsErased AndAlso
                                    (ObjID_act.ObjectClass.DxfName = "TEXT" OrElse ObjID_act.ObjectClass.DxfName = "MTEXT") Then
                                ' The first object doUnderline rejects stops the loop, but lines
                                ' added for earlier objects stay and are committed, because the
                                ' flag below is set regardless.
                                If Not doUnderline(TrAct, ObjID_act) Then
                                    TORTERIOMessaging.MessageAdd2("Fehler bei Unterstreichung aufgetreten", Nothing, MsgTypes.All, False, Nothing)
                                    Exit For
                                End If

                            End If
                            '-- alle Objekte
                        Next

                        '-- da die mögliche Selektion hier direkte Bedeutung des Zugriffs enthält, dann ist spätestens hier Endung
                        bOnlySingleUsedForImplied = True

                    End If

                    '-- wenn vorher (implizit) nichts selektiert worde ist, dann kann dieser Schritt stattfinden ...
                    If Not bOnlySingleUsedForImplied Then
                        Dim goOn As Boolean = True

                        '--Editor setzen
                        TORTERIOAcConn.AcSetFocus()

                        '-- Texte direkt wählen lassen
                        Dim tmpResult As PromptResult
                        Dim strLstErlPromptTypes() As String = {"AcDbText", "AcDbMText", "AcDbAttribute"}

                        ' The loop ends only through Exit Do, either when the helper returns
                        ' Nothing or when an underline fails. Each successful pick is drawn at
                        ' once inside the open transaction.
                        Do While goOn

                            Try

                                ' Selects one object, possibly nested in a block, opened for read
                                ' in TrAct. The check compares exact types, so only DBText, MText
                                ' and AttributeReference pass and any derived type counts as
                                ' wrong.
                                Dim ent_act As DBObject = TORTERIOAcTools.selectSingleNested_byGeomName(TrAct, DocAct, "Text/Attribut wählen: ", "*", OpenMode.ForRead, "", Nothing)
                                If Not ent_act Is Nothing AndAlso (ent_act.GetType.Equals(GetType(DBText)) OrElse ent_act.GetType.Equals(GetType(MText)) OrElse ent_act.GetType.Equals(GetType(AttributeReference))) Then

                                    ' A successful pick sets the flag, so the whole transaction is
                                    ' committed at the end even if a later pick fails.
                                    If doUnderline(TrAct, ent_act.ObjectId) Then
                                        bOnlySingleUsedForImplied = True
                                    Else
                                        TORTERIOMessaging.MessageAdd2("Fehler bei Unterstreichung aufgetreten", Nothing, MsgTypes.All, False, Nothing)
                                        Exit Do
                                    End If
                                Else
                                    '-- wenn null dann ESC oder return usw.
                                    If ent_act Is Nothing Then
                                        '-- kein Fehler wegen enter oder so, dann kein Abbruch
                                        Exit Do
                                    Else
                                        '-- eine Fehlermeldung
                                        TORTERIOAcConn.AcSendMessage("Falscher Objekttyp gewählt (zulässig: Text, MText, Attribut)", True, False, True)
                                    End If

                                End If

                            Catch ex As Exception
                                ' An exception for one pick is recorded and the loop goes on with
                                ' the next prompt instead of ending the command.
                                TORTERIOMessaging.MessageAdd2("Fehler bei Unterstreichung aufgetreten", ex, MsgTypes.All, False, Nothing)
                            End Try

                        Loop

                    End If

                    ' If nothing was underlined, Finally disposes the transaction without Commit,
                    ' which rolls it back. The screen is refreshed only after a commit.
                    If bOnlySingleUsedForImplied Then
                        TrAct.Commit()
                        DocAct.Editor.UpdateScreen()
                    End If

                End If

            Catch ex As Exception
                MessageAdd2("Unbekannter Fehler aufgetreten:", ex, MsgTypes.All, False, Nothing)
            Finally
                If Not TrAct Is Nothing Then
                    TrAct.Dispose()
                    TrAct = Nothing
                End If
                If Not DocLock Is Nothing Then
                    DocLock.Dispose()
                    DocLock = Nothing
                End If
            End Try

            ' Messages added during the run are shown; defaults were already saved at the start.
            If MessagesLastID(MsgTypes.All) > LastMsg Then
                MessagesShow(LastMsg, MsgTypes.All, Nothing, False, False, False)
            End If

        End Function

#End Region

#Region "Funktionen"

        ''' <summary>
        ''' Persists the double-underline choice; an error while saving becomes a message.
        ''' </summary>
        Public Function saveAsDefaults() As Boolean

            Dim iReturn As New Boolean

            Dim DoSave As Boolean = False
            Try

                My.Settings.HMapAG_TextUnderline_Double = pTextUnderlineDouble

                My.Settings.Save()

            Catch ex As Exception
                MessageAdd2("Fehler beim Speichern der Vorgabewerte", ex, MsgTypes.All, False, Nothing)
            End Try

        End Function

        ''' <summary>
        ''' Same behaviour as in the scale command: the grid shows this instance unless only the
        ''' name is refreshed.
        ''' </summary>
        Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean, Optional ByVal NewBlockName As String = "") As Boolean

            If updateCommandNameOnly = False Then
                pPG.SelectedObject = Me
            End If
            setCommandName()

        End Function

        ''' <summary>
        ''' Draws the underline or underlines for one object inside the caller's transaction. For
        ''' each kind the method copies the text, removes the rotation from the copy and takes the
        ''' copy's axis-aligned extents. It builds a horizontal line along their bottom edge, moves
        ''' it down by a fraction of the text height, then rotates it back by the original angle.
        ''' Returns False only for an invalid or erased ID; empty texts, multiline attributes and
        ''' other types return True without drawing.
        ''' </summary>
        Private Function doUnderline(ByRef TrAct As Transaction, ByVal ObjID As ObjectId) As Boolean
            Dim iReturn As New Boolean
            iReturn = True

            If ObjID.IsValid AndAlso Not ObjID.IsErased Then

                Dim TextEnt_as_Entity As Entity = TrAct.GetObject(ObjID, OpenMode.ForRead)
                ' The new lines go into the record named by the text's BlockId, so a text nested
                ' in a block definition gets its lines inside that definition. The record is
                ' opened for write even when nothing ends up drawn.
                Dim TextOwner As BlockTableRecord = TrAct.GetObject(TextEnt_as_Entity.BlockId, OpenMode.ForWrite)

                If ObjID.ObjectClass.DxfName = "TEXT" Then
                    Dim TextEnt As DBText = TextEnt_as_Entity
                    If Not String.IsNullOrEmpty(TextEnt.TextString) Then
                        '-- nur wenn der Text nicht leer ist ...

                        Dim TmpText_for_calc As DBText = TextEnt.Clone
                        ' With rotation 0, the copy's GeometricExtents span its own width, and
                        ' MinPoint.Y gives the bottom edge. The copy is never added to the
                        ' database and is disposed below.
                        TmpText_for_calc.Rotation = 0

                        Dim ExtTmp As Extents3d = TmpText_for_calc.GeometricExtents
                        ' Z is forced to 0, so the line lies at elevation 0 even when the text
                        ' does not.
                        Dim newLn As Line = New Line(New Point3d(ExtTmp.MinPoint.X, ExtTmp.MinPoint.Y, 0), New Point3d(ExtTmp.MaxPoint.X, ExtTmp.MinPoint.Y, 0))
                        newLn.LayerId = TextEnt.LayerId
                        ' The offset below the extents is 0.15 × Height, e.g. 0.375 for height
                        ' 2.5. The second line uses 0.3 × Height, which is 0.75 for the same text.
                        newLn.TransformBy(Matrix3d.Displacement(New Vector3d(0, -TextEnt.Height * 0.15, 0)))
                        ' Turns the line back to the text's angle around
                        ' getTextPositionPoint2(TextEnt). The displacement comes first so that
                        ' "down" is measured in the unrotated text direction.
                        newLn.TransformBy(Matrix3d.Rotation(TextEnt.Rotation, Vector3d.ZAxis, TORTERIOAcTools.getTextPositionPoint2(TextEnt)))

                        TextOwner.AppendEntity(newLn)
                        TrAct.AddNewlyCreatedDBObject(newLn, True)
                        newLn.Draw()

                        ' The second line starts from the same extents and only the offset
                        ' differs, so both lines have the same length.
                        If pTextUnderlineDouble Then
                            Dim newLn2 As Line = New Line(New Point3d(ExtTmp.MinPoint.X, ExtTmp.MinPoint.Y, 0), New Point3d(ExtTmp.MaxPoint.X, ExtTmp.MinPoint.Y, 0))
                            newLn2.LayerId = TextEnt.LayerId
                            newLn2.TransformBy(Matrix3d.Displacement(New Vector3d(0, -TextEnt.Height * 0.3, 0)))
                            newLn2.TransformBy(Matrix3d.Rotation(TextEnt.Rotation, Vector3d.ZAxis, TORTERIOAcTools.getTextPositionPoint2(TextEnt)))

                            TextOwner.AppendEntity(newLn2)
                            TrAct.AddNewlyCreatedDBObject(newLn2, True)
                            newLn2.Draw()
                        End If

                        TmpText_for_calc.Dispose()
                        TmpText_for_calc = Nothing

                    End If

                ElseIf ObjID.ObjectClass.DxfName = "MTEXT" Then
                    Dim TextEnt As MText = TextEnt_as_Entity
                    If Not String.IsNullOrEmpty(TextEnt.Text) Then
                        '-- nur wenn der Text nicht leer ist ...

                        Dim TmpText_for_calc As MText = TextEnt.Clone
                        ' The copy is turned back to 0 about Location, and the finished line is
                        ' later rotated back about the same Location, so both rotations share one
                        ' pivot.
                        TmpText_for_calc.TransformBy(Matrix3d.Rotation(-TextEnt.Rotation, Vector3d.ZAxis, TextEnt.Location))

                        Dim ExtTmp As Extents3d = TmpText_for_calc.GeometricExtents
                        Dim newLn As Line = New Line(New Point3d(ExtTmp.MinPoint.X, ExtTmp.MinPoint.Y, 0), New Point3d(ExtTmp.MaxPoint.X, ExtTmp.MinPoint.Y, 0))
                        newLn.LayerId = TextEnt.LayerId
                        ' The offsets use TextHeight, the character height, so for multi-line
                        ' MText the distance below the lowest extents does not grow with the
                        ' number of lines.
                        newLn.TransformBy(Matrix3d.Displacement(New Vector3d(0, -TextEnt.TextHeight * 0.15, 0)))
                        newLn.TransformBy(Matrix3d.Rotation(TextEnt.Rotation, Vector3d.ZAxis, TextEnt.Location))

                        TextOwner.AppendEntity(newLn)
                        TrAct.AddNewlyCreatedDBObject(newLn, True)
                        newLn.Draw()

                        If pTextUnderlineDouble Then
                            Dim newLn2 As Line = New Line(New Point3d(ExtTmp.MinPoint.X, ExtTmp.MinPoint.Y, 0), New Point3d(ExtTmp.MaxPoint.X, ExtTmp.MinPoint.Y, 0))
                            newLn2.LayerId = TextEnt.LayerId
                            newLn2.TransformBy(Matrix3d.Displacement(New Vector3d(0, -TextEnt.TextHeight * 0.3, 0)))
                            newLn2.TransformBy(Matrix3d.Rotation(TextEnt.Rotation, Vector3d.ZAxis, TextEnt.Location))

                            TextOwner.AppendEntity(newLn2)
                            TrAct.AddNewlyCreatedDBObject(newLn2, True)
                            newLn2.Draw()
                        End If

                        TmpText_for_calc.Dispose()
                        TmpText_for_calc = Nothing

                    End If

                ElseIf ObjID.ObjectClass.DxfName = "ATTRIB" Then

                    Dim TextEnt As AttributeReference = TextEnt_as_Entity

                    ' Multiline attributes are only reported on the command line. The method still
                    ' returns True, so the caller carries on.
                    If TextEnt.IsMTextAttribute Then
                        TORTERIOAcConn.AcSendMessage("Mehrzeilige Attribute (noch) nicht unterstützt.", True, False, True)
                    Else
                        Dim Text_lesbar As AttributeReference = TextEnt.Clone
                        ' This is the same rotation-free copy as for DBText, here of a single-line
                        ' attribute, and the same offsets and pivot helper follow.
                        Text_lesbar.Rotation = 0

                        Dim ExtTmp As Extents3d = Text_lesbar.GeometricExtents
                        Dim newLn As Line = New Line(New Point3d(ExtTmp.MinPoint.X, ExtTmp.MinPoint.Y, 0), New Point3d(ExtTmp.MaxPoint.X, ExtTmp.MinPoint.Y, 0))
                        newLn.LayerId = TextEnt.LayerId
                        newLn.TransformBy(Matrix3d.Displacement(New Vector3d(0, -TextEnt.Height * 0.15, 0)))
                        newLn.TransformBy(Matrix3d.Rotation(TextEnt.Rotation, Vector3d.ZAxis, TORTERIOAcTools.getTextPositionPoint2(TextEnt)))

                        TextOwner.AppendEntity(newLn)
                        TrAct.AddNewlyCreatedDBObject(newLn, True)
                        newLn.Draw()

                        If pTextUnderlineDouble Then
                            Dim newLn2 As Line = New Line(New Point3d(ExtTmp.MinPoint.X, ExtTmp.MinPoint.Y, 0), New Point3d(ExtTmp.MaxPoint.X, ExtTmp.MinPoint.Y, 0))
                            newLn2.LayerId = TextEnt.LayerId
                            newLn2.TransformBy(Matrix3d.Displacement(New Vector3d(0, -TextEnt.Height * 0.3, 0)))
                            newLn2.TransformBy(Matrix3d.Rotation(TextEnt.Rotation, Vector3d.ZAxis, TORTERIOAcTools.getTextPositionPoint2(TextEnt)))

                            TextOwner.AppendEntity(newLn2)
                            TrAct.AddNewlyCreatedDBObject(newLn2, True)
                            newLn2.Draw()
                        End If

                        Text_lesbar.Dispose()
                        Text_lesbar = Nothing

                    End If

                Else
                End If

            Else
                ' This is the only case reported to the caller as a failure.
                iReturn = False
            End If

            Return iReturn

        End Function

#End Region

    End Class
#End Region

#Region "        -------------- Klasse AGTextLesbar             --------------------      "
    Partial Public Class AGTextLesbar : Inherits HMapClassBaseAG

#Region "Constructor"

        ''' <summary>
        ''' Command name that both constructors hand to the base class.
        ''' </summary>
        Private Const thisCommandName As String = "AG_TEXTLESBAR"

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)
            MyBase.New(PG, TxtBox, thisCommandName)
        End Sub

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, ByVal calledFrom As ValueSource)
            MyBase.New(PG, TxtBox, thisCommandName, calledFrom)
        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' A read-only entry that gives the property grid something to show, telling the user there
        ''' is nothing to set and that the command starts with 'Start / OK'.
        ''' </summary>
        <System.ComponentModel.DisplayName("Info"),
         System.ComponentModel.Description("Keine Eigenschaften / Klick auf 'Start / OK'"),
         System.ComponentModel.Category("Info")>
        Public ReadOnly Property Info As String
            Get
                Return "Keine Eigenschaften / Klick auf 'Start / OK'"
            End Get
        End Property

#End Region

    End Class
#End Region

End Class
