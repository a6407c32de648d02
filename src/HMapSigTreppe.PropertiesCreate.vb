Imports System.ComponentModel
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Interop.Common

Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging

Partial Public Class HMapObjects

    Partial Public Class HMapSigTreppe

        ''' <summary>Abstand der Stufenlinien</summary>
        Protected Friend pDist As Double = 0.0

        ''' <summary>
        ''' Lets a subclass hand its own type to the base constructor instead of HMapSigTreppe.
        ''' </summary>
        Public Sub New(ByRef ParentClassType As Type)
            MyBase.New(ParentClassType)
        End Sub

        ''' <summary>
        ''' createSig uses this constructor with the first edge's ObjectId and a key built from that
        ''' edge's handle.
        ''' </summary>
        Public Sub New(ByVal ObjID As ObjectId, ByVal Key As String)
            MyBase.New(GetType(HMapSigTreppe), ObjID, Key)
        End Sub

#Region "Properties"
        <Browsable(True)>
        <DisplayName("Stufenabstand")>
        <Description("Abstand der Stufenlinien (Zeichnungseinheiten)")>
        <Category("HMapSig-Treppe")>
        Public Property Dist As Double
            Get
                Return pDist
            End Get
            Set(value As Double)
                ' A value that isPositiveValue rejects is ignored without a message, so pDist
                ' keeps its previous value.
                If isPositiveValue(value) Then pDist = value
            End Set
        End Property

        <Browsable(True)>
        <DisplayName("Darstellungstyp")>
        <Description("Stufenlinien entlang Kante 1, Kante 2 oder der Mitte")>
        <Category("HMapSig-Treppe")>
        <TypeConverter(GetType(CalcTypeConverter))>
        Public Property CalcType As Integer
            Get
                Return pCalcType
            End Get
            Set(value As Integer)
                ' The value is stored without a range check; only the type converter limits what
                ' the property grid offers.
                pCalcType = value
            End Set
        End Property
#End Region

#Region "Daten-Repräsentation"
        ''' <summary>Reads type and step distance from the "HMapSig" XData of the first stair line.</summary>
        Public Function getCacheData(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByVal ReInit As Boolean) As Boolean
            getCacheData = False
            ' getAllGeom must fill pSigLines first, because the XData is read from its first
            ' element; a failure there returns False.
            If Not getAllGeom(TrAct, AcadDoc, ReInit) Then Exit Function
            Dim xd As ResultBuffer = getObjectByObjectID(TrAct, pSigLines.Item(0), OpenMode.ForRead).GetXDataForApplication(HMapSig_XDataAppName)
            ' A line without an "HMapSig" record counts as no cache data, and the result stays
            ' False.
            If xd Is Nothing Then Exit Function
            Dim xdArray() As TypedValue = xd.AsArray
            Try
                ' Order as written by saveCacheData: 0 "HMapSig", 1 Key, 2 type name, 3 CalcType, 4 Dist.
                pCalcType = CInt(xdArray(3).Value)
                pDist = CDbl(xdArray(4).Value)
                getCacheData = True
            Catch ex As Exception
                MessageAdd("Daten der Signatur nicht konsistent, Detailinformation Abrufen wurde abgebrochen (SignaturID: '" & Key & "')", "TORTERIO.HMap.HMapObjects.HMapSigTreppe.getCacheData", ex, MsgTypes.All, False, Nothing)
            End Try
        End Function

        ''' <summary>Draws the stair lines anew and writes the signature's XData to borders and lines.</summary>
        Public Function saveCacheData(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As Boolean
            ' If either border id is invalid, the result is True and nothing is drawn or written.
            saveCacheData = True
            If Not pBorderObjID1.IsValid OrElse Not pBorderObjID2.IsValid Then Exit Function
            If Not createSigLines(TrAct, AcadDoc) Then
                MessageAdd("Es konnten keine Signaturlinien generiert werden", "TORTERIO.HMap.HMapObjects.HMapSigTreppe.saveCacheData", Nothing, MsgTypes.All, False, Nothing)
                Return False
            End If
            Try
                ' Border record: the signature key is used as the XData application name, then the
                ' entity role (1071), then a short marker: 1 on borders, 2 on stair lines.
                Dim codes() As Short = {1001, 1071, 1070}
                Dim values() As Object = {Key, SigEntityType.Border1, 1}
                CType(getObjectByObjectID(TrAct, pBorderObjID1, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(codes, values)
                ' The same arrays are reused, so only the role changes between the two borders.
                values(1) = SigEntityType.Border2
                CType(getObjectByObjectID(TrAct, pBorderObjID2, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(codes, values)
                values(1) = SigEntityType.SubEnt : values(2) = 2
                Dim codes2() As Short = {1001, 1000, 1000, 1000, 1040, 1070, 1070}
                ' This "HMapSig" record keeps the order that getCacheData reads back: CalcType at
                ' index 3 and Dist at index 4.
                Dim values2() As Object = {HMapSig_XDataAppName, Key, HMapSigTreppe_XDataAppName, pCalcType.ToString, pDist, 0, 4}
                For Each ID As ObjectId In pSigLines
                    Dim ent As AcadEntity = CType(getObjectByObjectID(TrAct, ID, OpenMode.ForWrite).AcadObject, AcadEntity)
                    ' Each stair line gets two XData records, the key record and the "HMapSig"
                    ' record, written one after the other.
                    ent.SetXData(codes, values)
                    ent.SetXData(codes2, values2)
                Next
            Catch ex As Exception
                MessageAdd("Schreiben der Signatur-Detailinformation wurde abgebrochen (SignaturID: '" & Key & "')", "TORTERIO.HMap.HMapObjects.HMapSigTreppe.saveCacheData", ex, MsgTypes.All, False, Nothing)
                Return False
            End Try
        End Function
#End Region

#Region "Erzeugung"
        ''' <summary>Picks the two stair edges and creates the signature. DefaultsFromSettings: type and distance from the settings.</summary>
        Public Shared Function createSig(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByVal DefaultsFromSettings As Boolean) As HMapSigTreppe
            createSig = Nothing
            Try
                ' A Nothing result from the pick ends the creation without a message, and the
                ' function returns Nothing.
                Dim Crv1 As Curve = selectSingleCurve(TrAct, AcadDoc, vbCr & "Treppenkante 1 wählen: ", OpenMode.ForRead, False)
                If Crv1 Is Nothing Then Exit Try
                Dim Crv2 As Curve = selectSingleCurve(TrAct, AcadDoc, vbCr & "Treppenkante 2 wählen: ", OpenMode.ForRead, False)
                If Crv2 Is Nothing Then Exit Try
                ' Handles are compared so that picking the same curve twice is rejected.
                If Crv1.Handle.Value = Crv2.Handle.Value Then
                    MessageAdd("2 Treppenkanten dürfen nicht das gleiche Element sein", "TORTERIO.HMap.HMapObjects.HMapSigTreppe.CreateSig", Nothing, MsgTypes.All, False, Nothing)
                    Exit Try
                End If
                ' The key is built from the first edge's handle in hex, so a handle value of 675
                ' contributes "2A3".
                Dim MySig As New HMapSigTreppe(Crv1.ObjectId, CreateSigKey(HMapSigTreppe_XDataAppName, Hex(Crv1.Handle.Value)))
                ' Without defaults from the settings, pDist stays 0.0 and pCalcType keeps its
                ' initial value.
                If DefaultsFromSettings AndAlso Not MySig.getDefaults Then Exit Try
                ' Both border ids must be set before saveCacheData, which does nothing when either
                ' is invalid.
                MySig.pBorderObjID1 = Crv1.ObjectId
                MySig.pBorderObjID2 = Crv2.ObjectId
                ' The new signature is returned only if saving succeeded; every other path leaves
                ' Nothing.
                If MySig.saveCacheData(TrAct, AcadDoc) Then createSig = MySig
            Catch ex As Exception
                MessageAdd("Erzeugung der Treppensignatur wurde abgebrochen", "TORTERIO.HMap.HMapObjects.HMapSigTreppe.createSig", ex, MsgTypes.All, False, Nothing)
            End Try
        End Function
#End Region

    End Class

End Class
