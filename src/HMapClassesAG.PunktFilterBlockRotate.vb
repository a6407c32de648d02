' Implements three point/block commands for the active AutoCAD drawing as nested classes of
' HMapClassesAG, each bound to a PropertyGrid that edits its fields. AGPunktFilter collects HMap
' symbols, keeps those that pass its layer, block-name, point-number and elevation tests, and
' hands their ids to the editor as the implied (pick-first) selection. AGBlockRotate takes that
' implied selection or prompts for blocks, then turns the whole block, only its attributes, or
' only its rotation value inside one committed transaction. AGBlockScale holds a scale factor and
' a relative flag loaded from My.Settings. In both commands, the message ID noted at start decides
' afterwards whether messages are shown or the grid values are saved as defaults.
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOStringLib

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

Imports TORTERIO.Database.HMapVerkDB
Imports TORTERIO.HMap.HMapObjects

Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing.Design
Imports System.Windows.Forms
Imports System.Windows.Forms.Design

Partial Public Class HMapClassesAG

#Region "Filter-Funktionen"
    Partial Public Class AGPunktFilter
        Inherits HMapClassBaseAG

        ''' <summary>
        ''' Reads the drawing only: the transaction is never committed and is discarded in Finally,
        ''' so the sole visible effect is the new implied selection in the editor.
        ''' </summary>
        Public Function startCommand() As Boolean

            ' Compared against MessagesLastID() after the Try block, so any message added during
            ' this run, including plain notices, counts as a problem for this run.
            Dim tmpLastMsgID As Long = MessagesLastID()
            Dim AcCADDoc As Autodesk.AutoCAD.ApplicationServices.Document = Nothing
            Dim AcCADDocLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = Nothing
            Dim AcCADTrans As Autodesk.AutoCAD.DatabaseServices.Transaction = Nothing

            Try
                AcCADDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
                If AcCADDoc.Database IsNot Nothing Then
                    ' The document lock is taken before the transaction starts, and Finally
                    ' releases them in reverse order: the transaction first, then the lock.
                    AcCADDocLock = AcCADDoc.LockDocument()
                    '__Start lokale Transaktion
                    AcCADTrans = AcCADDoc.Database.TransactionManager.StartTransaction()


                    ' Both bounds go through PnrToSortStr, and the range test below compares these
                    ' strings with each symbol's PNrSortStr using string ordering, not numeric
                    ' ordering.
                    Dim filterPNRfrom As String = HMapObjects.HMapBlock.PnrToSortStr(pPNRfrom)
                    Dim filterPNRto As String = HMapObjects.HMapBlock.PnrToSortStr(pPNRto)
                    Dim filterELEVfrom As Double = pELEVfrom
                    Dim filterELEVto As Double = pELEVto
                    ' Equal bounds switch a filter off instead of meaning a one-value range. With
                    ' from = to = 100, every point number passes, and the same holds for
                    ' elevations.
                    Dim useFilterPNR As Boolean = (pPNRfrom <> pPNRto)
                    Dim useFilterELEV As Boolean = (pELEVfrom <> pELEVto)
                    Dim filterLayer As String = pLayerNameFilter
                    ' A blank or whitespace-only pattern becomes "*", which skips the layer test
                    ' entirely. The block-name pattern below is handled the same way.
                    If String.IsNullOrWhiteSpace(filterLayer) Then filterLayer = "*"
                    Dim filterBlock As String = pBlockNameFilter
                    If String.IsNullOrWhiteSpace(filterBlock) Then filterBlock = "*"

                    Dim ObjIDcoll As New ObjectIdCollection

                    Dim ObjCollHMapSymbols As Collection = HMapSymbols.getPointsCollection(AcCADTrans)
                    If ObjCollHMapSymbols IsNot Nothing AndAlso ObjCollHMapSymbols.Count > 0 Then
                        For Each hMapSymbol As HMapObjects.HMapBlock In ObjCollHMapSymbols
                            ' Called for each symbol with the same open transaction before any of
                            ' its properties are read by the tests below.
                            hMapSymbol.getCacheData(AcCADTrans)

                            Dim filterPass As Boolean = True

                            ' The tests form a chain guarded by filterPass, so each test only runs
                            ' while every earlier one has passed.
                            If filterPass AndAlso filterLayer <> "*" Then
                                filterPass = stringMatches(hMapSymbol.LayerName, filterLayer)
                            End If
                            If filterPass AndAlso filterBlock <> "*" Then
                                filterPass = stringMatches(hMapSymbol.BlockName, filterBlock)
                            End If
                            If filterPass AndAlso useFilterPNR Then

                                Dim symSortStr As String = hMapSymbol.PNrSortStr
                                ' Both bounds are inclusive, so symbols whose sort string equals
                                ' filterPNRfrom or filterPNRto are kept.
                                filterPass = ((symSortStr >= filterPNRfrom) AndAlso (symSortStr <= filterPNRto))
                            End If
                            If filterPass Then
                                ' Symbols without an elevation (includes_HOEHE false) are not
                                ' rejected here. With a range of 10 to 20, such a symbol passes
                                ' even if its PntZ is 25.
                                If useFilterELEV = True AndAlso hMapSymbol.includes_HOEHE Then
                                    filterPass = (hMapSymbol.PntZ >= filterELEVfrom) AndAlso (hMapSymbol.PntZ <= filterELEVto)
                                Else
                                    '__keine ELEV bzw nicht aktiver Filter
                                End If
                            End If

                            If filterPass Then ObjIDcoll.Add(hMapSymbol.ObjID)
                        Next
                    Else
                        ' Adding this message also stops saveAsDefaults from running at the end of
                        ' the method.
                        MessageAdd2("Keine HMap-Symbole für Filter in der aktuellen DWG gefunden")
                    End If


                    If ObjIDcoll.Count > 0 Then
                        ' The array's upper bound is Count - 1, so it holds exactly the collected
                        ' ids. SetImpliedSelection makes them the pick-first set, which
                        ' AGBlockRotate.startCommand reads through SelectImplied.
                        Dim tmpSelectionSetArray(ObjIDcoll.Count - 1) As Autodesk.AutoCAD.DatabaseServices.ObjectId
                        ObjIDcoll.CopyTo(tmpSelectionSetArray, 0)
                        'Falls nicht aktualisiert, Pick-Vorauswahl ausführen (AcGetSelectionSet())
                        AcCADDoc.Editor.SetImpliedSelection(tmpSelectionSetArray)
                    End If

                    ' Runs even when nothing matched, so an earlier implied selection is left as
                    ' it was.
                    AcCADDoc.Editor.UpdateScreen()

                End If
            Catch ex As Exception
                ' Turning the exception into a message makes the check after Finally show it and
                ' skip saving defaults.
                MessageAdd2("Unbekannter Fehler aufgetreten:", ex)
            Finally
                ' Disposing the transaction without Commit aborts it. Since the filter only reads,
                ' nothing is lost.
                If AcCADTrans IsNot Nothing Then
                    AcCADTrans.Dispose()
                    AcCADTrans = Nothing
                End If
                If AcCADDocLock IsNot Nothing Then
                    AcCADDocLock.Dispose()
                    AcCADDocLock = Nothing
                End If
            End Try

            ' Defaults are saved only when the run produced no messages at all. An error, or the
            ' "no symbols" notice, keeps the previous settings.
            If MessagesLastID() > tmpLastMsgID Then
                'Hinweise oder Fehlermeldungen angefallen, Anzeige:
                MessagesShow(tmpLastMsgID)
            Else
                '__Rahmenbedingungen für Hinweis ob Funktion 'ordnungsgemäß' durchgeführt wurde
                '__soweit keine Meldungen => speichern Inhalte PG
                saveAsDefaults()
            End If
        End Function
        ''' <summary>
        ''' Copies all six filter fields into My.Settings and persists them. The constructors of the
        ''' sibling classes shown here read their own settings back the same way.
        ''' </summary>
        Public Function saveAsDefaults() As Boolean
            Dim retVal As Boolean = False
            Try
                My.Settings.HMapAG_PointFilter_PNRfrom = pPNRfrom
                My.Settings.HMapAG_PointFilter_PNRto = pPNRto
                My.Settings.HMapAG_PointFilter_ELEVfrom = pELEVfrom
                My.Settings.HMapAG_PointFilter_ELEVto = pELEVto
                My.Settings.HMapAG_PointFilter_LayerNameFilter = pLayerNameFilter
                My.Settings.HMapAG_PointFilter_BlockNameFilter = pBlockNameFilter

                My.Settings.Save()
            Catch ex As Exception
                MessageAdd2("Fehler beim Speichern der Vorgabewerte", ex)
            End Try
        End Function
        '------------------- PropertyGrid Zuweisungen --------------
        Public Overrides Function setPropertyGridContent(updateCommandNameOnly As Boolean, _
                                                         Optional NewBlockName As String = "") As Boolean
            ' With updateCommandNameOnly set, the grid keeps its current object and only the
            ' command name is refreshed.
            If updateCommandNameOnly = False Then
                pPG.SelectedObject = Me
            End If

            setCommandName() '__Update auf Property-Grid
        End Function
        '------------------- Hilfs-Funktionen --------------
        Private Function stringMatches(ByRef Str1 As String, Str2 As String) As Boolean
            Dim retVal As Boolean = False
            ' Wildcard matching uses VB Like on upper-cased copies, so "hp_*" matches "HP_12".
            ' Without * or ?, the test is an exact case-insensitive comparison, so other Like
            ' pattern characters such as # are taken literally.
            If Str2.Contains("*") OrElse Str2.Contains("?") Then
                retVal = Str1.ToUpper Like Str2.ToUpper
            Else
                retVal = (Str1.ToUpper = Str2.ToUpper)
            End If
            Return retVal
        End Function
    End Class
#End Region

#Region "Block-Rotate"
    ''' <summary>
    ''' Rotates block references with settings edited in the PropertyGrid. The angle is in degrees
    ''' and is converted to radians per block in startCommand.
    ''' </summary>
    Public Class AGBlockRotate
        Inherits HMapClassBaseAG

        ''' <summary>
        ''' Passed to the base constructor as this command's name.
        ''' </summary>
        Private Const thisCommandName As String = "AG_BLOCKROTATE"

        Private pRotAngleDeg As Double
        Private pRotAngleIsRelative As Boolean
        ''' <summary>
        ''' Holds one of the keys "Block", "AttOnly" or "SymbOnly" supplied by RotateTypeConverter.
        ''' Any other value matches no Case in startCommand, so the blocks are left unchanged.
        ''' </summary>
        Private pRotType As String

        ''' <summary>
        ''' Both constructors load the last saved angle, relative flag and rotation type from
        ''' My.Settings. They differ only in passing calledFrom to the base.
        ''' </summary>
        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)
            MyBase.New(PG, TxtBox, thisCommandName)
            pRotAngleDeg = My.Settings.HMapAG_BlockRotate_AngleDeg
            pRotAngleIsRelative = My.Settings.HMapAG_BlockRotate_AngleIsRelative
            pRotType = My.Settings.HMapAG_BlockRotate_RotType
        End Sub
        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, ByVal calledFrom As HMapClassesAG.ValueSource)
            MyBase.New(PG, TxtBox, thisCommandName, calledFrom)
            pRotAngleDeg = My.Settings.HMapAG_BlockRotate_AngleDeg
            pRotAngleIsRelative = My.Settings.HMapAG_BlockRotate_AngleIsRelative
            pRotType = My.Settings.HMapAG_BlockRotate_RotType
        End Sub

        ''' <summary>
        ''' The AcGetAngleConverter editor lets the user show the angle in the drawing instead of
        ''' typing it. It returns the angle in degrees.
        ''' </summary>
        <DisplayName("Winkel"), _
        Description("Drehwinkel (Angabe in Grad/360 basiert)"), _
        Category("Punkt-/Block-Drehen"), _
        Editor(GetType(AcGetAngleConverter), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property RotAngleDeg() As Double
            Get
                RotAngleDeg = pRotAngleDeg
            End Get
            Set(ByVal Value As Double)
                pRotAngleDeg = Value
            End Set
        End Property
        ''' <summary>
        ''' Controls how startCommand turns the stored degrees into a target angle and a delta.
        ''' </summary>
        <DisplayName("Winkel ist Relativangabe"), _
         Description("Drehwinkel ist 'relativ' zu aktueller Drehung (weitergedreht um obige Angabe) oder 'absolut' ... Block bekommt diesen Winkel zugewiesen."), _
         Category("Punkt-/Block-Drehen")> _
        Public Property RotAngleIsRelativ() As Boolean
            Get
                RotAngleIsRelativ = pRotAngleIsRelative
            End Get
            Set(ByVal Value As Boolean)
                pRotAngleIsRelative = Value
            End Set
        End Property
        ''' <summary>
        ''' The converter shows German labels in the grid while this property stores the internal
        ''' key.
        ''' </summary>
        <DisplayName("Drehung-Typ"), _
         Description("Drehung-Typ Auswahl (ganze Block, nur Attribute, nur Symbol)"), _
         Category("Punkt-/Block-Drehen"), TypeConverterAttribute(GetType(RotateTypeConverter))> _
        Public Property RotType() As String
            Get
                RotType = pRotType
            End Get
            Set(ByVal Value As String)
                pRotType = Value
            End Set
        End Property


        '------------------- Klassen-spezifische Funtions --------------
        Public Function startCommand() As Boolean

            ' Noted before any selection or change, so a selection failure also counts as a
            ' message and prevents saving defaults.
            Dim tmpLastMsgID As Long = MessagesLastID()

            Dim AcCADDoc As Autodesk.AutoCAD.ApplicationServices.Document = Nothing
            Dim AcCADDocLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = Nothing
            Dim AcCADTrans As Autodesk.AutoCAD.DatabaseServices.Transaction = Nothing

            Try
                AcCADDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
                If AcCADDoc.Database IsNot Nothing Then
                    '__Selection auswerten
                    Dim ObjIDcoll As New ObjectIdCollection

                    ' A pick-first set, for example one left by AGPunktFilter, is used without
                    ' prompting. The prompt below only appears when none of the implied objects is
                    ' a usable block reference.
                    Dim tmpPickSelection As PromptSelectionResult = AcCADDoc.Editor.SelectImplied()
                    If tmpPickSelection IsNot Nothing AndAlso tmpPickSelection.Value IsNot Nothing AndAlso _
                                                                        tmpPickSelection.Value.GetObjectIds().Length > 0 Then
                        For Each ObjID As ObjectId In tmpPickSelection.Value.GetObjectIds()
                            ' Only valid, non-erased objects whose DXF name is INSERT are kept,
                            ' which is what lets the later DirectCast to BlockReference succeed.
                            If ObjID.IsValid AndAlso ObjID.IsErased = False _
                                                  AndAlso ObjID.ObjectClass.DxfName = "INSERT" Then
                                ObjIDcoll.Add(ObjID)
                            End If
                        Next
                    End If

                    If ObjIDcoll.Count <= 0 Then
                        ' Moves focus to AutoCAD before the interactive prompt. The returned ids
                        ' are filtered again with the same INSERT test.
                        TORTERIOAcadConn.TORTERIOAcConn.AcSetFocus()
                        Dim tmpSelSet As SelectionSet = TORTERIOAcadConn.TORTERIOAcTools.getSelectionSet_ByObjectType(AcCADDoc.Editor, "INSERT", _
                                                                            "*", True, True, "Blöcke für Drehung wählen: ")
                        If tmpSelSet IsNot Nothing AndAlso tmpSelSet.GetObjectIds().Length > 0 Then
                            For Each ObjID As ObjectId In tmpSelSet.GetObjectIds()
                                If ObjID.IsValid AndAlso ObjID.IsErased = False _
                                                      AndAlso ObjID.ObjectClass.DxfName = "INSERT" Then
                                    ObjIDcoll.Add(ObjID)
                                End If
                            Next
                        End If
                    End If

                    If ObjIDcoll.Count > 0 Then
                        TORTERIOAcadConn.TORTERIOAcConn.AcSetFocus()
                        ' The lock and transaction are only taken when at least one block was
                        ' collected, so prompting happens without a document lock.
                        AcCADDocLock = AcCADDoc.LockDocument()

                        '__Start lokale Transaktion
                        AcCADTrans = AcCADDoc.Database.TransactionManager.StartTransaction()

                        For Each ObjID As ObjectId In ObjIDcoll
                            ' Each block reference is opened ForWrite because every rotation type
                            ' below modifies either it or its attributes.
                            Dim acBlref As BlockReference = DirectCast(AcCADTrans.GetObject(ObjID, OpenMode.ForWrite), BlockReference)

                            Dim rotationAngle_Rad As Double = 0.0
                            Dim RotationDelta_Rad As Double = 0.0
                            ' Relative mode: rotation 0.5 rad plus 90° gives a target of 2.0708
                            ' and a delta of 1.5708. Absolute mode: 90° gives a target of 1.5708
                            ' and a delta of 1.0708. Only AttOnly uses the delta.
                            If pRotAngleIsRelative Then
                                rotationAngle_Rad = acBlref.Rotation + (pRotAngleDeg / 180.0 * Math.PI)
                                RotationDelta_Rad = rotationAngle_Rad - acBlref.Rotation
                            Else
                                rotationAngle_Rad = (pRotAngleDeg / 180.0 * Math.PI)
                                RotationDelta_Rad = rotationAngle_Rad - acBlref.Rotation
                            End If

                            Select Case pRotType
                                Case "Block"
                                    ' Delegates to the shared helper with the absolute target
                                    ' angle. How attributes follow is decided inside
                                    ' BlockRefRotation.
                                    TORTERIOAcTools.BlockRefRotation(AcCADTrans, acBlref, rotationAngle_Rad)

                                Case "AttOnly"
                                    If acBlref.AttributeCollection IsNot Nothing AndAlso acBlref.AttributeCollection.Count > 0 Then
                                        ' The attributes are turned by the delta around the
                                        ' insertion point in the block's normal plane, and the
                                        ' block's own Rotation stays unchanged. In absolute mode,
                                        ' this rotates them by the same amount the block would
                                        ' have needed to reach the target.
                                        Dim tmpMatrix As Matrix3d = Matrix3d.Rotation(RotationDelta_Rad, acBlref.Normal, acBlref.Position)
                                        For Each attID As ObjectId In acBlref.AttributeCollection
                                            If attID.IsValid AndAlso Not attID.IsErased Then
                                                Dim tmpAttRef As AttributeReference = DirectCast(AcCADTrans.GetObject(attID, OpenMode.ForWrite), AttributeReference)
                                                tmpAttRef.TransformBy(tmpMatrix)
                                            End If
                                        Next
                                    End If
                                Case "SymbOnly"
                                    ' Only the block's Rotation property is set. The attribute
                                    ' references are separate entities not transformed here, so
                                    ' they keep their position and angle.
                                    acBlref.Rotation = rotationAngle_Rad
                            End Select
                        Next

                        ' A single Commit covers all blocks. If any block throws, Commit is
                        ' skipped and disposing the transaction aborts every change made in this
                        ' run.
                        AcCADTrans.Commit()

                        AcCADDoc.Editor.UpdateScreen()
                    End If
                End If

            Catch ex As Exception
                MessageAdd2("Unbekannter Fehler aufgetreten:", ex)
            Finally
                If AcCADTrans IsNot Nothing Then
                    AcCADTrans.Dispose()
                    AcCADTrans = Nothing
                End If
                If AcCADDocLock IsNot Nothing Then
                    AcCADDocLock.Dispose()
                    AcCADDocLock = Nothing
                End If
            End Try

            ' Same rule as in the filter: any new message shows the messages and skips saving the
            ' grid values.
            If MessagesLastID() > tmpLastMsgID Then
                'Hinweise oder Fehlermeldungen angefallen, Anzeige:
                MessagesShow(tmpLastMsgID)
            Else
                '__Rahmenbedingungen für Hinweis ob Funktion 'ordnungsgemäß' durchgeführt wurde
                '__soweit keine Meldungen => speichern Inhalte PG
                saveAsDefaults()
            End If
        End Function
        ''' <summary>
        ''' Persists angle, relative flag and rotation type, which the constructors read back on the
        ''' next run.
        ''' </summary>
        Public Function saveAsDefaults() As Boolean
            Dim retVal As Boolean = False
            Try
                My.Settings.HMapAG_BlockRotate_AngleDeg = pRotAngleDeg
                My.Settings.HMapAG_BlockRotate_AngleIsRelative = pRotAngleIsRelative
                My.Settings.HMapAG_BlockRotate_RotType = pRotType

                My.Settings.Save()
            Catch ex As Exception
                MessageAdd2("Fehler beim Speichern der Vorgabewerte", ex)
            End Try
        End Function
        '------------------- PropertyGrid Zuweisungen --------------
        Public Overrides Function setPropertyGridContent(updateCommandNameOnly As Boolean, _
                                                         Optional NewBlockName As String = "") As Boolean
            If updateCommandNameOnly = False Then
                pPG.SelectedObject = Me
            End If

            setCommandName() '__Update auf Property-Grid
        End Function
#Region "UI Type Editors"

        ''' <summary>
        ''' A modal grid editor: clicking the property's button prompts for an angle in the drawing,
        ''' and EditValue returns it in degrees.
        ''' </summary>
        Public Class AcGetAngleConverter
            Inherits UITypeEditor

            Public Overloads Overrides Function GetEditStyle(ByVal Context As ITypeDescriptorContext) As UITypeEditorEditStyle
                Return UITypeEditorEditStyle.Modal
            End Function

            Public Overloads Overrides Function EditValue(ByVal Context As ITypeDescriptorContext, ByVal Provider As IServiceProvider, ByVal Value As Object) As Object
                Dim retVal As Double = CType(Value, Double)
                Try
                    ' If the grid offers no editor service, or the prompt is cancelled, the
                    ' incoming value is returned unchanged.
                    Dim edSvc As IWindowsFormsEditorService = DirectCast(Provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)
                    If Not edSvc Is Nothing Then
                        '__AcGetAngle() is the AutoCAD function for insert box with 'arrow' to choose angle
                        Dim AcCADDoc As Autodesk.AutoCAD.ApplicationServices.Document = Nothing
                        Try
                            TORTERIOAcadConn.TORTERIOAcConn.AcSetFocus()
                            AcCADDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
                            ' GetAngle returns radians. The UCS X-axis angle and the drawing's
                            ' Angbase are then added before converting to degrees. Picking 30°
                            ' with UCS = WCS and Angbase 0 gives 0.5236 rad, which becomes 30.
                            Dim tmpResult As PromptDoubleResult = AcCADDoc.Editor.GetAngle("Winkel zeigen: ")
                            If tmpResult.Status = Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then
                                Dim viewDirAngle As Double = AcCADDoc.Editor.GetCurrentView().ViewDirection.AngleOnPlane(New Autodesk.AutoCAD.Geometry.Plane())
                                ' Measures the UCS X axis on a default Plane(), which is the world
                                ' XY plane through the origin.
                                Dim WCStoUCSangle As Double = AcCADDoc.Editor.CurrentUserCoordinateSystem.CoordinateSystem3d.Xaxis.AngleOnPlane(New Autodesk.AutoCAD.Geometry.Plane())
                                Dim angbase As Double = AcCADDoc.Database.Angbase
                                retVal = (tmpResult.Value + WCStoUCSangle + angbase) * 180.0 / Math.PI
                            End If
                        Catch ex As Exception
                        End Try
                    End If
                Catch
                    ' Any failure outside the inner Try falls back to the value the grid passed
                    ' in.
                    retVal = CType(Value, Double)
                End Try
                Return retVal
            End Function

        End Class

        ''' <summary>
        ''' Maps internal keys to display labels by array index, so pValuesToUse and pValuesToShow
        ''' must keep the same length and order.
        ''' </summary>
        Public Class RotateTypeConverter
            Inherits StringConverter

            Private pValuesToUse() As String = {"Block", _
                                                "AttOnly", _
                                                "SymbOnly"}
            Private pValuesToShow() As String = {"Block als ganzes", _
                                                 "nur Attribute", _
                                                 "nur Symbol"}

            Private pColl As Microsoft.VisualBasic.Collection

            Public Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
                Return True
            End Function
            ''' <summary>
            ''' Exclusive standard values make the grid offer a drop-down only, with no free text
            ''' entry.
            ''' </summary>
            Public Overrides Function GetStandardValuesExclusive(ByVal context As ITypeDescriptorContext) As Boolean
                Return True
            End Function
            Public Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As StandardValuesCollection
                Return New StandardValuesCollection(pValuesToUse)
            End Function
            ''' <summary>
            ''' Converts a shown label to its key, for example "nur Attribute" to "AttOnly". Text
            ''' matching no label falls back to "Block".
            ''' </summary>
            Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As Globalization.CultureInfo, ByVal value As Object) As Object
                Dim valOut As String = "Block"
                Dim foundIt As Boolean = False
                For iLoop = pValuesToUse.GetLowerBound(0) To pValuesToUse.GetUpperBound(0)
                    If pValuesToShow(iLoop) = CStr(value) Then
                        valOut = pValuesToUse(iLoop).ToString()
                        foundIt = True
                        Exit For
                    End If
                Next
                Return valOut
            End Function
            ''' <summary>
            ''' Converts a key to its label regardless of destinationType. An unknown key yields an
            ''' empty string.
            ''' </summary>
            Public Overrides Function ConvertTo(context As ITypeDescriptorContext, culture As System.Globalization.CultureInfo, value As Object, ByVal destinationType As Type) As Object
                Dim valOut As String = ""
                Dim foundIt As Boolean = False
                For iLoop = pValuesToUse.GetLowerBound(0) To pValuesToUse.GetUpperBound(0)
                    If pValuesToUse(iLoop) = value Then
                        valOut = pValuesToShow(iLoop)
                        foundIt = True
                        Exit For
                    End If
                Next
                Return valOut
            End Function

        End Class
#End Region
    End Class
#End Region

#Region "Block-Scale"
    Partial Public Class AGBlockScale
        Inherits HMapClassBaseAG

        ''' <summary>
        ''' Passed to the base constructor as this command's name.
        ''' </summary>
        Private Const thisCommandName As String = "AG_BLOCKSCALE"

        Private pScaleFactor As Double
        Private pScaleFactorIsRelative As Boolean

        ''' <summary>
        ''' Both constructors prefill the scale factor and relative flag from My.Settings. The
        ''' second one also passes calledFrom to the base.
        ''' </summary>
        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)
            MyBase.New(PG, TxtBox, thisCommandName)
            pScaleFactor = My.Settings.HMapAG_BlockScale_ScaleFactor
            pScaleFactorIsRelative = My.Settings.HMapAG_BlockScale_ScaleFactorIsRelative
        End Sub
        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, ByVal calledFrom As HMapClassesAG.ValueSource)
            MyBase.New(PG, TxtBox, thisCommandName, calledFrom)
            pScaleFactor = My.Settings.HMapAG_BlockScale_ScaleFactor
            pScaleFactorIsRelative = My.Settings.HMapAG_BlockScale_ScaleFactorIsRelative
        End Sub

        <DisplayName("Skalierfaktor"), _
        Description("Skalierfaktor für Block"), _
        Category("Punkt-/Block-Skalieren")> _
        Public Property ScaleFactor() As Double
            Get
                ScaleFactor = pScaleFactor
            End Get
            Set(ByVal Value As Double)
                ' Zero or negative input is refused with a message box and the field keeps its
                ' previous value, so entering 0 while it is 1.5 leaves 1.5.
                If Value <= 0.0 Then
                    MsgBox("Wert 'Skalierfaktor' muss > 0.0 sein")
                Else
                    pScaleFactor = Value
                End If
            End Set
        End Property
        ''' <summary>
        ''' Chooses between multiplying the current scale by the factor (relative) and assigning the
        ''' factor directly (absolute).
        ''' </summary>
        <DisplayName("Skalierfaktor ist Relativangabe"), _
         Description("Skalierfaktor ist 'relativ' zu aktueller Skalierung (Multiplikator) oder 'absolut' ... Block bekommt diesen Skalierfaktor zugewiesen."), _
         Category("Punkt-/Block-Skalieren")> _
        Public Property ScaleFactorIsRelativ() As Boolean
            Get
                ScaleFactorIsRelativ = pScaleFactorIsRelative
            End Get
            Set(ByVal Value As Boolean)
                pScaleFactorIsRelative = Value
            End Set
        End Property

    End Class
#End Region


End Class 'Klasse
