' Holds helpers for the DGM break-line commands. PntDist pairs a 3D point with a distance and
' sorts by that distance. createBreakLines_DwgValues keeps shared state: SaveValues records the
' document, the selected DGM object, the active UCS, OSMODE and the current layer. restoreValues
' puts them back when the editor becomes quiescent and optionally restarts the break-line update
' commands. SaveValues must run first, since restoreValues reads the document it stored.
Imports Autodesk.AutoCAD.DatabaseServices
Imports TORTERIOTools
Imports TORTERIOAcadConn
Imports Autodesk.AutoCAD.Geometry

Partial Public Class AppGlobal
    ''' <summary>
    ''' Point with an attached distance; comparison uses only Dist, so sorting a list of these
    ''' orders the points by distance.
    ''' </summary>
    Private Class PntDist
        Implements IComparable(Of PntDist)

        ''' <summary>
        ''' für QuickSort: Comparisons
        ''' </summary>
        ''' <param name="other"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function CompareTo(ByVal other As PntDist) As Integer Implements IComparable(Of PntDist).CompareTo

            ' Ascending order by Dist, for example 2.0 sorts before 5.0; equal distances compare
            ' as 0.
            If other.Dist = Me.Dist Then
                Return 0
            ElseIf other.Dist > Me.Dist Then
                Return -1
            Else
                Return 1
            End If

        End Function

        Public X As Double
        Public Y As Double
        Public Z As Double

        Public Dist As Double

        Public Sub New(ByVal PX As Double, ByVal PY As Double, ByVal PZ As Double, ByVal PDist As Double)
            Me.X = PX
            Me.Y = PY
            Me.Z = PZ
            Me.Dist = PDist
        End Sub
    End Class

    ''' <summary>
    ''' Sichert die UCS, Layer etc und stellt diese bei einer eingabeunterbrechung wieder her
    ''' </summary>
    ''' <remarks></remarks>
    Partial Private Class createBreakLines_DwgValues

        Friend Shared SelectedDgmID As ObjectId

        Private Shared pAcadDoc As Autodesk.AutoCAD.ApplicationServices.Document = Nothing
        Private Shared pSavedUCS As Autodesk.AutoCAD.Interop.Common.AcadUCS = Nothing
        Private Shared pSavedOSMODE As Integer = -1
        Private Shared pSavedLayer As String = ""

        Friend Shared StartCommandName As String = ""

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Stores the document and its COM object in shared fields, so only one set of values is
        ''' held at a time. A later call overwrites the earlier one.
        ''' </summary>
        Friend Shared Sub SaveValues(ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document, ByVal DgmObjID As ObjectId)
            pAcadDoc = AcadDoc
            pAcadDocCOM = AcadVersionSpecific.getAcadDocCOM(AcadDoc)

            SelectedDgmID = DgmObjID

            ' The active UCS is only saved when named UCSs exist. Reading it can throw, and then
            ' nothing is restored.
            If pAcadDocCOM.UserCoordinateSystems.Count > 0 Then
                Try
                    pSavedUCS = pAcadDocCOM.ActiveUCS
                Catch ex As Exception
                    pSavedUCS = Nothing
                End Try
            Else
                pSavedUCS = Nothing
            End If

            pSavedOSMODE = pAcadDocCOM.GetVariable("OSMODE")
            pSavedLayer = pAcadDocCOM.ActiveLayer.Name
        End Sub

        ''' <summary>
        ''' Unhooks itself from EnteringQuiescentState first, so it runs once per registration. It
        ''' then restores UCS, OSMODE and layer, and if auto-update is on it restarts
        ''' setDGMBreakLines, plus setDGMContourBreaks for the "3DHL" type.
        ''' </summary>
        Friend Shared Sub restoreValues(ByVal sender As Object, ByVal e As EventArgs)
            RemoveHandler pAcadDoc.Editor.EnteringQuiescentState, AddressOf restoreValues

            If pSavedUCS IsNot Nothing Then
                pAcadDocCOM.ActiveUCS = pSavedUCS
            End If

            pAcadDocCOM.SetVariable("OSMODE", pSavedOSMODE)
            pAcadDocCOM.ActiveLayer = pAcadDocCOM.Layers.Item(pSavedLayer)

            If My.Settings.HMapDGM_BrkLineDraw_AutoUpdate Then
                HMapCommandStartFromInternal("setDGMBreakLines")

                'Bei 3D-Höhenlinien auch die Höhenlinien-Bruchkanten aktualisieren
                If UC_HMapMainUI.BreakLineTypeStr = "3DHL" Then
                    HMapCommandStartFromInternal("setDGMContourBreaks")
                End If
            End If
        End Sub
    End Class

End Class
