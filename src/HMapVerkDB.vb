Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOTools

' Verkehrsdatenbank, Schnittstelle Version 1 (HMapVerk_UseProgVersion = 1): Einstellungen, Login und Gruppierungs-/
' Hintergrundblöcke der Verkehrszeichen. Die Datenbank ist dieselbe wie in Version 2 (HMapVerkDB2.DBConn).
Namespace HMapVerkDB

    ''' <summary>Einstellungen der Schnittstelle (Skalierungen aus UC_HMapConfig.HMapSettings_VerkehrDBInterface).</summary>
    Public Class HMapVerkConfig
        ''' <summary>
        ''' Created lazily by VerkBlockColl and dropped by VerkBlockCollFinalize; Nothing means not
        ''' yet used or already released.
        ''' </summary>
        Private Shared pVerkBlockColl As Collection = Nothing

        ''' <summary>Faktor der Verkehrszeichen (× Maßstab/1000)</summary>
        Public Shared ScaleVZ As Double = 1.0
        ''' <summary>Abfrage aus der Datenbank nur ab Datum QueryDateStr</summary>
        Public Shared QueryByDate As Boolean = False
        Public Shared QueryDateStr As String = ""

        ''' <summary>
        ''' Delegates to the settings interface; nothing is cached here.
        ''' </summary>
        Public Shared Function IsInstalled() As Boolean
            Return UC_HMapConfig.HMapSettings_VerkehrDBInterface.HMapVerkDB_IsInstalled()
        End Function
        ''' <summary>
        ''' Read from the shared settings instance on every access, as is ScaleBetr, so changed
        ''' settings take effect without reloading.
        ''' </summary>
        Public Shared ReadOnly Property ScaleBef As Double
            Get
                Return UC_HMapConfig.HMapSettings_VerkehrDBInterface.SharedRef.ScaleBef
            End Get
        End Property
        Public Shared ReadOnly Property ScaleBetr As Double
            Get
                Return UC_HMapConfig.HMapSettings_VerkehrDBInterface.SharedRef.ScaleBetr
            End Get
        End Property

        ''' <summary>Verkehrssymbole (Dateiname, Schlüssel "TORTERIOKey_" + Blockname groß), gefüllt beim Einlesen der Symbole</summary>
        Public Shared ReadOnly Property VerkBlockColl As Collection
            Get
                ' After VerkBlockCollFinalize the next access creates a new, empty collection, so
                ' callers never get Nothing.
                If pVerkBlockColl Is Nothing Then pVerkBlockColl = New Collection
                Return pVerkBlockColl
            End Get
        End Property
        Public Shared Sub VerkBlockCollFinalize()
            ' Clearing first also empties the collection for any code still holding the old
            ' reference.
            If pVerkBlockColl IsNot Nothing Then pVerkBlockColl.Clear()
            pVerkBlockColl = Nothing
        End Sub
    End Class

    ''' <summary>
    ''' Shared-only front end that forwards connection and symbol handling to HMapVerkDB2.
    ''' </summary>
    Public Class HMapVerkDBMain

        ''' <summary>Funktionen der Schnittstelle</summary>
        Public Enum FeatureCodeEnum
            VZQuery = 1
        End Enum

        ''' <summary>
        ''' Cached symbol folders; an empty array means not yet determined, and
        ''' getHMapVerkehrSymbPaths then fills it from the settings.
        ''' </summary>
        Private Shared pSymbPaths As String() = {}

        ''' <summary>Die Schnittstelle ist eingeschaltet, wenn sie installiert ist.</summary>
        Public Shared ReadOnly Property DllIsEnabled As Boolean
            Get
                ' Installation alone enables the interface; whether a login succeeded is reported
                ' separately by DllIsRunning.
                Return HMapVerkConfig.IsInstalled()
            End Get
        End Property
        ''' <summary>Angemeldet</summary>
        Public Shared ReadOnly Property DllIsRunning As Boolean
            Get
                ' Reflects the login state held by HMapVerkDB2.DBConn.
                Return HMapVerkDB2.DBConn.LoginActive
            End Get
        End Property

        ''' <summary>Symbolordner der Verkehrszeichen (CARLO\CO, CARLO\SW) und der Symbolordner der Einstellungen.</summary>
        Public Shared Function InititalizeValues(ByVal AppsPath As String, ByVal SymbolDir As String, ByVal BoundarySegDist As Double) As Boolean
            ' Collects AppsPath\Symbols\HMap\CARLO\CO and AppsPath\Symbols\HMap\CARLO\SW as roots
            ' for the symbol file scan.
            Dim c As New Collection
            For Each sub1 As String In {"CO", "SW"}
                c.Add(IO.Path.Combine(AppsPath, "Symbols", "HMap", "CARLO", sub1))
            Next
            ' The scan, including all subfolders, runs only while no symbol files are known, so
            ' later calls do not rescan.
            If HMapVerkDB2.VerkehrConfig.SymbolFiles.Count = 0 Then HMapVerkDB2.VerkehrObjFunctions.init(c, FileIO.SearchOption.SearchAllSubDirectories)
            ' Unlike the scan, the folder list is recomputed on every call and replaces the cache;
            ' the function always returns True.
            pSymbPaths = HMapVerkDB2.VerkehrObjFunctions.getSymbolPaths(SymbolDir, AppsPath)
            Return True
        End Function

        Public Shared Function getHMapVerkehrSymbPaths() As String()
            ' Fallback when InititalizeValues has not run: the settings' symbol folder and apps
            ' path are used; an empty result is requested again on the next call.
            If pSymbPaths.Length = 0 Then pSymbPaths = HMapVerkDB2.VerkehrObjFunctions.getSymbolPaths(My.Settings.HMapSymbolDir, My.Settings.TORTERIOAcadAppsPath)
            Return pSymbPaths
        End Function

        Public Shared Function getLoginData() As Boolean
            Return HMapVerkDB2.DBConn.getLoginData()
        End Function
        Public Shared Function Login() As Boolean
            ' Connection string and credentials come from the HMapVerkDB2 configuration, the
            ' symbol folders from the settings.
            Return HMapVerkDB2.DBConn.doLogin(HMapVerkDB2.VerkehrConfig.DBConn_ConnectionString, HMapVerkDB2.VerkehrConfig.DBConn_UserName, HMapVerkDB2.VerkehrConfig.DBConn_UserPWD,
                                              My.Settings.HMapSymbolDir, My.Settings.TORTERIOAcadAppsPath)
        End Function
        Public Shared Sub Logout()
            HMapVerkDB2.DBConn.doLogout()
        End Sub
        ''' <summary>Abmelden; beim Beenden (Closing) auch die Symbolliste freigeben.</summary>
        Public Shared Sub myFinalize(Optional ByVal Closing As Boolean = False)
            ' Logout always runs; the block list is released only when closing, so a plain logout
            ' keeps the loaded symbols.
            Logout()
            If Closing Then HMapVerkConfig.VerkBlockCollFinalize()
        End Sub
    End Class

    Public Class HMapSkatInt
        Public Class BlNames
            ''' <summary>
            ''' Blöcke, die um die Ausdehnung von Verkehrszeichen gelegt werden (Symbole mit Einheitsquadrat 0,0-1,1: Hintergrund
            ''' VT_VZ_VZ00_BackGround, Gruppierung VT_VZ_VZ00_GROUP).
            ''' </summary>
            Public Class BlInsDefItem

                ''' <summary>
                ''' Registered application name under which the handles of a group's signs are
                ''' stored in the group block's XData.
                ''' </summary>
                Private Const XDataApp_Group As String = "HMapVzGroup"
                ''' <summary>
                ''' Default margin in drawing units added on each side of the extents.
                ''' </summary>
                Private Const DefaultMargin As Double = 0.1

                ''' <summary>
                ''' Legt den Block BlockName hinter den Block BlRef: eingefügt auf dessen Ausdehnung (Rand Margin), Layer LayerId.
                ''' ToBottom: in der Zeichenreihenfolge nach hinten.
                ''' </summary>
                Public Shared Function drawExtentsBlRef(ByVal AcadDoc As Document, ByVal TrAct As Transaction, ByVal ModSp As BlockTableRecord, ByVal BlRef As BlockReference,
                                                        ByVal BlockName As String, ByVal LayerId As ObjectId, ByVal ToBottom As Boolean) As BlockReference
                    Dim minP, maxP As Point3d
                    TORTERIOAcTools.getObjectExtents(BlRef, minP, maxP)
                    ' Example: extents (10,20)-(12,21) with margin 0.1 give insertion point
                    ' (9.9,19.9) and scale (2.2,1.2), so the unit-square symbol covers the sign
                    ' plus margin; no attribute values are set.
                    Dim br As BlockReference = insertOnExtents(AcadDoc, TrAct, ModSp, BlockName, minP, maxP, DefaultMargin, LayerId, Nothing)
                    ' Draw order is changed only when the insert succeeded.
                    If br IsNot Nothing AndAlso ToBottom Then moveToBottom(TrAct, ModSp, br.ObjectId)
                    Return br
                End Function

                ''' <summary>
                ''' Nimmt das Verkehrszeichen VzRef in den Gruppierungsblock GrpRef auf; ohne GrpRef wird ein neuer Gruppierungsblock
                ''' BlockName erzeugt. Der Block wird auf die Ausdehnung aller Zeichen der Gruppe gelegt (Rand Margin, -1 = Vorgabe),
                ''' die Zeichen stehen als Handles in seinen XData ("HMapVzGroup"). AttValues: Attributwerte des neuen Blocks.
                ''' Rückgabe: der Gruppierungsblock (Nothing bei Fehler).
                ''' </summary>
                Public Shared Function drawGroupBlRef(ByVal AcadDoc As Document, ByVal TrAct As Transaction, ByVal ModSp As BlockTableRecord, ByVal BlockName As String,
                                                      ByVal VzRef As BlockReference, ByVal GrpRef As BlockReference, ByVal AttValues As Dictionary(Of String, String),
                                                      ByVal Margin As Double, ByVal ToBottom As Boolean) As BlockReference
                    Try
                        ' Any negative margin, including -1, selects the default; 0 is kept.
                        If Margin < 0 Then Margin = DefaultMargin
                        Dim members As New List(Of String)
                        If GrpRef IsNot Nothing AndAlso GrpRef.XData IsNot Nothing Then
                            Dim a As TypedValue() = GrpRef.XData.AsArray
                            Dim inApp As Boolean = False
                            For Each tv As TypedValue In a
                                ' Code 1001 starts an application's section; values after
                                ' "HMapVzGroup" up to the next 1001 are the stored member handles,
                                ' and values of other applications are ignored.
                                If tv.TypeCode = 1001 Then inApp = (CStr(tv.Value) = XDataApp_Group) Else If inApp Then members.Add(CStr(tv.Value))
                            Next
                        End If
                        ' Handles are kept as hex strings; a sign already in the group is not
                        ' added twice.
                        If Not members.Contains(Hex(VzRef.Handle.Value)) Then members.Add(Hex(VzRef.Handle.Value))
                        ' Starting at the largest and smallest doubles lets the first member's
                        ' extents replace these bounds.
                        Dim minP As New Point3d(Double.MaxValue, Double.MaxValue, 0), maxP As New Point3d(Double.MinValue, Double.MinValue, 0)
                        For Each h As String In members
                            ' Handles that no longer resolve, or that belong to erased entities,
                            ' are left out of the extents but stay in the member list written
                            ' below.
                            Dim ent As Entity = TryCast(TORTERIOAcTools.getObjectByHandle(TrAct, AcadDoc.Database, h, OpenMode.ForRead), Entity)
                            If ent Is Nothing OrElse ent.IsErased Then Continue For
                            Dim p1, p2 As Point3d
                            TORTERIOAcTools.getObjectExtents(ent, p1, p2)
                            ' Z is dropped; the group is placed in the XY plane.
                            minP = New Point3d(Math.Min(minP.X, p1.X), Math.Min(minP.Y, p1.Y), 0)
                            maxP = New Point3d(Math.Max(maxP.X, p2.X), Math.Max(maxP.Y, p2.Y), 0)
                        Next
                        If GrpRef IsNot Nothing Then
                            ' Reopened for write, since the passed reference may be open for read
                            ' only.
                            GrpRef = TrAct.GetObject(GrpRef.ObjectId, OpenMode.ForWrite)
                            GrpRef.Position = New Point3d(minP.X - Margin, minP.Y - Margin, 0)
                            ' Rotation is reset because the combined extents are axis-aligned;
                            ' position and scale follow the unit-square rule, e.g. members
                            ' spanning (0,0)-(3,1) with margin 0.1 give position (-0.1,-0.1) and
                            ' scale (3.2,1.2).
                            GrpRef.Rotation = 0
                            GrpRef.ScaleFactors = New Scale3d(maxP.X - minP.X + 2 * Margin, maxP.Y - minP.Y + 2 * Margin, 1)
                        Else
                            ' A new group takes the sign's layer; AttValues are applied only here,
                            ' so an existing group keeps its attributes.
                            GrpRef = insertOnExtents(AcadDoc, TrAct, ModSp, BlockName, minP, maxP, Margin, VzRef.LayerId, AttValues)
                            If GrpRef Is Nothing Then Return Nothing
                        End If
                        ' The application name must be registered in the drawing before XData
                        ' using it can be assigned.
                        HMapValis.VDocument.registerEEDAppNames_ValisDataIndividuell(AcadDoc.Database, TrAct, XDataApp_Group)
                        ' The member list is written back in full: one 1001 entry with the
                        ' application name, then one 1000 string per handle.
                        Dim rb As New ResultBuffer(New TypedValue(1001, XDataApp_Group))
                        For Each h As String In members
                            rb.Add(New TypedValue(1000, h))
                        Next
                        GrpRef.XData = rb
                        ' Moved to the back of the model space draw order so it lies behind the
                        ' signs it groups.
                        If ToBottom Then moveToBottom(TrAct, ModSp, GrpRef.ObjectId)
                        Return GrpRef
                    Catch ex As System.Exception
                        TORTERIOMessaging.MessageAdd("Gruppierungsblock konnte nicht gezeichnet werden", "TORTERIO.HMap.HMapVerkDB.HMapSkatInt.BlNames.BlInsDefItem.drawGroupBlRef", ex, TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
                        Return Nothing
                    End Try
                End Function

                Private Shared Function insertOnExtents(ByVal AcadDoc As Document, ByVal TrAct As Transaction, ByVal ModSp As BlockTableRecord, ByVal BlockName As String,
                                                        ByVal MinP As Point3d, ByVal MaxP As Point3d, ByVal Margin As Double, ByVal LayerId As ObjectId,
                                                        ByVal AttValues As Dictionary(Of String, String)) As BlockReference
                    ' Resolves the block name against the traffic symbol folders; an empty result
                    ' means the block is unknown and is reported.
                    Dim fullName As String = TORTERIOAcTools.BlockNameToFullName(TrAct, AcadDoc, BlockName, HMapVerkDBMain.getHMapVerkehrSymbPaths, True)
                    If String.IsNullOrEmpty(fullName) Then
                        TORTERIOMessaging.MessageAdd("Block '" & BlockName & "' nicht gefunden", "TORTERIO.HMap.HMapVerkDB.HMapSkatInt.BlNames.BlInsDefItem", Nothing, TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
                        Return Nothing
                    End If
                    ' The block is based on a unit square, so scaling by width and height plus
                    ' twice the margin makes it cover the extents with Margin on every side.
                    Dim scl As New Scale3d(MaxP.X - MinP.X + 2 * Margin, MaxP.Y - MinP.Y + 2 * Margin, 1)
                    ' Inserted at the lower-left corner minus the margin, with rotation 0; an
                    ' invalid id means the insert failed.
                    Dim id As ObjectId = TORTERIOAcTools.BlockRefInsert(TrAct, AcadDoc, ModSp, fullName, New Point3d(MinP.X - Margin, MinP.Y - Margin, 0), LayerId, scl, 0.0, True)
                    If Not id.IsValid Then Return Nothing
                    ' Opened for write so attributes can be set here and drawGroupBlRef can assign
                    ' XData to the returned reference.
                    Dim br As BlockReference = TrAct.GetObject(id, OpenMode.ForWrite)
                    If AttValues IsNot Nothing Then
                        For Each kv In AttValues
                            ' Each key of AttValues is set as an attribute value of the new
                            ' reference.
                            TORTERIOAcTools.BlockRefSetAttValue(TrAct, br.AttributeCollection, kv.Key, kv.Value, False, False)
                        Next
                    End If
                    Return br
                End Function

                Private Shared Sub moveToBottom(ByVal TrAct As Transaction, ByVal ModSp As BlockTableRecord, ByVal id As ObjectId)
                    ' The draw order table must be opened for write; MoveToBottom places the block
                    ' behind the other model space entities so it appears as a background.
                    Dim dot As DrawOrderTable = TrAct.GetObject(ModSp.DrawOrderTableId, OpenMode.ForWrite)
                    dot.MoveToBottom(New ObjectIdCollection({id}))
                End Sub
            End Class
        End Class
    End Class

End Namespace
