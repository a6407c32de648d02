' Gathers polylines from three layer patterns in the active AutoCAD drawing and groups them into
' parking-area candidates, then builds an HMapVerkParkplatzFlaeche from each complete group inside
' the caller's transaction. getFlaechen builds the groups in a fixed order. First it makes one
' item per LayGehsteig curve. Next it attaches LayWinkel curves that touch an item's curve ends.
' Last it attaches LayFahrbahn curves that touch an attached LayWinkel curve, so this step depends
' on the previous one. The public entry function then keeps only complete items, passes them on
' and counts the rest.
Imports System.Collections.Generic
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools
Imports TORTERIO.TORTERIOTools


Public Class HMapObjects_ParkFlaechen
    ''' <summary>
    ''' Returns True as soon as at least one item was collected, however many items turn out
    ''' incomplete or fail creation. It returns False when nothing was selected or when any
    ''' exception occurs.
    ''' </summary>
    Public Shared Function HMapVerkehr_findParkFlaechen(ByRef AcadDoc As Document,
                                                     ByRef TrAct As Transaction,
                                                     ByVal DefaultFzgName As String,
                                                     ByVal DefaultFzgAnzahlName As String) As Boolean
        Dim Ret As Boolean = False
        Try

            Dim AcadEditor As Editor = AcadDoc.Editor

            ' getFlaechen returns Nothing when no LayGehsteig curves were found, which is why both
            ' Nothing and an empty list are checked below.
            Dim ColItems As List(Of ParkFlaecheItem) = ParkFlaecheItem.getFlaechen(AcadDoc, TrAct)
            Dim IntCountNotValid As Integer = 0
            If Not ColItems Is Nothing AndAlso ColItems.Count > 0 Then
                For Each oneItem As ParkFlaecheItem In ColItems
                    ' Only items holding all four curves are passed on; incomplete ones are just
                    ' counted.
                    If oneItem.isValid Then
                        If Not oneItem.assignHMapInfos(AcadDoc, TrAct, DefaultFzgName, DefaultFzgAnzahlName) Then

                        End If
                    Else
                        IntCountNotValid += 1
                    End If
                Next
                ' Debug output only, e.g. "2 fehlerhafte Flächen aus gesamt 10" when 2 of 10 items
                ' lacked a curve.
                Debug.Print(IntCountNotValid.ToString & " fehlerhafte Flächen aus gesamt " & ColItems.Count.ToString)
                Ret = True
            Else

            End If
        Catch ex As Exception
            ' The exception is swallowed and logged as a customer message, so Ret stays False.
            TORTERIOMessaging.MessageAdd("Unbekannter Fehler aufgetreten", "TORTERIO.HMap.HMapVerkDB2.HMapParkFlaechen.HMapVerkehr_findParkFlaechen", ex,
                                    TORTERIOMessaging.MsgTypes.Customermessage, False, Nothing)
        End Try
        Return Ret
    End Function

    ''' <summary>
    ''' Holds one candidate: the base curve from LayGehsteig, one LayWinkel curve at its start, one
    ''' at its end, and one LayFahrbahn curve touching either of those.
    ''' </summary>
    Friend Class ParkFlaecheItem
        Private Const LayGehsteig As String = "_1_Gehsteig*"
        Private Const LayFahrbahn As String = "_2_Strasse*"
        Private Const LayWinkel As String = "_3_Richtung*"
        ''' <summary>
        ''' Endpoint match distance in drawing units; distances must be strictly below it, so a gap
        ''' of exactly 0.005 does not connect.
        ''' </summary>
        Private Const Tolerance As Double = 0.005
        Private Const deleteCurvesAfterAssign As Boolean = True

        Private pCurve As Curve = Nothing
        ''' <summary>
        ''' pWinkelCurve1 is always the curve matched at pCurve's start point, and pWinkelCurve2 the
        ''' one at its end point.
        ''' </summary>
        Private pWinkelCurve1 As Curve = Nothing
        Private pWinkelCurve2 As Curve = Nothing
        Private pFahrbahnCurve As Curve = Nothing

        Friend Sub New(ByRef CurveObj As Curve)
            pCurve = CurveObj
        End Sub

        ''' <summary>
        ''' Fills the free slot whose end of pCurve touches either end of the candidate. Once both
        ''' slots are set, every further curve is rejected. With only one slot set, only the other
        ''' end is tested. Example: pCurve runs (0,0)-(10,0) and the candidate runs
        ''' (10,5)-(10,0.003). Only the end-to-end distance 0.003 passes, so the candidate goes to
        ''' pWinkelCurve2. When both slots are empty, the start point is tested first. A base curve
        ''' shorter than Tolerance would therefore always fill pWinkelCurve1.
        ''' </summary>
        Private Function checkWinkelCurve(ByRef Curve As Curve) As Boolean
            Dim Ret As Boolean = False

            If Not pWinkelCurve1 Is Nothing AndAlso Not pWinkelCurve2 Is Nothing Then

            ElseIf Not pWinkelCurve1 Is Nothing Then
                If pCurve.EndPoint.DistanceTo(Curve.StartPoint) < Tolerance Then
                    pWinkelCurve2 = Curve
                    Ret = True
                ElseIf pCurve.EndPoint.DistanceTo(Curve.EndPoint) < Tolerance Then
                    pWinkelCurve2 = Curve
                    Ret = True
                End If
            ElseIf Not pWinkelCurve2 Is Nothing Then
                If pCurve.StartPoint.DistanceTo(Curve.StartPoint) < Tolerance Then
                    pWinkelCurve1 = Curve
                    Ret = True
                ElseIf pCurve.StartPoint.DistanceTo(Curve.EndPoint) < Tolerance Then
                    pWinkelCurve1 = Curve
                    Ret = True
                End If
            Else
                If pCurve.StartPoint.DistanceTo(Curve.StartPoint) < Tolerance Then
                    pWinkelCurve1 = Curve
                    Ret = True
                ElseIf pCurve.EndPoint.DistanceTo(Curve.StartPoint) < Tolerance Then
                    pWinkelCurve2 = Curve
                    Ret = True
                ElseIf pCurve.StartPoint.DistanceTo(Curve.EndPoint) < Tolerance Then
                    pWinkelCurve1 = Curve
                    Ret = True
                ElseIf pCurve.EndPoint.DistanceTo(Curve.EndPoint) < Tolerance Then
                    pWinkelCurve2 = Curve
                    Ret = True
                End If
            End If
            Return Ret
        End Function

        ''' <summary>
        ''' Keeps only the first roadway curve that touches either attached direction curve. Later
        ''' curves are rejected so the caller moves on to the next item. Without attached direction
        ''' curves this always fails, because doesCurvesConnect returns False for Nothing.
        ''' </summary>
        Private Function checkFahrbahnCurve(ByRef Curve As Curve) As Boolean
            Dim Ret As Boolean = False
            If pFahrbahnCurve Is Nothing Then
                If doesCurvesConnect(Curve, pWinkelCurve1) Then
                    pFahrbahnCurve = Curve
                    Ret = True
                ElseIf doesCurvesConnect(Curve, pWinkelCurve2) Then
                    pFahrbahnCurve = Curve
                    Ret = True
                End If
            End If
            Return Ret
        End Function

        ''' <summary>
        ''' True if any of the four endpoint pairings lies within Tolerance; orientation of either
        ''' curve does not matter.
        ''' </summary>
        Private Function doesCurvesConnect(ByRef Curve1 As Curve, ByRef Curve2 As Curve) As Boolean
            Dim Ret As Boolean = False
            If (Not Curve1 Is Nothing) AndAlso (Not Curve2 Is Nothing) Then
                If Curve1.StartPoint.DistanceTo(Curve2.StartPoint) < Tolerance Then
                    Ret = True
                ElseIf Curve1.StartPoint.DistanceTo(Curve2.EndPoint) < Tolerance Then
                    Ret = True
                ElseIf Curve1.EndPoint.DistanceTo(Curve2.StartPoint) < Tolerance Then
                    Ret = True
                ElseIf Curve1.EndPoint.DistanceTo(Curve2.EndPoint) < Tolerance Then
                    Ret = True
                End If
            End If
            Return Ret
        End Function

        ''' <summary>
        ''' All four curves must be present. And here does not short-circuit, but it only compares
        ''' references.
        ''' </summary>
        Friend Function isValid() As Boolean
            Dim Ret As Boolean = True
            Ret = Ret And Not pCurve Is Nothing
            Ret = Ret And Not pWinkelCurve1 Is Nothing
            Ret = Ret And Not pWinkelCurve2 Is Nothing
            Ret = Ret And Not pFahrbahnCurve Is Nothing
            Return Ret
        End Function

        ''' <summary>
        ''' Returns False only when createObj yields Nothing. Note the argument order: base curve,
        ''' roadway curve, then the start-side and end-side direction curves.
        ''' </summary>
        Friend Function assignHMapInfos(ByRef AcadDoc As Document,
                                                     ByRef TrAct As Transaction,
                                                     ByVal DefaultFzgName As String,
                                                     ByVal BlockName_ANZAHL As String) As Boolean
            Dim ret As Boolean = True
            Dim pFlaeche As HMapObjects.HMapVerkParkplatzFlaeche = HMapObjects.HMapVerkParkplatzFlaeche.createObj(TrAct, AcadDoc, pCurve, pFahrbahnCurve, pWinkelCurve1, pWinkelCurve2,
                                                                                         DefaultFzgName, BlockName_ANZAHL)
            If pFlaeche Is Nothing Then
                ret = False
            End If
            Return ret
        End Function

        ''' <summary>
        ''' Selects closed and open polylines (type filter "*POLY*") on each layer wildcard through
        ''' the editor, then opens each entity read-only in TrAct.
        ''' </summary>
        Friend Shared Function getFlaechen(ByRef AcadDoc As Document, ByRef TrAct As Transaction) As List(Of ParkFlaecheItem)
            Dim Ret As New List(Of ParkFlaecheItem)

            Dim GehSel As SelectionSet = getSelectionSet_ByObjectType(AcadDoc.Editor, "*POLY*", LayGehsteig, True, False, "")
            Dim FahrSel As SelectionSet = getSelectionSet_ByObjectType(AcadDoc.Editor, "*POLY*", LayFahrbahn, True, False, "")
            Dim WinkSel As SelectionSet = getSelectionSet_ByObjectType(AcadDoc.Editor, "*POLY*", LayWinkel, True, False, "")

            ' Only the LayGehsteig selection decides whether anything is processed; an empty
            ' result ends with Nothing and a message.
            If Not GehSel Is Nothing AndAlso GehSel.Count > 0 Then
                Dim ColObjIDs As ObjectId() = GehSel.GetObjectIds
                For Each ObjID As ObjectId In ColObjIDs
                    If ObjID.IsValid AndAlso Not ObjID.IsErased Then
                        ' Each valid, non-erased entity becomes its own item, so items follow the
                        ' selection's order.
                        Dim GehCurve As Curve = getObjectByObjectID(TrAct, ObjID, OpenMode.ForRead)
                        'and add GehItem to List
                        Dim GehItem As New ParkFlaecheItem(GehCurve)
                        Ret.Add(GehItem)
                    End If
                Next

                Dim ColObjIDsWink As ObjectId() = WinkSel.GetObjectIds
                For Each ObjID As ObjectId In ColObjIDsWink
                    If ObjID.IsValid AndAlso Not ObjID.IsErased Then
                        Dim WinkCurve As Curve = getObjectByObjectID(TrAct, ObjID, OpenMode.ForRead)
                        'and add Winkel Elements to GehItem
                        Dim FoundIt As Boolean = False
                        ' Each direction curve goes to the first item in list order that accepts
                        ' it. If a curve touches the ends of two base curves, list order decides
                        ' which one gets it, and the other may stay incomplete.
                        For Each GehItem As ParkFlaecheItem In Ret
                            If GehItem.checkWinkelCurve(WinkCurve) Then
                                'Winkel welcher GehStg gehört ist gefunden
                                FoundIt = True
                                Exit For
                            End If
                        Next
                        If Not FoundIt Then
                            ' The handle is printed in hex so the unmatched entity can be found in
                            ' the drawing.
                            Debug.Print("da konnte ein Winkel-Element nicht zugeordnet werden &h" & Hex(WinkCurve.Handle.Value))
                        End If

                    End If
                Next

                'and add Fahrbahn Elements to GehItem
                Dim ColObjIDsFahrb As ObjectId() = FahrSel.GetObjectIds
                For Each ObjID As ObjectId In ColObjIDsFahrb
                    If ObjID.IsValid AndAlso Not ObjID.IsErased Then
                        Dim FahrCurve As Curve = getObjectByObjectID(TrAct, ObjID, OpenMode.ForRead)
                        'add FahrCurve to GehItem
                        Dim FoundIt As Boolean = False
                        ' This runs after all direction curves are placed, because
                        ' checkFahrbahnCurve matches only against them; the first item accepting
                        ' the curve takes it.
                        For Each GehItem As ParkFlaecheItem In Ret
                            If GehItem.checkFahrbahnCurve(FahrCurve) Then
                                'FahrBahn welcher GehStg gehört ist gefunden
                                FoundIt = True
                                Exit For
                            End If
                        Next
                        If Not FoundIt Then
                            ' An unmatched roadway curve only produces this debug line; the item
                            ' it might belong to stays invalid and is counted later.
                            Debug.Print("da konnte ein Fahrbahn-Element nicht zugeordnet werden &h" & Hex(FahrCurve.Handle.Value))
                        End If
                    End If
                Next

            Else
                ' The list is cleared and replaced by Nothing, so callers must check for Nothing
                ' rather than an empty list.
                Ret.Clear()
                Ret = Nothing
                TORTERIOMessaging.MessageAdd("Fehler bei Selektion von gehsteigseitigen Polylinien, keine Elemente gefunden", "TORTERIO.HMap.HMapVerkDB2.HMapParkFlaechen.ParkFlaecheItem.getFlaechen",
                                        Nothing, TORTERIOMessaging.MsgTypes.Customermessage, False, Nothing)
            End If
            ' The list can contain incomplete items; callers filter with isValid.
            Return Ret
        End Function

    End Class
End Class
