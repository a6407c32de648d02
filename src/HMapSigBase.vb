Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Partial Public Class HMapObjects

    ''' <summary>
    ''' Base of the signatures (slope, wall, fence, stairs): one or two border curves and the
    ''' generated signature lines (block references). Every entity of a signature carries XData
    ''' under the signature's Key: 1071 SigEntityType (Border1, Border2, SubEnt) and 1070 (1 border, 2 line).
    ''' </summary>
    Public MustInherit Class HMapSigBase
        Inherits HMapObjectBase

        Public Enum SigEntityType
            Border1 = 1
            Border2 = 2
            SubEnt = 3
        End Enum

        Public Enum CalcTypes
            Schichtlinie = 0
            Fallinie = 1
            variabel = 4
        End Enum

        Public Enum LenTypes
            constant = 0
            Abstand = 1
        End Enum

        Protected Friend pBorderObjID1 As ObjectId = ObjectId.Null
        Protected Friend pBorderObjID2 As ObjectId = ObjectId.Null
        Protected Friend pSigLines As ObjectIdCollection
        Protected Friend pCalcType As Integer = 0
        Protected Friend pSigDist As Double = 0.0
        Protected Friend pSigDist2 As Double = 0.0

        Public Sub New(ByRef ParentClassType As Type)
            MyBase.New(ParentClassType)
            pSigLines = New ObjectIdCollection
        End Sub

        Public Sub New(ByRef ParentClassType As Type, ByRef ObjID As ObjectId, ByVal Key As String)
            MyBase.New(ParentClassType, ObjID, Key)
            pSigLines = New ObjectIdCollection
        End Sub

        Public Overrides Sub myFinalize()
            If pSigLines IsNot Nothing Then pSigLines.Clear()
            MyBase.myFinalize()
        End Sub

        ''' <summary>
        ''' Collects the borders and signature lines by the Key's XData. Returns True when the first
        ''' border and at least one signature line are found.
        ''' </summary>
        Public Overrides Function getAllGeom(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByVal ReInit As Boolean) As Boolean
            If Not ReInit AndAlso pBorderObjID1.IsValid AndAlso pSigLines IsNot Nothing AndAlso pSigLines.Count > 0 Then Return True
            pBorderObjID1 = ObjectId.Null
            pBorderObjID2 = ObjectId.Null
            pSigLines = New ObjectIdCollection
            If String.IsNullOrEmpty(Key) Then Return False
            For Each id As ObjectId In TORTERIOAcTools.getSelectionObjIDs_ByEEDAppName(AcadDoc.Editor, Key)
                Dim rb As ResultBuffer = TrAct.GetObject(id, OpenMode.ForRead).GetXDataForApplication(Key)
                For Each tv As TypedValue In rb
                    If tv.TypeCode = DxfCode.ExtendedDataInteger32 Then
                        Select Case CInt(tv.Value)
                            Case SigEntityType.Border1 : pBorderObjID1 = id
                            Case SigEntityType.Border2 : pBorderObjID2 = id
                            Case SigEntityType.SubEnt : pSigLines.Add(id)
                        End Select
                        Exit For
                    End If
                Next
            Next
            If Not pObjID.IsValid Then pObjID = pBorderObjID1
            Return pBorderObjID1.IsValid AndAlso pSigLines.Count > 0
        End Function

        ''' <summary>Erases the generated signature lines (those found by the Key when none are known yet).</summary>
        Protected Function deleteSigLines(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As Boolean
            Try
                If (pSigLines Is Nothing OrElse pSigLines.Count = 0) AndAlso Not String.IsNullOrEmpty(Key) Then
                    Dim b1 As ObjectId = pBorderObjID1, b2 As ObjectId = pBorderObjID2
                    getAllGeom(TrAct, AcadDoc, True)
                    pBorderObjID1 = b1 : pBorderObjID2 = b2
                End If
                If pSigLines IsNot Nothing Then
                    For Each id As ObjectId In pSigLines
                        If id.IsValid AndAlso Not id.IsErased Then TrAct.GetObject(id, OpenMode.ForWrite).Erase()
                    Next
                    pSigLines.Clear()
                End If
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>True when one of the ObjIDs is a border of the signature.</summary>
        Public Function isBorderIncluded(ByRef ObjIDs As ObjectIdCollection) As Boolean
            If ObjIDs Is Nothing Then Return False
            Return (pBorderObjID1.IsValid AndAlso ObjIDs.Contains(pBorderObjID1)) OrElse (pBorderObjID2.IsValid AndAlso ObjIDs.Contains(pBorderObjID2))
        End Function

        ''' <summary>
        ''' Dissolves the signature: the borders and lines lose their signature XData; the lines
        ''' are erased when EraseSigLines is set.
        ''' </summary>
        Public Overrides Function explodeSig(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByVal EraseSigLines As Boolean) As Boolean
            If Not getAllGeom(TrAct, AcadDoc, False) AndAlso Not pBorderObjID1.IsValid Then Return False
            removeXData(TrAct, pBorderObjID1, Key)
            removeXData(TrAct, pBorderObjID2, Key)
            For Each id As ObjectId In pSigLines
                If EraseSigLines Then
                    TrAct.GetObject(id, OpenMode.ForWrite).Erase()
                Else
                    removeXData(TrAct, id, Key)
                    removeXData(TrAct, id, HMapSig_XDataAppName)
                End If
            Next
            Return True
        End Function

        ''' <summary>True for a value &gt; 0; otherwise a hint and False (the property keeps its value).</summary>
        Protected Shared Function isPositiveValue(ByVal value As Double) As Boolean
            If value <= 0.0 Then
                MsgBox("Wert unzulässig, muss > 0.0 sein", vbOKOnly, "HMap-Hinweis")
                Return False
            End If
            Return True
        End Function

        ''' <summary>Block name filter of all signature blocks (see CreateBlockName).</summary>
        Public Shared Function getBlockNamesToSelect() As String
            Return String.Join(",", {HMapSigBoesch_XDataAppName, HMapSigMauer_XDataAppName, HMapSigZaun_XDataAppName, HMapSigTreppe_XDataAppName}.Select(Function(p) p & HMapSig_Sep & "*"))
        End Function

        Public Shared Function CreateSigKey(ByVal Prefix As String, ByVal HandleHex As String) As String
            Return Prefix & HMapSig_Sep & HandleHex
        End Function

        ''' <summary>Name of a signature's block definition: one per border and scale.</summary>
        Public Shared Function CreateBlockName(ByVal Prefix As String, ByVal HandleHex As String, ByVal Scale As Double) As String
            Return Prefix & HMapSig_Sep & HandleHex & HMapSig_Sep & CLng(Scale * 1000).ToString
        End Function

        ''' <summary>
        ''' Returns the block definition Name open for write: a new one, or the existing one emptied
        ''' when ReplaceExisting is set.
        ''' </summary>
        Public Shared Function createBlockDef(ByRef TrAct As Transaction, ByRef Db As Database, ByVal Name As String, ByVal Units As UnitsValue, ByVal BasePoint As Object, ByVal ReplaceExisting As Boolean) As BlockTableRecord
            Dim bt As BlockTable = CType(TrAct.GetObject(Db.BlockTableId, OpenMode.ForRead), BlockTable)
            Dim btr As BlockTableRecord
            If bt.Has(Name) Then
                btr = CType(TrAct.GetObject(bt(Name), OpenMode.ForWrite), BlockTableRecord)
                If ReplaceExisting Then
                    For Each id As ObjectId In btr
                        TrAct.GetObject(id, OpenMode.ForWrite).Erase()
                    Next
                End If
            Else
                btr = New BlockTableRecord With {.Name = Name, .Units = Units}
                If Not bt.IsWriteEnabled Then bt.UpgradeOpen()
                bt.Add(btr)
                TrAct.AddNewlyCreatedDBObject(btr, True)
            End If
            If TypeOf BasePoint Is Point3d Then btr.Origin = CType(BasePoint, Point3d)
            Return btr
        End Function

    End Class

End Class
