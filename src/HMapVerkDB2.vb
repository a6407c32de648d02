Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOTools

' Verkehrsdatenbank, Version 2: Verkehrsobjekte der Zeichnung (Mast/Befestigung, Betrachtung/Mastsicht,
' Verkehrszeichen, Bodenmarkierungen), ihre Verweislinien und die Einstellungen der Schnittstelle.
' Die Objekte werden an Blocknamen und Attributen erkannt:
'   Mast           AL_AL_MAST*  bzw. nur Attribut MAST_ID
'   Betrachtung    Attribut MASTSICHT_ID (ohne $BLINSLINE_MASTSICHT)
'   Verkehrszeichen Attribut $BLINSLINE_MASTSICHT;* (dazu MAST_ID, MASTSICHT_ID, DB_ID, DB_IDSTR)
'   Bodenmarkierung XData "HMapSig" (HMapVerkehrLinie/-Flaeche) bzw. Textblock mit Attribut TEXTSPLIT
' Die Position des Attributs $BLINSLINE_<Eltern>;n ist der Endpunkt der Verweislinie (Lage des Elternobjekts).
Namespace HMapVerkDB2

    ''' <summary>Einstellungen der Verkehrsdatenbank-Schnittstelle (Login aus den Valis-Verbindungseinstellungen).</summary>
    Public Class VerkehrConfig
        ''' <summary>Maßstabsfaktor der Verkehrssymbole (absolut, nicht mit dem Planmaßstab multipliziert)</summary>
        Public Shared ScaleVZ As Double = 1.0
        ''' <summary>Ordner der benutzerdefinierten Bodenmarkierungen (DWG je BlockName2D); "" = keiner</summary>
        Public Shared DirectoryUserBM As String = ""
        Public Shared DBConn_UserName As String = ""
        Public Shared DBConn_UserPWD As String = ""
        Public Shared DBConn_ConnectionString As String = ""
        ''' <summary>Symbolordner (von VerkehrObjFunctions.init)</summary>
        Friend Shared SymbolPaths As New List(Of String)
        ''' <summary>Blockname (ohne Endung) -> Dateiname der Verkehrssymbole</summary>
        Friend Shared SymbolFiles As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        ''' <summary>Blockname der Masten, die neu aus der Datenbank gezeichnet werden</summary>
        Public Const BlockName_Mast As String = "AL_AL_Mast_allgemein"
        Public Const BlockName_Betrachtung As String = "VT_VZ_MASTSICHT"
        ''' <summary>Endung der Graustufen-Variante eines Symbols (Ordner SW), z.B. VT_VZ_A01 / VT_VZ_A01_SW</summary>
        Public Const GreySuffix As String = "_SW"
    End Class

#Region "Verkehrsobjekte"

    ''' <summary>Ein Verkehrsobjekt der Zeichnung (Block oder Bodenmarkierung).</summary>
    Public Class VerkehrObj_Base

        Public Enum GreyState
            unknown = -1
            isColor = 0
            isGrey = 1
        End Enum

        Protected pGeomObjID As ObjectId
        Protected pBlockName As String = ""
        Protected pLayerName As String = ""
        Protected pPosition As Point3d
        Protected pRotation As Double
        Protected pScale As Double = 1.0
        Protected pAtts As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Protected pAttPos As New Dictionary(Of String, Point3d)(StringComparer.OrdinalIgnoreCase)

        Public Sub New(ByVal GeomObjID As ObjectId)
            pGeomObjID = GeomObjID
        End Sub

        ''' <summary>Liest Blockname, Lage und Attribute des Blocks (Werte zum Zeitpunkt von getObjectsFromDWG).</summary>
        Friend Sub New(ByVal TrAct As Transaction, ByVal BlRef As BlockReference)
            Me.New(BlRef.ObjectId)
            pBlockName = TORTERIOAcTools.getBlockName(TrAct, BlRef, True)
            pLayerName = BlRef.Layer
            pPosition = BlRef.Position
            pRotation = BlRef.Rotation
            pScale = BlRef.ScaleFactors.X
            If BlRef.AttributeCollection IsNot Nothing Then
                For Each attID As ObjectId In BlRef.AttributeCollection
                    Dim att As AttributeReference = TryCast(TrAct.GetObject(attID, OpenMode.ForRead), AttributeReference)
                    If att IsNot Nothing AndAlso Not att.IsErased AndAlso Not pAtts.ContainsKey(att.Tag) Then
                        pAtts.Add(att.Tag, att.TextString)
                        pAttPos.Add(att.Tag, att.Position)
                    End If
                Next
            End If
        End Sub

        Public ReadOnly Property GeomObjID As ObjectId
            Get
                Return pGeomObjID
            End Get
        End Property
        Public ReadOnly Property BlockName As String
            Get
                Return pBlockName
            End Get
        End Property
        Public ReadOnly Property LayerName As String
            Get
                Return pLayerName
            End Get
        End Property
        Public ReadOnly Property Position As Point3d
            Get
                Return pPosition
            End Get
        End Property
        Public ReadOnly Property Rotation As Double
            Get
                Return pRotation
            End Get
        End Property
        Public ReadOnly Property Scale As Double
            Get
                Return pScale
            End Get
        End Property

        ''' <summary>Attributwert (Tag ohne Groß-/Kleinschreibung), "" wenn nicht vorhanden</summary>
        Public Function AttValue(ByVal Tag As String) As String
            Dim v As String = Nothing
            If pAtts.TryGetValue(Tag, v) Then Return If(v, "").Trim
            Return ""
        End Function
        ''' <summary>Lage des ersten Attributs, dessen Tag (groß) dem Like-Muster entspricht</summary>
        Public Function AttPositionLike(ByVal TagPattern As String, ByRef Pos As Point3d) As Boolean
            For Each kv In pAttPos
                If kv.Key.ToUpper Like TagPattern.ToUpper Then
                    Pos = kv.Value
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>ID in der Datenbank: MAST_ID beim Mast, MASTSICHT_ID bei der Betrachtung, DB_ID beim VZ</summary>
        Public Overridable ReadOnly Property ID As String
            Get
                Return ""
            End Get
        End Property

        Public Overridable ReadOnly Property isTypeBM As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>isGrey: Block der Graustufen-Variante (Endung _SW); isColor: es gibt eine Graustufen-Variante; sonst unknown</summary>
        Public ReadOnly Property isGreySymbol2D As GreyState
            Get
                If pBlockName = "" Then Return GreyState.unknown
                If pBlockName.ToUpper.EndsWith(VerkehrConfig.GreySuffix) AndAlso VerkehrConfig.SymbolFiles.ContainsKey(pBlockName.Substring(0, pBlockName.Length - VerkehrConfig.GreySuffix.Length)) Then Return GreyState.isGrey
                If VerkehrConfig.SymbolFiles.ContainsKey(pBlockName & VerkehrConfig.GreySuffix) Then Return GreyState.isColor
                Return GreyState.unknown
            End Get
        End Property

        Public Function convertToColor2D(ByVal AcadDoc As Document, ByVal TrAct As Transaction, ByVal SymbolDir As String, ByVal AppsPath As String, ByVal Redraw As Boolean) As Boolean
            If isGreySymbol2D <> GreyState.isGrey Then Return False
            Return replaceBlock(AcadDoc, TrAct, pBlockName.Substring(0, pBlockName.Length - VerkehrConfig.GreySuffix.Length), Redraw)
        End Function

        Public Function convertToGrey2D(ByVal AcadDoc As Document, ByVal TrAct As Transaction, ByVal SymbolDir As String, ByVal AppsPath As String, ByVal Redraw As Boolean) As Boolean
            If isGreySymbol2D <> GreyState.isColor Then Return False
            Return replaceBlock(AcadDoc, TrAct, pBlockName & VerkehrConfig.GreySuffix, Redraw)
        End Function

        ''' <summary>
        ''' Ersetzt den Block durch das Symbol NewBlockName (gleiche Lage, Drehung, Skalierung, Layer); Attributwerte und
        ''' die Lage der Verweislinien-Attribute werden übernommen, die Verweislinien neu gezeichnet.
        ''' </summary>
        Private Function replaceBlock(ByVal AcadDoc As Document, ByVal TrAct As Transaction, ByVal NewBlockName As String, ByVal Redraw As Boolean) As Boolean
            Dim fileName As String = Nothing
            If Not VerkehrConfig.SymbolFiles.TryGetValue(NewBlockName, fileName) Then Return False
            Dim oldRef As BlockReference = TryCast(TrAct.GetObject(pGeomObjID, OpenMode.ForWrite), BlockReference)
            If oldRef Is Nothing Then Return False
            Dim ms As BlockTableRecord = TrAct.GetObject(oldRef.OwnerId, OpenMode.ForWrite)
            Dim newID As ObjectId = TORTERIOAcTools.BlockRefInsert(TrAct, AcadDoc, ms, fileName, oldRef.Position, oldRef.LayerId, oldRef.ScaleFactors, oldRef.Rotation, True)
            If Not newID.IsValid Then Return False
            Dim newRef As BlockReference = TrAct.GetObject(newID, OpenMode.ForWrite)
            For Each attID As ObjectId In newRef.AttributeCollection
                Dim att As AttributeReference = TrAct.GetObject(attID, OpenMode.ForWrite)
                If pAtts.ContainsKey(att.Tag) Then
                    att.TextString = pAtts(att.Tag)
                    If att.Tag.ToUpper Like "$BLINSLINE_*" Then TORTERIOAcTools.setPositionPoint(att, pAttPos(att.Tag))
                End If
            Next
            VerkehrObjFunctions.deleteVerweisLinien(TrAct, ms, oldRef.Handle)
            oldRef.Erase(True)
            pGeomObjID = newID
            pBlockName = NewBlockName
            For Each attID As ObjectId In newRef.AttributeCollection
                Dim att As AttributeReference = TrAct.GetObject(attID, OpenMode.ForWrite)
                If att.Tag.ToUpper Like "$BLINSLINE_*" Then VerkehrObjFunctions.updateVerweisLinie(AcadDoc, TrAct, ms, newRef, att, Redraw)
            Next
            Return True
        End Function

        ''' <summary>Das Elternobjekt des Typs T: nach ID (Attribut IdTag), sonst (ByIDOnly = False) nach der Lage des Verweislinien-Attributs.</summary>
        Protected Function findParent(Of T As VerkehrObj_Base)(ByVal Objs As VerkehrObjects, ByVal IdTag As String, ByVal LineTagPattern As String, ByVal ByIDOnly As Boolean) As T
            Dim id As String = AttValue(IdTag)
            If id <> "" Then
                Dim founds() As VerkehrObj_Base = Objs.getVerkehrObject_ByID(GetType(T), id, False)
                If founds.Length = 1 Then Return DirectCast(founds(0), T)
            End If
            If ByIDOnly Then Return Nothing
            Dim linePos As Point3d
            If Not AttPositionLike(LineTagPattern, linePos) OrElse linePos.DistanceTo(pPosition) < 0.000001 Then Return Nothing
            For Each o As VerkehrObj_Base In Objs.VerkehrObjArr
                If TypeOf o Is T AndAlso o.Position.DistanceTo(linePos) <= 0.01 Then Return DirectCast(o, T)
            Next
            Return Nothing
        End Function

        Public Overrides Function ToString() As String
            Return String.Format("{0} '{1}' Handle &h{2} ID '{3}'", Me.GetType.Name, pBlockName, Hex(pGeomObjID.Handle.Value), ID)
        End Function

    End Class

    ''' <summary>Mast / Befestigung (Attribut MAST_ID)</summary>
    Public Class VerkehrObj_Mast
        Inherits VerkehrObj_Base
        Friend Sub New(ByVal TrAct As Transaction, ByVal BlRef As BlockReference)
            MyBase.New(TrAct, BlRef)
        End Sub
        Public Overrides ReadOnly Property ID As String
            Get
                Return AttValue("MAST_ID")
            End Get
        End Property
    End Class

    ''' <summary>Betrachtung / Mastsicht (Attribute MAST_ID, MASTSICHT_ID, Verweislinie $BLINSLINE_MAST)</summary>
    Public Class VerkehrObj_Betrachtung
        Inherits VerkehrObj_Base
        Friend Sub New(ByVal TrAct As Transaction, ByVal BlRef As BlockReference)
            MyBase.New(TrAct, BlRef)
        End Sub
        Public Overrides ReadOnly Property ID As String
            Get
                Return AttValue("MASTSICHT_ID")
            End Get
        End Property
        ''' <summary>Mast der Betrachtung (nach MAST_ID; ohne eindeutige ID nach der Verweislinie, wenn ByIDOnly = False)</summary>
        Public Function getParentObj(ByVal TrAct As Transaction, ByVal Objs As VerkehrObjects, ByVal ByIDOnly As Boolean) As VerkehrObj_Mast
            Return findParent(Of VerkehrObj_Mast)(Objs, "MAST_ID", "$BLINSLINE_MAST;*", ByIDOnly)
        End Function
    End Class

    ''' <summary>Verkehrszeichen (Attribute MAST_ID, MASTSICHT_ID, DB_ID, DB_IDSTR, Verweislinien $BLINSLINE_MAST/_MASTSICHT)</summary>
    Public Class VerkehrObj_VZ
        Inherits VerkehrObj_Base
        Friend Sub New(ByVal TrAct As Transaction, ByVal BlRef As BlockReference)
            MyBase.New(TrAct, BlRef)
        End Sub
        Public Overrides ReadOnly Property ID As String
            Get
                Return AttValue("DB_ID")
            End Get
        End Property
        ''' <summary>Betrachtung des Zeichens (nach MASTSICHT_ID; sonst nach der Verweislinie, wenn ByIDOnly = False)</summary>
        Public Function getParentObj(ByVal TrAct As Transaction, ByVal Objs As VerkehrObjects, ByVal ByIDOnly As Boolean) As VerkehrObj_Betrachtung
            Return findParent(Of VerkehrObj_Betrachtung)(Objs, "MASTSICHT_ID", "$BLINSLINE_MASTSICHT;*", ByIDOnly)
        End Function
    End Class

    ''' <summary>
    ''' Bodenmarkierung (Linie/Fläche aus HMapVerkLinie/HMapVerkFlaeche): alle Elemente mit demselben Schlüssel
    ''' (XData-App = HMapInternalBMGroupID) bilden eine Markierung.
    ''' </summary>
    Public Class VerkehrObj_BMBase
        Inherits VerkehrObj_Base

        Protected pGroupID As String = ""
        Protected pTypeID As String = ""

        Public Sub New(ByVal GeomObjID As ObjectId, ByVal GroupID As String, ByVal TypeID As String, ByVal LayerName As String)
            MyBase.New(GeomObjID)
            pGroupID = GroupID
            pTypeID = TypeID
            pLayerName = LayerName
        End Sub
        Friend Sub New(ByVal TrAct As Transaction, ByVal BlRef As BlockReference)
            MyBase.New(TrAct, BlRef)
            pGroupID = Hex(BlRef.Handle.Value)
        End Sub

        Public Overrides ReadOnly Property isTypeBM As Boolean
            Get
                Return True
            End Get
        End Property
        Public ReadOnly Property HMapInternalBMGroupID As String
            Get
                Return pGroupID
            End Get
        End Property
        Public ReadOnly Property TypeID As String
            Get
                Return pTypeID
            End Get
        End Property
        ''' <summary>Name des Blocks der Markierung ("BM_<Typ>_<Schlüssel>"; beim Textblock dessen Name)</summary>
        Public Overridable ReadOnly Property BlockName2D As String
            Get
                Return ("BM_" & pTypeID & "_" & pGroupID.Replace("$", "_")).ToUpper
            End Get
        End Property

        ''' <summary>
        ''' Wandelt die Markierung in einen Block BlockName2D um: alle Elemente mit dem Schlüssel werden in die
        ''' Blockdefinition kopiert (Basispunkt = Start des Grundelements) und durch eine Blockreferenz auf dem Layer der
        ''' Markierung ersetzt; der Schlüssel bleibt als XData an der Referenz. Liegt DirectoryUserBM vor, wird der Block dort
        ''' als Zeichnung BlockName2D.DWG gesichert. Rückgabe: Id der Blockreferenz (Null bei Fehler).
        ''' </summary>
        Public Overridable Function convertBMtoBlock(ByVal Ed As Editor) As ObjectId
            Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument
            Dim result As ObjectId = ObjectId.Null
            Using docLock As DocumentLock = doc.LockDocument
                Using tr As Transaction = doc.TransactionManager.StartTransaction
                    Try
                        Dim ids As ObjectIdCollection = TORTERIOAcTools.getSelectionObjIDs_ByEEDAppName(Ed, pGroupID)
                        If ids Is Nothing OrElse ids.Count = 0 Then Return result
                        Dim bt As BlockTable = tr.GetObject(doc.Database.BlockTableId, OpenMode.ForWrite)
                        If bt.Has(BlockName2D) Then
                            TORTERIOMessaging.MessageAdd("Block '" & BlockName2D & "' existiert bereits", "TORTERIO.HMap.HMapVerkDB2.VerkehrObj_BMBase.convertBMtoBlock", Nothing, TORTERIOMessaging.MsgTypes.WarningCAD, False, Nothing)
                            Return result
                        End If
                        Dim basePnt As Point3d = Point3d.Origin
                        Dim baseCurve As Curve = TryCast(tr.GetObject(pGeomObjID, OpenMode.ForRead), Curve)
                        If baseCurve IsNot Nothing Then basePnt = baseCurve.StartPoint
                        Dim btr As New BlockTableRecord
                        btr.Name = BlockName2D
                        btr.Origin = Point3d.Origin
                        Dim btrID As ObjectId = bt.Add(btr)
                        tr.AddNewlyCreatedDBObject(btr, True)
                        Dim toOrigin As Matrix3d = Matrix3d.Displacement(Point3d.Origin - basePnt)
                        Dim layerID As ObjectId = ObjectId.Null
                        For Each id As ObjectId In ids
                            Dim ent As Entity = TryCast(tr.GetObject(id, OpenMode.ForWrite), Entity)
                            If ent Is Nothing OrElse ent.IsErased Then Continue For
                            ' nur die Darstellung (Rolle SubEnt) kommt in den Block; Grundelemente werden mit gelöscht
                            If isDisplayEntity(ent) Then
                                If layerID.IsNull Then layerID = ent.LayerId
                                Dim copy As Entity = ent.GetTransformedCopy(toOrigin)
                                btr.AppendEntity(copy)
                                tr.AddNewlyCreatedDBObject(copy, True)
                                ' ein Satz nur mit dem App-Namen löscht die XData dieser App
                                copy.XData = New ResultBuffer(New TypedValue(1001, pGroupID))
                                copy.XData = New ResultBuffer(New TypedValue(1001, "HMapSig"))
                            End If
                            ent.Erase(True)
                        Next
                        Dim ms As BlockTableRecord = TORTERIOAcTools.getModelSpace(tr, doc.Database, OpenMode.ForWrite)
                        Dim br As New BlockReference(basePnt, btrID)
                        If Not layerID.IsNull Then br.LayerId = layerID
                        result = ms.AppendEntity(br)
                        tr.AddNewlyCreatedDBObject(br, True)
                        br.XData = New ResultBuffer(New TypedValue(1001, "HMapSig"), New TypedValue(1000, pGroupID), New TypedValue(1000, "HMapVerkehrBlock"), New TypedValue(1000, pTypeID))
                        tr.Commit()
                    Catch ex As System.Exception
                        TORTERIOMessaging.MessageAdd("Bodenmarkierung konnte nicht in Block umgewandelt werden (" & pGroupID & ")", "TORTERIO.HMap.HMapVerkDB2.VerkehrObj_BMBase.convertBMtoBlock", ex, TORTERIOMessaging.MsgTypes.WarningCAD, False, Nothing)
                        result = ObjectId.Null
                    End Try
                End Using
            End Using
            Return result
        End Function

        Private Function isDisplayEntity(ByVal Ent As Entity) As Boolean
            If Ent.XData Is Nothing Then Return False
            Dim a As TypedValue() = Ent.XData.AsArray
            For k As Integer = 0 To a.Length - 2
                If a(k).TypeCode = 1001 AndAlso CStr(a(k).Value) = pGroupID Then Return CInt(a(k + 1).Value) = HMapObjects.HMapVerkBase.VerkEntityType.SubEnt
            Next
            Return False
        End Function
    End Class

    ''' <summary>Bodenmarkierungstext (Block mit Attribut TEXTSPLIT); schon ein Block, die Umwandlung gibt ihn zurück.</summary>
    Public Class VerkehrObj_BMPoint
        Inherits VerkehrObj_BMBase
        Friend Sub New(ByVal TrAct As Transaction, ByVal BlRef As BlockReference)
            MyBase.New(TrAct, BlRef)
            pTypeID = CInt(HMapObjects.HMapVerkPunkt.HMapVerkehrPointType.BodenMarkText).ToString
        End Sub
        Public Overrides ReadOnly Property BlockName2D As String
            Get
                Return pBlockName
            End Get
        End Property
        Public Overrides Function convertBMtoBlock(ByVal Ed As Editor) As ObjectId
            Return pGeomObjID
        End Function
    End Class

    ''' <summary>Liste der Verkehrsobjekte einer Zeichnung</summary>
    Public Class VerkehrObjects
        Private ReadOnly pList As New List(Of VerkehrObj_Base)

        Public Function Count() As Integer
            Return pList.Count
        End Function
        Public ReadOnly Property VerkehrObjArr As VerkehrObj_Base()
            Get
                Return pList.ToArray
            End Get
        End Property
        Public Sub Add(ByVal Obj As VerkehrObj_Base)
            pList.Add(Obj)
        End Sub

        ''' <summary>
        ''' Alle Objekte des Typs ObjType (oder abgeleitet) mit der ID (Mast: MAST_ID, Betrachtung: MASTSICHT_ID, VZ: DB_ID).
        ''' IgnoreCase: Groß-/Kleinschreibung der ID ohne Bedeutung. Leere ID: Nothing; sonst ein (evtl. leeres) Array.
        ''' </summary>
        Public Function getVerkehrObject_ByID(ByVal ObjType As Type, ByVal ID As String, ByVal IgnoreCase As Boolean) As VerkehrObj_Base()
            If ID Is Nothing OrElse ID.Trim = "" Then Return Nothing
            Dim cmp As StringComparison = If(IgnoreCase, StringComparison.OrdinalIgnoreCase, StringComparison.Ordinal)
            Return pList.Where(Function(o) ObjType.IsInstanceOfType(o) AndAlso String.Equals(o.ID, ID.Trim, cmp)).ToArray
        End Function
    End Class

#End Region

    ''' <summary>Basis der Zeichnungsdokumente mit Datenbankanbindung (Valis-Dokument): die Verbindungsfunktionen von ValisDbConnect.</summary>
    Public Class HMapVerkDBDocument
        Inherits ValisDbConnect
    End Class

End Namespace
