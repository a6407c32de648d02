''' <summary>
''' Loads a catalogue of point symbols from DWG files that each have a matching .cfg file, and
''' answers name-based questions about those symbols at run time. InitSymbols must run first: it
''' fills the shared block collection and the separator-wrapped name lists, applies auto-rotate
''' values from a config file to blocks already loaded, then builds the property and group
''' collections from those blocks. All later lookups read this shared state: the known-block checks,
''' getPointDef, getPointGroup, getPointsCollection and the BlockNames_ properties. Collection keys
''' are "TORTERIOKey_" plus an upper-cased name, except property keys, which use PropName as it
''' stands. getNextPNr is independent of that state and only increments the trailing digits of a
''' point number.
''' </summary>
Public Class HMapSymbols
    ''' <summary>
    ''' Infos zur den verwendeten Symbolen (Punkte, Knotenpunkte aller Art)- Referenzierung (Aufruf) mit "TORTERIOKey_" + BlockName
    ''' </summary>
    Public Shared HMapBlockInfos As Microsoft.VisualBasic.Collection

    ''' <summary>
    ''' Infos zur Zuordnung Block &lt;-&gt; Property (Key= PropertyName)
    ''' </summary>
    Public Shared HMapBlockProperties As Microsoft.VisualBasic.Collection

    ''' <summary>
    ''' ist beschickt, wenn HMapBlockInfo gefüllt
    ''' </summary>
    Public Shared HMapBlockGroups As Microsoft.VisualBasic.Collection
    ''' <summary>
    ''' After InitSymbols_getBlockColl each list has the form ",A,B," with the separator on both
    ''' sides of every name, so a lookup for ",A," cannot match part of a longer name such as
    ''' ",AB,"; an empty list becomes just ",".
    ''' </summary>
    Private Shared pBlockNames_ALL As String = "" ' Prefix und Suffix: pBlockNameListSep
    Private Shared pBlockNames_PNR As String = ""
    Private Shared pBlockNames_HOEHE As String = ""
    Private Shared pBlockNames_WIPEOUT As String = ""
    Private Shared pBlockNames_ASCIIOUT As String = ""
    Private Shared pBlockNames_AUTOSCALE As String = ""
    Private Shared pBlockNames_GNR As String = ""
    ''' <summary>
    ''' Block names that contain this character would break the list lookups, because the separator
    ''' also delimits names.
    ''' </summary>
    Friend Shared pBlockNameListSep As String = ","


    ''' <summary>
    ''' Returns True only when blocks were found and at least one property and one group were built.
    ''' The auto-rotate step must come after the block collection is filled, because it edits those
    ''' Type2Block objects, but its outcome does not affect the result.
    ''' </summary>
    Public Shared Function InitSymbols() As Boolean
        InitSymbols = False
        If InitSymbols_getBlockColl() Then
            InitSymbols_getAutoRotateValues()
            If InitSymbols_getOtherColl() Then
                InitSymbols = True
            End If
        End If
    End Function

    Private Shared Function InitSymbols_getBlockColl() As Boolean
        ' Built locally and only published to HMapBlockInfos at the end.
        Dim BlockColl As New Microsoft.VisualBasic.Collection()
        '  alle Log-Liste löschen
        pBlockNames_ALL = ""
        pBlockNames_PNR = ""
        pBlockNames_HOEHE = ""
        pBlockNames_WIPEOUT = ""
        pBlockNames_ASCIIOUT = ""
        pBlockNames_AUTOSCALE = ""
        pBlockNames_GNR = ""
        ' Without a symbol directory setting no files are scanned, and the method returns False
        ' with all lists set to ",".
        If My.Settings.HMapSymbolDir IsNot Nothing AndAlso My.Settings.HMapSymbolDir.Length > 0 Then
            Dim sa As String()
            sa = {"*.DWG", "*.dwg"} ' both spellings where file names are case-sensitive
            Dim listOfDWGs As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
            Dim listOfCFGs As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
            ' The preferred path is upper-cased before the placeholder is replaced, so the
            ' upper-case placeholder still matches whatever case the setting uses.
            Dim sBlockDirPref As String = Replace(My.Settings.HMapSymbolDirPreferred.ToUpper, "<TORTERIOAcadAppsPath>".ToUpper, My.Settings.TORTERIOAcadAppsPath)
            listOfDWGs = Nothing
            If My.Computer.FileSystem.DirectoryExists(sBlockDirPref) Then
                listOfDWGs = My.Computer.FileSystem.GetFiles(sBlockDirPref, FileIO.SearchOption.SearchAllSubDirectories, sa)
            End If
            Dim sBlockDir As String = Replace(My.Settings.HMapSymbolDir, "<TORTERIOAcadAppsPath>", My.Settings.TORTERIOAcadAppsPath)
            listOfCFGs = Nothing
            If My.Computer.FileSystem.DirectoryExists(sBlockDir) Then
                listOfCFGs = My.Computer.FileSystem.GetFiles(sBlockDir, FileIO.SearchOption.SearchAllSubDirectories, sa)
            End If
            ' Preferred-directory files are added first, so when both directories hold a block
            ' with the same name, the preferred one is loaded and the later one is skipped by the
            ' key check further down.
            Dim fullList = New Microsoft.VisualBasic.Collection
            If (listOfDWGs IsNot Nothing) AndAlso (listOfDWGs.Count > 0) Then
                For Each i In listOfDWGs
                    fullList.Add(i)
                Next
            End If
            If (listOfCFGs IsNot Nothing) AndAlso (listOfCFGs.Count > 0) Then
                For Each aFile As String In listOfCFGs
                    If (Not fullList.Contains(aFile)) Then
                        fullList.Add(aFile)
                    End If
                Next
            End If
            If (fullList IsNot Nothing) AndAlso (fullList.Count > 0) Then
                ' alle V2Blocks einlesen
                Dim VerkBlkColl As Microsoft.VisualBasic.Collection = Nothing
                If HMap.HMapVerkDB.HMapVerkConfig.IsInstalled Then
                    VerkBlkColl = HMap.HMapVerkDB.HMapVerkConfig.VerkBlockColl
                End If
                For Each aFile As String In fullList
                    ' Files anywhere below a folder named DONTUSE are ignored, whatever the case
                    ' of the folder name and whatever slash style the path uses.
                    If aFile.ToUpper.Replace("/", "\").Contains("DONTUSE\") Then Continue For
                    Dim fName As String = IO.Path.GetFileName(aFile)
                    Dim fPath As String = IO.Path.GetDirectoryName(aFile)  ' <Filepath>
                    ' Strips the four-character ".dwg" extension, so "C:\Sym\PUNKT.dwg" gives the
                    ' block name "PUNKT".
                    Dim BlockName As String = fName.Substring(0, fName.Length - 4)
                    If (Not BlockColl.Contains("TORTERIOKey_" + BlockName.ToUpper)) Then
                        ' A DWG is only used when a .cfg file with the same base name sits beside
                        ' it; the symbol definition is read from that cfg, not from the drawing.
                        If My.Computer.FileSystem.FileExists(IO.Path.Combine(fPath, BlockName + ".cfg")) Then
                            Dim pType2Block As Type2Block = Type2Block.Point_ReadCfgFile(IO.Path.Combine(fPath, BlockName + ".cfg"))
                            If pType2Block IsNot Nothing Then
                                BlockColl.Add(pType2Block, "TORTERIOKey_" + pType2Block.BlockName.Trim.ToUpper)
                                ' Each name is appended with a leading separator, for example ""
                                ' then ",A" then ",A,B"; the closing separator is added after the
                                ' loop.
                                pBlockNames_ALL = pBlockNames_ALL + pBlockNameListSep + pType2Block.BlockName.ToUpper
                                If (pType2Block.IncludesPNR) Then
                                    pBlockNames_PNR = pBlockNames_PNR + pBlockNameListSep + pType2Block.BlockName.ToUpper
                                End If
                                If (pType2Block.IncludesHOEHE) Then
                                    pBlockNames_HOEHE = pBlockNames_HOEHE + pBlockNameListSep + pType2Block.BlockName.ToUpper
                                End If
                                If (pType2Block.IncludesWIPEOUT) Then
                                    pBlockNames_WIPEOUT = pBlockNames_WIPEOUT + pBlockNameListSep + pType2Block.BlockName.ToUpper
                                End If
                                If (pType2Block.IncludesASCIIOUT) Then
                                    pBlockNames_ASCIIOUT = pBlockNames_ASCIIOUT + pBlockNameListSep + pType2Block.BlockName.ToUpper
                                End If
                                If (pType2Block.IncludesAUTOSCALE) Then
                                    pBlockNames_AUTOSCALE = pBlockNames_AUTOSCALE + pBlockNameListSep + pType2Block.BlockName.ToUpper
                                End If
                                If (pType2Block.IncludesGNR) Then
                                    pBlockNames_GNR = pBlockNames_GNR + pBlockNameListSep + pType2Block.BlockName.ToUpper
                                End If
                                ' falls V2 dazuholen!
                                If (VerkBlkColl IsNot Nothing) AndAlso pType2Block.BlockFullName.ToUpper Like "*[\/]HMAP[\/]CARLO[\/]??[\/]*" Then
                                    If Not VerkBlkColl.Contains("TORTERIOKey_" + pType2Block.BlockName.ToUpper) Then
                                        VerkBlkColl.Add(pType2Block.BlockFullName, "TORTERIOKey_" + pType2Block.BlockName.ToUpper)
                                    End If
                                End If
                            End If
                            pType2Block = Nothing
                        End If
                    End If
                Next
            End If
        End If
        ' Collapses doubled separators and adds the trailing one, turning ",A,B" into ",A,B," and
        ' "" into ",".
        pBlockNames_ALL = pBlockNames_ALL.Replace(pBlockNameListSep + pBlockNameListSep, pBlockNameListSep) + pBlockNameListSep
        pBlockNames_PNR = pBlockNames_PNR.Replace(pBlockNameListSep + pBlockNameListSep, pBlockNameListSep) + pBlockNameListSep
        pBlockNames_HOEHE = pBlockNames_HOEHE.Replace(pBlockNameListSep + pBlockNameListSep, pBlockNameListSep) + pBlockNameListSep
        pBlockNames_WIPEOUT = pBlockNames_WIPEOUT.Replace(pBlockNameListSep + pBlockNameListSep, pBlockNameListSep) + pBlockNameListSep
        pBlockNames_ASCIIOUT = pBlockNames_ASCIIOUT.Replace(pBlockNameListSep + pBlockNameListSep, pBlockNameListSep) + pBlockNameListSep
        pBlockNames_AUTOSCALE = pBlockNames_AUTOSCALE.Replace(pBlockNameListSep + pBlockNameListSep, pBlockNameListSep) + pBlockNameListSep
        pBlockNames_GNR = pBlockNames_GNR.Replace(pBlockNameListSep + pBlockNameListSep, pBlockNameListSep) + pBlockNameListSep

        ' Published even when empty, so lookups after a failed load find no blocks rather than
        ' those from an earlier load.
        HMapBlockInfos = BlockColl

        Return (BlockColl IsNot Nothing) AndAlso (BlockColl.Count > 0)
    End Function

    ''' <summary>
    ''' Reads HMapBlockInfos, so it needs InitSymbols_getBlockColl to have run. If either the
    ''' property collection or the group collection ends up empty, the shared collections keep
    ''' whatever they held before and the result is False.
    ''' </summary>
    Private Shared Function InitSymbols_getOtherColl() As Boolean
        InitSymbols_getOtherColl = False
        Dim BlockPropColl As New Microsoft.VisualBasic.Collection()
        Dim BlockGroups As New Microsoft.VisualBasic.Collection()
        If (HMapBlockInfos IsNot Nothing) AndAlso (HMapBlockInfos.Count > 0) Then
            For Each aType2Block As Type2Block In HMapBlockInfos
                If (aType2Block.Properties IsNot Nothing) AndAlso (aType2Block.Properties.Count > 0) Then
                    For Each aType2BlockPropDef As Type2BlockProperties In aType2Block.Properties
                        ' Property definitions are keyed by PropName without upper-casing; when
                        ' several blocks define the same property name, the first definition seen
                        ' is kept.
                        If (Not BlockPropColl.Contains("TORTERIOKey_" + aType2BlockPropDef.PropName)) Then
                            BlockPropColl.Add(aType2BlockPropDef, "TORTERIOKey_" + aType2BlockPropDef.PropName)
                        End If
                    Next
                End If
                Dim aType2BlockGroup As Type2BlockGroups
                ' Groups are matched by trimmed, upper-cased name, so "Road" and " ROAD " share
                ' one group, which keeps the GroupName spelling of the first block that created
                ' it.
                If (BlockGroups.Contains("TORTERIOKey_" + aType2Block.GroupName.Trim.ToUpper)) Then
                    aType2BlockGroup = CType(BlockGroups("TORTERIOKey_" + aType2Block.GroupName.Trim.ToUpper), Type2BlockGroups)
                Else
                    aType2BlockGroup = New Type2BlockGroups()
                    aType2BlockGroup.GroupName = aType2Block.GroupName
                    BlockGroups.Add(aType2BlockGroup, "TORTERIOKey_" + aType2BlockGroup.GroupName.Trim.ToUpper)
                End If
                If aType2BlockGroup IsNot Nothing Then
                    ' Records the block in its group under a key made from the block name as it
                    ' stands.
                    aType2BlockGroup.BlockNameList.Add(aType2Block.BlockName, "TORTERIOKey_" + aType2Block.BlockName)
                    aType2BlockGroup = Nothing
                End If
            Next
            If (BlockPropColl.Count > 0) AndAlso (BlockGroups.Count > 0) Then
                HMapBlockProperties = BlockPropColl
                HMapBlockGroups = BlockGroups
                InitSymbols_getOtherColl = True
            End If
        End If
    End Function

    ''' <summary>
    ''' Expects HMapBlockInfos to be filled already; it returns without changes when no config file
    ''' is set or when no block names were loaded.
    ''' </summary>
    Private Shared Sub InitSymbols_getAutoRotateValues()
        ' Test ob Config-File angegeben
        If (My.Settings.HMapConfigFile_AutoRotate Is Nothing) Then Return
        If (pBlockNames_ALL.Length <= 0) Then Return
        Dim sCfgFile As String = Replace(My.Settings.HMapConfigFile_AutoRotate, "<TORTERIOAcadAppsPath>", My.Settings.TORTERIOAcadAppsPath)
        ' Überprüfen ob Config-Datei vorhanden----------------------------------------------------
        If My.Computer.FileSystem.FileExists(sCfgFile) Then
            Dim sCfgText As String
            Try
                sCfgText = My.Computer.FileSystem.ReadAllText(sCfgFile)
                ' Rows are split on CR+LF only.
                Dim sCfgRows() As String = Split(sCfgText, vbCrLf)

                '------------------------------------------------------------------------
                ' PARAMETER! anpassen im PARAM_File also AutoRotateText:
                ' BekannterSymbolBl.BlockName, 0/1 = AutoRotate, Winkeleinheit = Grad als Double
                '------------------------------------------------------------------------
                For i As Integer = 0 To sCfgRows.GetUpperBound(0)
                    Dim sCfgRow As String = sCfgRows(i)
                    ' Text after a # or ' is treated as a comment; rows that still start with one
                    ' of these characters are skipped by the check below.
                    If sCfgRow.IndexOf("#") >= 0 Then
                        sCfgRow = TORTERIOTools.TORTERIOString.TORTERIO_StringPart(sCfgRow, 0, "#")
                    End If
                    If sCfgRow.IndexOf("'") >= 0 Then
                        sCfgRow = TORTERIOTools.TORTERIOString.TORTERIO_StringPart(sCfgRow, 0, "'")
                    End If

                    If (sCfgRow.Length > 0) AndAlso Not (sCfgRow.StartsWith("#") OrElse sCfgRow.StartsWith("'")) Then
                        Dim sZeileCfg() As String = sCfgRow.Split(";"c)
                        ' A row needs at least three ";"-separated fields, "name;flag;degrees",
                        ' and the name must match a loaded block regardless of case and
                        ' surrounding spaces; other rows are silently ignored.
                        If sZeileCfg.GetUpperBound(0) >= 2 _
                        AndAlso HMapBlockInfos.Contains("TORTERIOKey_" + sZeileCfg(0).ToUpper.Trim) Then
                            With CType(HMapBlockInfos("TORTERIOKey_" + sZeileCfg(0).ToUpper.Trim), Type2Block)
                                ' Val reads the leading number, so "1" gives 1 and non-numeric
                                ' text gives 0.
                                .AutoRotate = CInt(Val(sZeileCfg(1)))
                                ' A comma is turned into a dot because Val only accepts a dot as
                                ' the decimal point; "45,5" becomes 45.5 degrees, which is stored
                                ' as about 0.7941 radians, and "90" as about 1.5708.
                                .AutoRotateAngleRad = Val(sZeileCfg(2).Replace(",", ".")) * Math.PI / 180
                            End With
                        End If
                    End If
                Next

            Catch ex As Exception
                ' Any read or parse error is logged, and rows already applied before the error
                ' keep their values.
                TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler beim Einlesen der Konfigurationsdatei fuer 'AutoRotate'",
                                                 "TORTERIO.HMap.HMapSymbols.InitSymbols_getAutoRotateValues", ex,
                                                 CType(255, TORTERIOTools.TORTERIOMessaging.MsgTypes), False, Nothing)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Konstruiert die Collection- HMapBlkColl
    ''' Aus der Auswahl werden alle bekannten Blöcke als HMapBlock in die Collection übernommen.
    ''' </summary>
    ''' <param name="TrAct"></param>
    Public Shared Function getPointsCollection(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction) As Microsoft.VisualBasic.Collection
        ' Always returns a collection; it is empty when TrAct is Nothing, nothing is selected, or
        ' no selected insert is a known symbol.
        getPointsCollection = New Microsoft.VisualBasic.Collection()
        If TrAct IsNot Nothing Then
            Dim ed As Autodesk.AutoCAD.EditorInput.Editor = AcadDocHandler.AcadDocED
            Dim SelSet As Autodesk.AutoCAD.EditorInput.SelectionSet = TORTERIOAcadConn.TORTERIOAcTools.getSelectionSet_ByObjectType(ed, "INSERT", Nothing, True, False, "Punkte zeigen: ")
            If (SelSet IsNot Nothing) AndAlso (SelSet.GetObjectIds().Length > 0) Then
                For Each aSelObj As Autodesk.AutoCAD.EditorInput.SelectedObject In SelSet
                    If aSelObj.ObjectId.IsValid AndAlso Not aSelObj.ObjectId.IsErased Then
                        Dim aBlRef As Autodesk.AutoCAD.DatabaseServices.BlockReference = CType(TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, aSelObj.ObjectId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead), Autodesk.AutoCAD.DatabaseServices.BlockReference)
                        ' Only selected block references whose name is in the loaded symbol list
                        ' are wrapped in an HMapBlock by ObjectId; no PNR or HOEHE support is
                        ' required here.
                        If (aBlRef IsNot Nothing) AndAlso torteRioMapKnownBlock(TrAct, aBlRef, False, False) Then
                            getPointsCollection.Add(New HMapObjects.HMapBlock(aBlRef.ObjectId))
                        End If
                        aBlRef = Nothing
                    End If
                Next
            End If
        End If
    End Function

    ''' <summary>
    ''' Prüfung, ob der übergebene Block einem bekannten HMapBlock- Namen entspricht.
    ''' </summary>
    ''' <param name="BlRef">zu prüfender Block</param>
    ''' <param name="IncludesHOEHE">optional: zusätzlich Prüfung auf Höhenangabe-Unterstützung</param>
    Public Shared Function torteRioMapKnownBlock(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction,
                                                ByRef BlRef As Autodesk.AutoCAD.DatabaseServices.BlockReference,
                                                Optional ByVal IncludesPNR As Boolean = False, Optional ByVal IncludesHOEHE As Boolean = False) As Boolean
        ' Resolves the block name through the transaction and hands it to the name-based overload;
        ' if getting the name throws, the error is logged and the result stays False.
        torteRioMapKnownBlock = False
        Try

            Dim sBlockName As String = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getBlockName(TrAct, BlRef, True)
            Return torteRioMapKnownBlock(sBlockName, IncludesPNR, IncludesHOEHE)
        Catch ex As Exception
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd(
              "Error getting BlockName", "TORTERIO.HMap.HMapSymbols.torteRioMapKnownBlock", ex,
              CType(160, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes), False, Nothing)
        End Try
    End Function

    ''' <summary>
    ''' Prüfung, ob der Name eines bekannten HMapBlockNamen entspricht.
    ''' </summary>
    Public Shared Function torteRioMapKnownBlock(ByVal BlockName As String,
                                            Optional ByVal IncludesPNR As Boolean = False, Optional ByVal IncludesHOEHE As Boolean = False) As Boolean
        ' The check is case-insensitive because both the name and the stored lists are
        ' upper-cased.
        torteRioMapKnownBlock = False
        If (BlockName Is Nothing) Then
            Return False
        End If
        Dim s_Block As String = pBlockNameListSep + BlockName.ToUpper + pBlockNameListSep
        ' An empty name gives ",," with length 2 and is rejected; a name missing from the full
        ' list is rejected before the optional flags are looked at.
        If (s_Block.Length <= 2) OrElse Not (pBlockNames_ALL.Contains(s_Block)) Then Return False
        If Not (IncludesPNR) AndAlso Not (IncludesHOEHE) Then
            torteRioMapKnownBlock = True
            Return True
        ElseIf (IncludesPNR) AndAlso (IncludesHOEHE) Then
            ' With both flags the name must be in both lists. For example, with PNR list ",A," and
            ' HOEHE list ",B,", "a" passes with only IncludesPNR but fails when both flags are
            ' set.
            torteRioMapKnownBlock = (pBlockNames_PNR.IndexOf(s_Block) >= 0) AndAlso Not (pBlockNames_HOEHE.IndexOf(s_Block) < 0)
        ElseIf (IncludesPNR) Then
            torteRioMapKnownBlock = (pBlockNames_PNR.IndexOf(s_Block) >= 0)
        ElseIf (IncludesHOEHE) Then
            torteRioMapKnownBlock = (pBlockNames_HOEHE.IndexOf(s_Block) >= 0)
        End If
    End Function

    ''' <summary>
    ''' Liefert die Gruppe (Type2BlockGroups) des Symbols (Type2Block) zum Blocknamen, sonst Nothing.
    ''' </summary>
    Public Shared Function getPointGroup(ByVal BlockName As String) As Type2BlockGroups
        ' Returns Nothing when the name is empty or unknown, or when the block's trimmed,
        ' upper-cased group name has no entry in HMapBlockGroups.
        getPointGroup = Nothing
        If (BlockName IsNot Nothing) AndAlso (BlockName.Length > 0) Then
            If (HMapBlockInfos.Contains("TORTERIOKey_" + BlockName.ToUpper)) Then
                With CType(HMapBlockInfos("TORTERIOKey_" + BlockName.ToUpper), Type2Block)
                    If (HMapBlockGroups.Contains("TORTERIOKey_" + .GroupName.Trim.ToUpper)) Then
                        getPointGroup = CType(HMapBlockGroups("TORTERIOKey_" + .GroupName.Trim.ToUpper), Type2BlockGroups)
                    End If
                End With
            End If
        End If
    End Function

    ''' <summary>
    ''' Liefert das Symbol (Type2Block) zum Blocknamen aus der Collection für Symbole, sonst Nothing.
    ''' </summary>
    Public Shared Function getPointDef(ByVal BlockName As String) As Type2Block
        ' Unknown names, or a call made before the block collection exists, give Nothing.
        getPointDef = Nothing
        If (BlockName.Length > 0) AndAlso (HMapBlockInfos IsNot Nothing) AndAlso (HMapBlockInfos.Contains("TORTERIOKey_" + BlockName.ToUpper)) Then
            getPointDef = CType(HMapBlockInfos("TORTERIOKey_" + BlockName.ToUpper), Type2Block)
        End If
    End Function

    ''' <summary>
    ''' Increments the run of digits at the end of a point number and keeps its width, but only when
    ''' the HMapAG_BlockInsert_PnrCount setting is on; otherwise the input is returned unchanged.
    ''' </summary>
    Public Shared Function getNextPNr(ByVal PNr As String) As String

        If My.Settings.HMapAG_BlockInsert_PnrCount Then
            Dim ceNumbers As String = "0123456789"

            Dim s As String = PNr
            ' Nothing or "" is treated as "0", so the next number is "1".
            If s Is Nothing Then s = ""
            If s.Length = 0 Then s = "0"

            ' A number that does not end in a digit gets a "0" appended, so "AB" becomes "AB0" and
            ' then "AB1".
            If ceNumbers.IndexOf(Right(s, 1)) < 0 Then
                s = s & "0"
            End If

            ' n1 becomes the start of the trailing digit run; when every character is a digit, no
            ' break happens and n1 stays 0, so "007" becomes "008".
            Dim n1 As Integer = 0
            For n = (s.Length - 1) To 0 Step -1
                If ceNumbers.IndexOf(s.Substring(n, 1)) < 0 Then
                    n1 = n + 1
                    Exit For
                End If
            Next n

            Dim iVal As Integer = CInt(Val(s.Substring(n1))) + 1
            ' The zero-padded format keeps the width, so "P09" gives "P10"; when the count
            ' overflows the width, the result grows, so "P99" gives "P100".
            getNextPNr = s.Substring(0, n1) + Format(iVal, StrDup(s.Length - n1, "0"))
        Else
            getNextPNr = PNr
        End If

    End Function
    ''' <summary>
    ''' These properties return the lists in the separator-wrapped form built during loading, for
    ''' example ",A,B,", so callers can test membership with ",NAME,".
    ''' </summary>
    Public Shared ReadOnly Property BlockNames_ALL() As String
        Get
            Return pBlockNames_ALL
        End Get
    End Property
    Public Shared ReadOnly Property BlockNames_PNR() As String
        Get
            Return pBlockNames_PNR
        End Get
    End Property
    Public Shared ReadOnly Property BlockNames_HOEHE() As String
        Get
            Return pBlockNames_HOEHE
        End Get
    End Property
    Public Shared ReadOnly Property BlockNames_WIPEOUT() As String
        Get
            Return pBlockNames_WIPEOUT
        End Get
    End Property
    Public Shared ReadOnly Property BlockNames_ASCIIOUT() As String
        Get
            Return pBlockNames_ASCIIOUT
        End Get
    End Property
    Public Shared ReadOnly Property BlockNames_AUTOSCALE() As String
        Get
            Return pBlockNames_AUTOSCALE
        End Get
    End Property
    Public Shared ReadOnly Property BlockNames_GNR() As String
        Get
            Return pBlockNames_GNR
        End Get
    End Property
End Class
