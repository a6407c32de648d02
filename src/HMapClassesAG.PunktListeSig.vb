' These classes back AutoCAD commands that are configured in a property grid and then started.
' AGPunktListe exports selected survey point blocks to an XLSX sheet with EPPlus, with one row per
' point. Its rounding, column order and file options are saved in My.Settings before each run and
' again after a run that logged no new messages. AGPunktInterpolate hands its work to
' AppGlobal.interpolatePoints, and AGBoesch, AGMauer, AGTreppe and AGZaun put a matching detail
' object into the grid when called from the menu. AGTextScale loads its scale factor and relative
' flag from My.Settings when it is constructed. Each startCommand takes the message log ID first
' and at the end shows only the messages added after it.
Imports System.IO
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports TORTERIO.TORTERIOTools.TORTERIOStrings
Imports TORTERIO.TORTERIOTools.TORTERIODkmTools
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports TORTERIO.HMapSymbols
Imports TORTERIO.HMapObjects
Imports TORTERIO.HMapValisDbConnector
Imports TORTERIO.HMapTools
Imports TORTERIO.HMapVerkDB2
Imports TORTERIO.TORTERIOGisConnector
Imports OfficeOpenXml
Imports OfficeOpenXml.Style
Imports TORTERIO.TORTERIOTools

Partial Public Class HMapClassesAG

    Partial Public Class AGPunktListe
        Inherits HMapClassBaseAG

        ''' <summary>
        ''' Number of decimals for X and Y. The export passes it to Math.Round, which accepts 0 to
        ''' 15 digits, and also builds the cell number format from it. For example, 3 rounds
        ''' 12.34567 to 12.346 and displays it as "0.000".
        ''' </summary>
        <DisplayName("Rundung Koordinaten")>
        <Description("Anzahl Dezimalstellen für Koordinatenwerte")>
        <Category("Punktliste")>
        Public Property CoordRound() As Integer
            Get
                Return pCoordRound
            End Get
            Set(ByVal Value As Integer)
                pCoordRound = Value
            End Set
        End Property

        ''' <summary>
        ''' Number of decimals for Z, used like CoordRound but only for column 4. For example, 2
        ''' turns 412.3456 into 412.35 with the format "0.00".
        ''' </summary>
        <DisplayName("Rundung Höhe")>
        <Description("Anzahl Dezimalstellen für Höhenwerte")>
        <Category("Punktliste")>
        Public Property ElevRound() As Integer
            Get
                Return pElevRound
            End Get
            Set(ByVal Value As Integer)
                pElevRound = Value
            End Set
        End Property

        ''' <summary>
        ''' The converter limits the grid to the two entries in ColumnOrderTypeConverter.
        ''' startCommand compares this text with pValuesToShow to decide whether X or Y goes into
        ''' column 2. Text that matches neither entry gets the same layout as the second entry.
        ''' </summary>
        <DisplayName("Spaltenreihenfolge")>
        <Description("Reihenfolge der Spalten in der Ausgabedatei")>
        <Category("Punktliste")>
        <TypeConverter(GetType(ColumnOrderTypeConverter))>
        Public Property ColumnOrder() As String
            Get
                Return pColumnOrder
            End Get
            Set(ByVal Value As String)
                pColumnOrder = Value
            End Set
        End Property

        ''' <summary>
        ''' Runs the export in this order: resolve the output path, handle an existing file, select
        ''' and collect the blocks, write and save the workbook, then optionally open it. Each step
        ''' runs only while canContinue is still True, so the first failure skips every later step.
        ''' </summary>
        Public Function startCommand() As Boolean

            ' Snapshot of the message log. After the run, only messages logged past this ID are
            ' shown.
            Dim LastMsgID As Long = MessagesLastID()

            Dim pDwg As Document = Nothing
            Dim pLock As DocumentLock = Nothing
            Dim pTR As Transaction = Nothing
            Dim canContinue As Boolean = True

            Try 'globaler Try-Block

                ' The grid values are stored before anything can fail, so they become the defaults
                ' even for an aborted export.
                saveAsDefaults()

                pDwg = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
                ' The transaction is only used to read block data through getCacheData. It is
                ' never committed and is disposed in Finally.
                pTR = pDwg.Database.TransactionManager.StartTransaction

                ' #1: Dateiname Ausgabedatei ermitteln
                Dim actDrawingFilenName As String = pDwg.Database.Filename
                Dim localBaseFilename As String = actDrawingFilenName
                Dim localFileName As String = pFileName

                ' The placeholder is matched regardless of case. The whole path is uppercased
                ' before the replacement, so "<<DrawingName>>_pkt.xlsx" with drawing
                ' "C:\Plan\A1.dwg" becomes "C:\PLAN\A1_PKT.XLSX", which Windows resolves to the
                ' same folder.
                If localFileName.ToUpper.Contains("<<DrawingName>>".ToUpper) Then
                    ' Only these three four-character extensions are cut off. Any other drawing
                    ' name is inserted whole, extension included.
                    If localBaseFilename.ToUpper.EndsWith(".DWG") OrElse localBaseFilename.ToUpper.EndsWith(".DWT") OrElse localBaseFilename.ToUpper.EndsWith(".DXF") Then
                        localBaseFilename = Left(localBaseFilename, localBaseFilename.Length - 4)
                    End If
                    localFileName = localFileName.ToUpper.Replace("<<DrawingName>>".ToUpper, localBaseFilename)
                End If

                ' #2: Falls Datei bereits existiert und überschrieben werden soll, Datei löschen
                If My.Computer.FileSystem.FileExists(localFileName) Then
                    ' With pFileOverwrite set, the file is deleted without asking. Otherwise the
                    ' user decides in a Yes/No box.
                    Dim reallyOverwrite As Boolean = pFileOverwrite
                    If reallyOverwrite = False Then
                        If MsgBox("Bestehende Datei überschreiben?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                            reallyOverwrite = True
                        End If
                    End If

                    If reallyOverwrite Then
                        Try
                            ' A delete that fails, for example on a locked file or missing rights,
                            ' is logged and stops the export.
                            My.Computer.FileSystem.DeleteFile(localFileName)
                        Catch ex As Exception
                            MessageAdd2("Datei kann nicht gelöscht werden ('" & localFileName & "')")
                            canContinue = False
                            Exit Try
                        End Try
                    End If
                End If

                ' Sonderabfrage für vorhandene Datei
                If canContinue Then
                    ' The export also ends up here when the user answered No, because the file is
                    ' still there. This check means an existing file is never written into.
                    If My.Computer.FileSystem.FileExists(localFileName) Then
                        MessageAdd2("Datei existiert bereits, Dateiexport abgebrochen.")
                        canContinue = False
                    End If
                End If

                ' #3: Zu ausgebende Blöcke wählen und Blocklist aufbauen
                Dim punktList As SortedList(Of String, HMapBlock)
                ' The list is keyed by PNrSortStr, so rows come out sorted by that string. When
                ' two selected blocks share a key, only the first one processed is kept.
                punktList = New SortedList(Of String, HMapBlock)()

                If canContinue Then
                    ' Only blocks whose names are in BlockNames_ASCIIOUT can be selected. A
                    ' cancelled or empty selection leaves punktList empty, which is reported
                    ' further down.
                    Dim pSS As SelectionSet = pDwg.Editor.getSelectionSet_ByBlockNames(HMapSymbols.BlockNames_ASCIIOUT, Nothing, True, True, vbCr & "Punkte zum Exportieren wählen (Vermessungpunkte): ")
                    If pSS Is Nothing = False AndAlso pSS.GetObjectIds.Length > 0 Then
                        For Each Selobject As SelectedObject In pSS
                            Dim ObjectID As ObjectId = Selobject.ObjectId
                            Dim blk As HMapBlock = New HMapBlock(ObjectID)

                            If blk Is Nothing = False Then
                                ' Blocks whose getCacheData returns False are skipped without any
                                ' message.
                                If blk.getCacheData(pTR) Then
                                    If punktList.ContainsKey(blk.PNrSortStr) = False Then
                                        punktList.Add(blk.PNrSortStr, blk)
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If

                If canContinue Then
                    If punktList Is Nothing = False AndAlso punktList.Count > 0 Then
                        Dim xlsPack As ExcelPackage = Nothing
                        Dim xlsSheet As ExcelWorksheet = Nothing

                        Try
                            ' The package is bound to the target path. Nothing reaches the disk
                            ' until Save is called.
                            xlsPack = New ExcelPackage(New FileInfo(localFileName))

                            ' If the package already holds a sheet, the first one is reused.
                            ' Otherwise a sheet named "Punktliste" is created.
                            If xlsPack.Workbook.Worksheets.Count > 0 Then
                                xlsSheet = xlsPack.Workbook.Worksheets(0)
                            Else
                                xlsSheet = xlsPack.Workbook.Worksheets.Add("Punktliste")
                            End If

                            Dim actRowIndex As Integer = 1
                            Dim actColumnIndex As Integer = 1

                            ' These starting values give the layout of the second column order.
                            ' They stay in effect when pColumnOrder matches neither list entry.
                            Dim PntNrColumnIndex As Integer = 3
                            Dim RightColumnIndex As Integer = 2

                            ' Example: with "Pnr/Rechts/Hoch/Z", column 2 gets PntX and column 3
                            ' gets PntY. With the other entry, the two are swapped. Column 1
                            ' always holds the point number, column 4 Z and column 5 the block
                            ' name.
                            If pColumnOrder = ColumnOrderTypeConverter.pValuesToShow(0) Then
                                PntNrColumnIndex = 2
                                RightColumnIndex = 3
                            ElseIf pColumnOrder = ColumnOrderTypeConverter.pValuesToShow(1) Then
                                PntNrColumnIndex = 3
                                RightColumnIndex = 2
                            End If

                            'Spaltenbreiten
                            xlsSheet.Column(PntNrColumnIndex).Width = 14
                            xlsSheet.Column(RightColumnIndex).Width = 14
                            xlsSheet.Column(4).Width = 14

                            ' Layout: the title is in row 1, the drawing path in row 3 and the
                            ' date in row 5, each step of 2 leaving a blank row. Point rows start
                            ' at row 7 without a column header row.
                            xlsSheet.Cells(actRowIndex, actColumnIndex).Value = "Koordiantenverzeichnis"
                            actRowIndex += 2

                            xlsSheet.Cells(actRowIndex, actColumnIndex).Value = "Zeichnung:"
                            xlsSheet.Cells(actRowIndex, (actColumnIndex + 1)).Value = actDrawingFilenName
                            actRowIndex += 2

                            xlsSheet.Cells(actRowIndex, actColumnIndex).Value = "Datum"
                            ' The date text uses the format string from
                            ' My.Settings.HMap_DateFormat.
                            xlsSheet.Cells(actRowIndex, (actColumnIndex + 1)).Value = Format(Now, My.Settings.HMap_DateFormat)
                            actRowIndex += 2

                            Dim TableStartRowIndex As Integer = actRowIndex

                            ' Rows follow the sorted key order of punktList, not the order in
                            ' which the blocks were selected.
                            For Each blk As HMapBlock In punktList.Values

                                ' The rounded numbers are written as numeric cell values. The
                                ' number formats set below only control how they are displayed.
                                xlsSheet.Cells(actRowIndex, PntNrColumnIndex).Value = Math.Round(blk.PntX, pCoordRound)
                                xlsSheet.Cells(actRowIndex, RightColumnIndex).Value = Math.Round(blk.PntY, pCoordRound)
                                xlsSheet.Cells(actRowIndex, 4).Value = Math.Round(blk.PntZ, pElevRound)

                                xlsSheet.Cells(actRowIndex, 1).Value = blk.PNrSingle
                                xlsSheet.Cells(actRowIndex, 5).Value = blk.BlockName

                                actRowIndex += 1
                            Next

                            ' Each formatted range runs from TableStartRowIndex down to
                            ' actRowIndex. After the loop, actRowIndex already points at the row
                            ' following the last point.
                            Dim IntPointFormatRange1 = xlsSheet.Cells(TableStartRowIndex, RightColumnIndex, actRowIndex, RightColumnIndex)
                            ' Space(n) with blanks replaced by zeros gives n zeros. So n=2
                            ' produces "0.00", and n=0 produces "0.", which TrimEnd reduces to
                            ' "0".
                            IntPointFormatRange1.Style.Numberformat.Format = ("0." & Space(pCoordRound).Replace(" ", "0")).TrimEnd("."c)
                            IntPointFormatRange1.Style.HorizontalAlignment = ExcelHorizontalAlignment.Right

                            Dim IntPointFormatRange2 = xlsSheet.Cells(TableStartRowIndex, PntNrColumnIndex, actRowIndex, PntNrColumnIndex)
                            IntPointFormatRange2.Style.Numberformat.Format = ("0." & Space(pCoordRound).Replace(" ", "0")).TrimEnd("."c)
                            IntPointFormatRange2.Style.HorizontalAlignment = ExcelHorizontalAlignment.Right

                            Dim IntPointFormatRange3 = xlsSheet.Cells(TableStartRowIndex, 4, actRowIndex, 4)
                            ' Same construction as above, but with pElevRound, and applied to the
                            ' Z column only.
                            IntPointFormatRange3.Style.Numberformat.Format = ("0." & Space(pElevRound).Replace(" ", "0")).TrimEnd("."c)

                            xlsPack.Save()
                            xlsPack.Dispose()
                            ' Clearing the reference means the Catch block below will not dispose
                            ' the package a second time if a later line fails.
                            xlsPack = Nothing
                        Catch ex As Exception
                            ' Any failure while creating, filling or saving the workbook is logged
                            ' with the exception. canContinue becomes False, so the file is not
                            ' opened afterwards.
                            MessageAdd2("Fehler beim Anlegen/Schreiben der XLSX-Datei ('" & localFileName & "')", ex)
                            canContinue = False
                            If xlsPack Is Nothing = False Then xlsPack.Dispose()
                        End Try

                    Else
                        ' This is reached when nothing was selected or no selected block passed
                        ' getCacheData.
                        MessageAdd2("Keine exportierbaren Blöcke gewählt, Export abgebrochen")
                        canContinue = False
                    End If
                End If


                If canContinue Then
                    If pFileOpenAfterExport Then
                        Dim startInfo As ProcessStartInfo = New ProcessStartInfo()
                        startInfo.FileName = localFileName
                        ' With UseShellExecute, the file opens in whatever application Windows
                        ' associates with its extension.
                        startInfo.UseShellExecute = True
                        Process.Start(startInfo)
                    End If
                End If

            Catch ex As Exception
                ' Unexpected errors are logged here. Finally still disposes the transaction.
                MessageAdd2("Unbekannter Fehler aufgetreten:", ex)
            Finally
                If pTR Is Nothing = False Then
                    pTR.Dispose()
                    pTR = Nothing
                End If
                If pLock Is Nothing = False Then
                    pLock.Dispose()
                    pLock = Nothing
                End If

            End Try

            ' If the run logged anything, those messages are shown. Only a run without messages
            ' stores the settings a second time.
            If MessagesLastID() > LastMsgID Then
                MessagesShow(LastMsgID)
            Else
                saveAsDefaults()
            End If

        End Function

        ''' <summary>Speichert die akt. Einstellung als Vorgabewerte</summary>
        Public Function saveAsDefaults() As Boolean
            Dim canContinue As Boolean = False

            Try
                ' Each grid value is copied to its own setting. ColumnOrder is kept under
                ' HMapAG_BlockList_ColumnOrder rather than under a PunktListe key.
                My.Settings.HMapAG_PunktListe_FileName = pFileName
                My.Settings.HMapAG_PunktListe_FileOverwrite = pFileOverwrite
                My.Settings.HMapAG_PunktListe_FileOpen = pFileOpenAfterExport
                My.Settings.HMapAG_PunktListe_CoordRoundDigits = pCoordRound
                My.Settings.HMapAG_PunktListe_ElevRoundDigits = pElevRound
                My.Settings.HMapAG_BlockList_ColumnOrder = pColumnOrder
                ' Save persists the values. Any exception in this block is logged instead of being
                ' passed on to the caller.
                My.Settings.Save()


            Catch ex As Exception
                MessageAdd2("Fehler beim Speichern der Vorgabewerte", ex)
            End Try

        End Function

        ''' <summary>Läd die akt. Objekteinstellungen in das Property-Grid.</summary>
        ''' <param name="NewBlockName">Noch nicht implementiert!</param>
        Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean, Optional ByVal NewBlockName As String = "") As Boolean
            'Daten für das Property-Grid aufbereiten ...
            If updateCommandNameOnly = False Then
                ' With updateCommandNameOnly set to True, the grid keeps its current object and
                ' only the command name is refreshed.
                pPG.SelectedObject = Me
            End If
            setCommandName()
        End Function

        ''' <summary>
        ''' Drop-down converter for ColumnOrder. Two parallel arrays map the displayed text to the
        ''' stored text by index. Their entries are currently identical, so a listed value converts
        ''' to itself.
        ''' </summary>
        Public Class ColumnOrderTypeConverter
            Inherits StringConverter
            Private pColl As Collection

            Friend Shared pValuesToUse() As String = {"Pnr/Rechts/Hoch/Z", "Pnr/Hoch/Rechts/Z"}
            Friend Shared pValuesToShow() As String = {"Pnr/Rechts/Hoch/Z", "Pnr/Hoch/Rechts/Z"}

            ''' <summary>
            ''' Returning True makes the property grid show a drop-down list of the standard values.
            ''' </summary>
            Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                Return (True)
            End Function

            ''' <summary>
            ''' Exclusive means the user can only pick a listed entry and cannot type free text.
            ''' </summary>
            Public Overrides Function GetStandardValuesExclusive(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                Return (True)
            End Function

            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As TypeConverter.StandardValuesCollection
                Return (New TypeConverter.StandardValuesCollection(pValuesToUse))
            End Function

            ''' <summary>
            ''' Looks up the displayed text in pValuesToShow and returns the stored value at the
            ''' same index. Unknown text falls back to the first entry, so "abc" becomes
            ''' "Pnr/Rechts/Hoch/Z".
            ''' </summary>
            Public Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
                Dim retVal As String = pValuesToUse(0).ToString
                Dim found As Boolean = False
                For IndI As Integer = pValuesToUse.GetLowerBound(0) To pValuesToUse.GetUpperBound(0)
                    If pValuesToShow(IndI) = CType(value, String) Then
                        retVal = pValuesToUse(IndI).ToString
                        found = True
                        Exit For
                    End If
                Next

                Return retVal
            End Function

            ''' <summary>
            ''' The reverse lookup, comparing the stored value with pValuesToUse through a
            ''' late-bound Object comparison. The result is always a string whatever destinationType
            ''' asks for, and an unmatched value shows as the first display entry.
            ''' </summary>
            Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
                Dim retVal As String = pValuesToShow(0)
                Dim found As Boolean = False
                For IndI As Integer = pValuesToUse.GetLowerBound(0) To pValuesToUse.GetUpperBound(0)
                    If pValuesToUse(IndI) = value Then
                        retVal = pValuesToShow(IndI)
                        found = True
                        Exit For
                    End If
                Next

                Return retVal
            End Function

        End Class


    End Class

    ''' <summary>Klasse, die das Starten des Tools AG_PUNKTINTERPOLATE im Property-Grid simuliert.</summary>
    Public Class AGPunktInterpolate
        Inherits HMapClassBaseAG


        ''' <summary>Kommandoname</summary>
        Private Const thisCommandName As String = "AG_PUNKTINTERPOLATE"

        ''' <summary>Objekteinstellungen.</summary>
        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)
            ' Passes the fixed command name to the base class, which both constructors do.
            MyBase.New(PG, TxtBox, thisCommandName)

        End Sub

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, ByVal calledFrom As ValueSource)
            MyBase.New(PG, TxtBox, thisCommandName, calledFrom)

        End Sub

        <DisplayName("Info")>
        <Description("Keine Eigenschaften / Klick auf 'Start / OK'")>
        <Category("Info")>
        Public ReadOnly Property Info() As String
            Get
                Return "Keine Eigenschaften / Klick auf 'Start / OK'"
            End Get
        End Property 'Info

        Public Function startCommand() As Boolean

            Dim LastMsgID As Long = MessagesLastID()

            Dim pDwg As Document = Nothing
            Dim pLock As DocumentLock = Nothing
            Dim pTR As Transaction = Nothing

            Try 'globaler Try-Block

                pDwg = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument

                ' The interpolation logic lives entirely in AppGlobal.interpolatePoints. This
                ' class only runs it and then redraws the screen.
                AppGlobal.interpolatePoints()

                pDwg.Editor.UpdateScreen()

            Catch ex As Exception
                MessageAdd2("Unbekannter Fehler aufgetreten:", ex)
            Finally
                If pTR Is Nothing = False Then
                    pTR.Dispose()
                    pTR = Nothing
                End If
                If pLock Is Nothing = False Then
                    pLock.Dispose()
                    pLock = Nothing
                End If

            End Try

            ' New messages are shown as in the point export. Unlike that command, no defaults are
            ' saved here.
            If MessagesLastID() > LastMsgID Then
                MessagesShow(LastMsgID)
            End If

        End Function

        ''' <summary>Speichert die akt. Einstellung als Vorgabewerte</summary>
        Public Function saveAsDefaults() As Boolean
            Dim canContinue As Boolean = False

            Try

            Catch ex As Exception
                MessageAdd2("Fehler beim Speichern der Vorgabewerte", ex)
            End Try

        End Function

        ''' <summary>Läd die akt. Objekteinstellungen in das Property-Grid.</summary>
        ''' <param name="NewBlockName">Noch nicht implementiert!</param>
        Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean, Optional ByVal NewBlockName As String = "") As Boolean
            'Daten für das Property-Grid aufbereiten ...
            If updateCommandNameOnly = False Then
                ' Same binding rule as the point list: with updateCommandNameOnly set to True,
                ' only the command name changes.
                pPG.SelectedObject = Me
            End If
            setCommandName()
        End Function

    End Class

    ''' <summary>Klasse, die die Notwendigen Aktionen und Eigenschaften für das</summary>
    Partial Public Class AGBoesch
        Inherits HMapClassBaseAG

        ''' <summary>Kommandoname</summary>
        Private Const thisCommandName As String = "AG_BOESCH"

        ''' <summary>Objekteinstellungen.</summary>
        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)
            MyBase.New(PG, TxtBox, thisCommandName)

        End Sub

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, ByVal calledFrom As ValueSource)
            MyBase.New(PG, TxtBox, thisCommandName, calledFrom)

        End Sub

        ''' <summary>Läd die akt. Objekteinstellungen in das Property-Grid.</summary>
        Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean, Optional ByVal NewBlockName As String = "") As Boolean
            'Daten für das Property-Grid aufbereiten ...
            If pCalledFromMenu Then
                ' Each rebind from the menu creates a new AGBoeschDetail. Values edited on a
                ' previous detail object are therefore not carried over.
                If updateCommandNameOnly = False Then
                    pPG.SelectedObject = New AGBoeschDetail(pPG)
                End If
            ElseIf pCalledFromSelectedObject Then
                'Nix tun
            Else
                ' When neither pCalledFromMenu nor pCalledFromSelectedObject is set, this throws,
                ' so setCommandName is not reached.
                Throw New Exception("Not supported yet (not fromMenu as well as not fromSelectedObject)")
            End If

            setCommandName()
        End Function

    End Class

    ''' <summary>Klasse, die die Notwendigen Aktionen und Eigenschaften für das</summary>
    Partial Public Class AGMauer
        Inherits HMapClassBaseAG

        ''' <summary>Kommandoname</summary>
        Private Const thisCommandName As String = "AG_MAUER"

        Private pObjSettings_calledFromMenu As AGMauerDetail = Nothing
        Private pObjSettings_calledFromSelectedObject As AGMauerDetail = Nothing

        ''' <summary>Objekteinstellungen.</summary>
        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)
            MyBase.New(PG, TxtBox, thisCommandName)

        End Sub

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, ByVal calledFrom As ValueSource)
            MyBase.New(PG, TxtBox, thisCommandName, calledFrom)

        End Sub

        ''' <summary>Läd die akt. Objekteinstellungen in das Property-Grid.</summary>
        Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean, Optional ByVal NewBlockName As String = "") As Boolean
            'Daten für das Property-Grid aufbereiten ...
            If pCalledFromMenu Then
                If updateCommandNameOnly = False Then
                    ' Same scheme as AGBoesch: a new AGMauerDetail is bound on every full refresh
                    ' from the menu.
                    pPG.SelectedObject = New AGMauerDetail(pPG)
                End If
            ElseIf pCalledFromSelectedObject Then
                'Nix tun
            Else
                ' Throws unless one of the two call-source flags is set.
                Throw New Exception("Not supported yet (not fromMenu as well as not fromSelectedObject)")
            End If

            setCommandName()
        End Function


    End Class

    ''' <summary>Klasse, die die Notwendigen Aktionen und Eigenschaften für das</summary>
    Partial Public Class AGTreppe
        Inherits HMapClassBaseAG

        ''' <summary>Kommandoname</summary>
        Private Const thisCommandName As String = "AG_TREPPE"

        Private pObjSettings_calledFromMenu As AGTreppeDetail = Nothing
        Private pObjSettings_calledFromSelectedObject As AGTreppeDetail = Nothing

        ''' <summary>Objekteinstellungen.</summary>
        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)
            MyBase.New(PG, TxtBox, thisCommandName)

        End Sub

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, ByVal calledFrom As ValueSource)
            MyBase.New(PG, TxtBox, thisCommandName, calledFrom)

        End Sub

        ''' <summary>Läd die akt. Objekteinstellungen in das Property-Grid.</summary>
        Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean, Optional ByVal NewBlockName As String = "") As Boolean
            'Daten für das Property-Grid aufbereiten ...
            If pCalledFromMenu Then
                If updateCommandNameOnly = False Then
                    ' A new AGTreppeDetail is bound on every full refresh from the menu. A call
                    ' from a selected object leaves the grid unchanged.
                    pPG.SelectedObject = New AGTreppeDetail(pPG)
                End If
            ElseIf pCalledFromSelectedObject Then
                'Nix tun
            Else
                ' Throws unless one of the two call-source flags is set.
                Throw New Exception("Not supported yet (not fromMenu as well as not fromSelectedObject)")
            End If

            setCommandName()
        End Function

    End Class

    ''' <summary>Klasse, die Notwendigen Aktionen und Eigenschaften für das Setzen der Trallengitter-AG-Polygone</summary>
    Partial Public Class AGZaun
        Inherits HMapClassBaseAG

        ''' <summary>Kommandoname</summary>
        Private Const thisCommandName As String = "AG_ZAUN"

        Private pObjSettings_calledFromMenu As AGZaunDetail = Nothing
        Private pObjSettings_calledFromSelectedObject As AGZaunDetail = Nothing

        ''' <summary>Objekteinstellungen.</summary>
        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)
            MyBase.New(PG, TxtBox, thisCommandName)

        End Sub

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, ByVal calledFrom As ValueSource)
            MyBase.New(PG, TxtBox, thisCommandName, calledFrom)

        End Sub

        ''' <summary>Läd die akt. Objekteinstellungen in das Property-Grid.</summary>
        Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean, Optional ByVal NewBlockName As String = "") As Boolean
            'Daten für das Property-Grid aufbereiten ...
            If pCalledFromMenu Then
                If updateCommandNameOnly = False Then
                    ' A new AGZaunDetail is bound on every full refresh from the menu.
                    pPG.SelectedObject = New AGZaunDetail(pPG)
                End If
            ElseIf pCalledFromSelectedObject Then
                'Nix tun
            Else
                ' Throws unless one of the two call-source flags is set.
                Throw New Exception("Not supported yet (not fromMenu as well as not fromSelectedObject)")
            End If

            setCommandName()
        End Function

    End Class

    ''' <summary>Klasse, die die notwendigen Aktionen und Eigenschaften für das Skalieren von Texten beinhaltet</summary>
    Partial Public Class AGTextScale
        Inherits HMapClassBaseAG


        ''' <summary>Kommandoname</summary>
        Private Const thisCommandName As String = "AG_TEXTSCALE"

        Private pScaleFactor As Double
        Private pScaleFactorIsRelative As Boolean

        ''' <summary>Objekteinstellungen.</summary>
        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)
            ' Both constructors load the factor and the relative flag from My.Settings, so each
            ' new instance starts from the stored defaults.
            MyBase.New(PG, TxtBox, thisCommandName)

            'Laden der akt. Grundeinstellungen
            pScaleFactor = My.Settings.HMapAG_TextScale_ScaleFactor
            pScaleFactorIsRelative = My.Settings.HMapAG_TextScale_ScaleFactorIsRelative

        End Sub

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, ByVal calledFrom As ValueSource)
            MyBase.New(PG, TxtBox, thisCommandName, calledFrom)

            'Laden der akt. Grundeinstellungen
            pScaleFactor = My.Settings.HMapAG_TextScale_ScaleFactor
            pScaleFactorIsRelative = My.Settings.HMapAG_TextScale_ScaleFactorIsRelative

        End Sub

        <DisplayName("Skalierfaktor")>
        <Description("Skalierfaktor für Text")>
        <Category("Text skalieren")>
        Public Property ScaleFactor() As Double
            Get
                Return pScaleFactor
            End Get
            Set(ByVal Value As Double)
                ' A value of zero or less is refused with a message, and the previous factor
                ' stays. Entering 0 while the factor is 1.5 therefore leaves it at 1.5.
                If Value <= 0 Then
                    MsgBox("Wert 'Skalierfaktor' muss > 0.0 sein")
                Else
                    pScaleFactor = Value
                End If
            End Set
        End Property

        <DisplayName("Skalierfaktor ist Relativangabe")>
        <Description("Skalierfaktor ist 'relativ' zu aktueller Skalierung (Multiplikator) oder 'absolut' ... dann wird dem Text dieser Wert als Texthöhe.")>
        <Category("Text skalieren")>
        Public Property ScaleFactorIsRelativ() As Boolean
            Get
                Return pScaleFactorIsRelative
            End Get
            Set(ByVal Value As Boolean)
                ' The flag is only stored here. The description attribute reads it as a multiplier
                ' when True and as an absolute text height when False.
                pScaleFactorIsRelative = Value
            End Set
        End Property

    End Class


End Class
