' Rotates the selected HMap symbol blocks to the view, the UCS or the WCS. Each public entry point
' computes a base angle and a list of rotation types allowed to follow it, then calls BlRotate.
' BlRotate reads a rotation configuration file through getCfgColl and, inside a document lock and
' a single transaction, applies the base angle plus each block's configured offset. Config lines
' are parsed into BlockItem objects that match block names either exactly or by wildcard. The
' first matching config line decides whether and how a block is rotated.
Imports System.Text
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Imports Autodesk.AutoCAD.Runtime
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports TORTERIO.HMap.Global_Konstanten
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common
Imports Autodesk.AutoCAD.EditorInput

Imports AcApp = Autodesk.AutoCAD.ApplicationServices.Application
Imports Acad = Autodesk.AutoCAD.ApplicationServices.Application
Imports TORTERIOAcT = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools


Public Class BlockRotateTools

    Public Shared Sub BlRotToVIEW()
        ' Only matched blocks whose configured type is Rotation_Allowed or ViewDependent follow
        ' the view; matched blocks of any other type are left as they are.
        Dim allowedRotTypes() As Integer = New Integer() {Rotation_Allowed, ViewDependent}
        Try
            Dim AcadDoc As Document = AcadDocHandler.AcadDoc
            Dim pAcadDocCOM As Autodesk.AutoCAD.Interop.IAcadDocument = TORTERIO.TORTERIOAcadConn.AcadVersionSpecific.getAcadDocCOM(AcadDoc, False)

            ' The base angle is the negative of VIEWTWIST, so blocks are turned opposite to the
            ' view's twist.
            Dim newRot As Double = -1 * CDbl(pAcadDocCOM.GetVariable("VIEWTWIST"))

            Call BlRotate(AcadDoc, newRot, allowedRotTypes)
        Catch ex As Exception
            MessageAdd("Fehler bei Start von BlRotToVIEW", "TORTERIO.HMap.BlockRotateTools.BlRotToVIEW", ex)
        End Try
    End Sub

    Public Shared Sub BlRotToUCS()
        Dim allowedRotTypes() As Integer = New Integer() {Rotation_Allowed, WCSorUCS}
        Try
            Dim AcadDoc As Document = AcadDocHandler.AcadDoc
            Dim pAcadDocCOM As Autodesk.AutoCAD.Interop.IAcadDocument = TORTERIO.TORTERIOAcadConn.AcadVersionSpecific.getAcadDocCOM(AcadDoc, False)

            Dim uDir As Vector3d = AcadDoc.Database.Ucsxdir                       '3D vector from Origin on the Upper X axis of UCS
            ' The base angle is the direction of the UCS X axis projected onto the XY plane,
            ' measured from the origin by getAngle; the Z component is dropped.
            Dim newRot As Double = TORTERIOAcT.getAngle(New Point2d(0, 0), New Point2d(uDir.X, uDir.Y))

            Call BlRotate(AcadDoc, newRot, allowedRotTypes)
        Catch ex As Exception
            MessageAdd("Fehler bei Start von BlRotToUCS", "TORTERIO.HMap.BlockRotateTools.BlRotToUCS", ex)
        End Try
    End Sub

    Public Shared Sub BlRotToWCS()
        Dim allowedRotTypes() As Integer = New Integer() {Rotation_Allowed, WCSorUCS}
        Try
            Dim AcadDoc As Document = AcadDocHandler.AcadDoc
            Dim pAcadDocCOM As Autodesk.AutoCAD.Interop.IAcadDocument = TORTERIO.TORTERIOAcadConn.AcadVersionSpecific.getAcadDocCOM(AcadDoc, False)

            ' WCS rotation uses a base angle of zero, so matched blocks end up at their configured
            ' offset alone.
            Call BlRotate(AcadDoc, 0, allowedRotTypes)
        Catch ex As Exception
            MessageAdd("Fehler bei Start von BlRotToWCS", "TORTERIO.HMap.BlockRotateTools.BlRotToWCS", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Nothing is rotated when no configuration could be read. HMapCommandAfterEnd runs in the
    ''' Finally block even when HMapCommandBeforeStart returned False.
    ''' </summary>
    Private Shared Function BlRotate(ByRef AcadDoc As Document,
                                     ByVal Rot As Double,
                                     ByVal AllowedRotTypes() As Integer) As Boolean
        Dim retVal As Boolean = False
        Dim cfgCol As Microsoft.VisualBasic.Collection = getCfgColl()          'Einlesen der Kofigurationsdaten aus der Datei

        If cfgCol IsNot Nothing Then                                           'Wenn vorhanden
            Try
                If AppGlobal.HMapCommandBeforeStart(True) Then
                    Using AcadDocLOCK As DocumentLock = AcadDoc.LockDocument
                        Using transact As Transaction = AcadDoc.Database.TransactionManager.StartTransaction
                            Try
                                Dim ed As Editor = AcadDoc.Editor
                                ' The selection covers only blocks whose names appear in
                                ' HMapSymbols.BlockNames_ALL; each selected object is then opened
                                ' for write as a BlockReference.
                                Dim ss As SelectionSet = TORTERIOAcT.getSelectionSet_ByBlockNames(ed, HMapSymbols.BlockNames_ALL, "*", True, False, "")

                                For Each objID As SelectedObject In ss
                                    Dim br As BlockReference = TORTERIOAcT.getObjectByObjectID(transact, objID.ObjectId, OpenMode.ForWrite)
                                    ' The name is uppercased because BlockItem stores its filter
                                    ' in upper case.
                                    Dim blName As String = TORTERIOAcT.getBlockName(transact, br, True).ToUpper
                                    Dim bfound As Boolean = False
                                    ' Config items are checked in file order and the loop stops at
                                    ' the first match, so a specific name has to come before any
                                    ' wildcard line that would also cover it.
                                    For Each cfg As BlockItem In cfgCol
                                        If cfg.NameEquals(blName) Then
                                            For i As Integer = 0 To AllowedRotTypes.GetUpperBound(0)
                                                ' A matched block turns to the base angle plus its
                                                ' offset only if its type is in AllowedRotTypes;
                                                ' otherwise bfound is still set and the block keeps
                                                ' its rotation.
                                                If cfg.RotType = AllowedRotTypes(i) Then
                                                    TORTERIOAcT.BlockRefRotation(transact, br, Rot + cfg.RotAngle)
                                                    Exit For
                                                End If
                                            Next i
                                            bfound = True
                                            Exit For
                                        End If
                                    Next
                                    ' Blocks that no config line matches are turned to the bare
                                    ' base angle.
                                    If Not bfound Then
                                        TORTERIOAcT.BlockRefRotation(transact, br, Rot)
                                    End If
                                Next
                                ' The commit comes only after every block is processed; an
                                ' exception skips it, and disposing the uncommitted transaction
                                ' discards all rotations of this run.
                                transact.Commit()
                            Catch ex As Exception
                                MessageAdd("Fehler bei Drehen der Bloecke", "TORTERIO.HMap.BlockRotateTools.BlRotate", ex)
                            End Try
                        End Using
                    End Using  ' End Lock
                End If
            Catch ex As Exception
            Finally
                AppGlobal.HMapCommandAfterEnd()
            End Try
        End If

        Return retVal
    End Function

    Private Shared Function getCfgColl() As Microsoft.VisualBasic.Collection
        Dim retColl As Microsoft.VisualBasic.Collection = Nothing
        ' The setting may contain the <TORTERIOAcadAppsPath> placeholder, which is replaced by the
        ' apps path setting. A missing setting or missing file is reported and yields Nothing.
        If My.Settings.HMapConfigFile_SymbViewRotate.Length > 0 Then           'Config Datei auslesen
            Dim cfgFile As String = Replace(My.Settings.HMapConfigFile_SymbViewRotate, "<TORTERIOAcadAppsPath>", My.Settings.TORTERIOAcadAppsPath)
            If My.Computer.FileSystem.FileExists(cfgFile) Then
                Try
                    retColl = New Microsoft.VisualBasic.Collection
                    Dim itxt As String = My.Computer.FileSystem.ReadAllText(cfgFile, System.Text.Encoding.ASCII)
                    ' Lines are split on CR LF only. Each line is cut at an apostrophe by
                    ' TORTERIO_StringPart and trimmed; blank results and lines starting with a
                    ' semicolon are skipped as comments.
                    Dim lns() As String = Split(itxt, vbCrLf)
                    For Each ln As String In lns
                        Dim lnStr As String = TORTERIO.TORTERIOTools.TORTERIOString.TORTERIO_StringPart(ln, 0, "'").Trim
                        If lnStr.Length > 0 AndAlso Not lnStr.StartsWith(";") Then             'not null length and not a comment line
                            retColl.Add(New BlockItem(lnStr))
                        End If
                    Next
                    ' An empty collection becomes Nothing, so BlRotate treats it like a missing
                    ' file. If parsing throws, the error is reported and the items collected so
                    ' far are returned.
                    If retColl.Count = 0 Then retColl = Nothing
                Catch ex As Exception
                    MessageAdd("Fehler bei Einlesen der Konfigurationsdatei ('" & cfgFile & "')", "TORTERIO.HMap.BlockRotateTools.getCfgColl")
                End Try
            Else
                MessageAdd("Konfigurationsdatei existiert nicht ('" & My.Settings.HMapConfigFile_SymbViewRotate & "')", "TORTERIO.HMap.BlockRotateTools.getCfgColl")
            End If
        Else
            MessageAdd("Konfigurationsdatei nicht definiert", "TORTERIO.HMap.BlockRotateTools.getCfgColl")
        End If
        Return retColl
    End Function


    ''' <summary>
    ''' Holds one config line in the form name filter; rotation type; offset angle in degrees. For
    ''' example, "TREE*;1;90" gives filter TREE*, wildcards on, RotType 1 and RotAngle 90 * PI / 180
    ''' = 1.5708 radians.
    ''' </summary>
    Friend Class BlockItem
        Private pBlockNameFilter As String = ""
        Private pFilterIncludesWildchars As Boolean = False
        Friend RotType As Integer = 0
        Friend RotAngle As Double

        Friend Sub New(ByRef LineStr As String)
            ' The whole line is uppercased, so name matching ignores case. Missing fields leave
            ' RotType and RotAngle at 0, and non-numeric fields also give 0 through Val.
            Dim pts() As String = LineStr.ToUpper.Split(";"c)
            pBlockNameFilter = pts(0).Trim
            If pts.GetUpperBound(0) >= 1 Then RotType = CInt(Val(pts(1).Trim))
            If pts.GetUpperBound(0) >= 2 Then
                ' A comma decimal separator is accepted by turning it into the point that Val
                ' expects.
                Dim angStr As String = pts(2).Trim.Replace(",", ".")
                RotAngle = Val(angStr) * System.Math.PI / 180d     'Umrechnung in RAD
            End If
            If pBlockNameFilter.IndexOfAny({"*"c, "?"c}) >= 0 Then pFilterIncludesWildchars = True
        End Sub

        Friend Function NameEquals(ByVal BlName As String) As Boolean
            Dim retVal As Boolean = False
            ' Filters containing * or ? are matched with Like, where * matches any run of
            ' characters and ? matches one character; all other filters need an exact uppercase
            ' match.
            If pFilterIncludesWildchars Then
                If BlName.ToUpper Like pBlockNameFilter Then retVal = True
            Else
                If BlName.ToUpper = pBlockNameFilter Then retVal = True
            End If
            Return retVal
        End Function
    End Class

End Class
