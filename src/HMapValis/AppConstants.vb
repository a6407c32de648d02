' Holds the shared names, colours and flags for Valis layers, blocks and extended-entity-data
' application names, and finds three symbol block files when first asked. Each block-file getter
' gets its root folder from DwgTools.getValisSymbolFolder, searches it recursively, and keeps the
' first hit in module fields so later calls skip the disk search. Misses are searched again on
' every call but reported only once. Two string helpers rewrite text: one replaces umlauts and
' forbidden characters in names, the other turns specific character pairs from database text into
' umlauts.
Imports System.IO
Imports TORTERIO.TORTERIOTools

Namespace HMapValis
Module AppConstants
  Public Const ValisGisMaxQueryCountWarningLimit = 10000

  'Layer für Geometrie von GIS-Elemente LayerPrefix mit RV_ oder AV_
  'Dies ist eine Basisgometrie die nicht direkt angezeigt wird
  Public Const ValisGisBase_LayerNamePrefix = "ValisGisBaseGeom"

  ''' <summary>
  ''' Each base-geometry layer name below repeats the ValisGisBase_LayerNamePrefix text, then an
  ''' underscore and a kind, but as its own literal, so changing the prefix constant does not rename
  ''' these layers.
  ''' </summary>
  Public Const ValisGisBase_Point_LayerName = "ValisGisBaseGeom_Point"
  Public Const ValisGisBase_Point_LayerColor As Short = 253
  Public Const ValisGisBase_Point_BlockName = "ValisGisPoint"
  Public Const ValisGisBase_PointBlock_AttVisible = True
  Public Const ValisGisBase_PointBlock_AttFill = False
  Public Const ValisGisBase_PointBlock_AttID = "VALIS_ID"
  Public Const ValisGisBase_PointBlock_AttCODE = "VALIS_CODE"
  Public Const ValisGisBase_PointBlock_AttHOEHE = "HOEHE"
  Public Const ValisGisBase_PointBlock_AttPNR = "PNR"

  Public Const ValisGisBase_Line_LayerName = "ValisGisBaseGeom_Line"
  Public Const ValisGisBase_Line_LayerColor As Short = 253
  Public Const ValisGisBase_Line_create3D As Boolean = False

  Public Const ValisGisBase_HektarMarker_LayerName = "ValisGisBaseGeom_Hektar"
  Public Const ValisGisBase_HektarMarker_LayerColor As Short = 253

  Public Const ValisDispRep_HektarMarker_BlockName = "ValisHektarMarke"
  Public Const ValisDispRep_HektarMarker_LayerName = "ValisDispRepHektar"
  Public Const ValisDispRep_HektarMarker_LayerColor As Short = 252

  Public Const ValisGisBase_Beschriftung_LayerName = "ValisGisBaseGeom_Besch"
  Public Const ValisGisBase_Beschriftung_LayerColor As Short = 253

  Public Const ValisGisBase_BemassungBlock_LayerName = "ValisGisBaseGeom_Bemass"
  Public Const ValisGisBase_BemassungBlock_LayerColor As Short = 253

  Public Const ValisGisBase_Flaeche_LayerName = "ValisGisBaseGeom_Flaeche"
  Public Const ValisGisBase_Flaeche_LayerColor As Short = 254

  Public Const ValisDispRepLabelBlock_BlockName = "ValisDispRepLabel"
  ''' <summary>
  ''' Cache for getValisDispRepLabel_BlockNameFile: the resolved path, whether a search has
  ''' succeeded, and whether the not-found message has already been sent.
  ''' </summary>
  Private pDispRepLabelBlock_FullFileName As String = ""
  Private pDispRepLabelBlock_FullFileName_Evaluated As Boolean = False
  Private pDispRepLabelBlock_FullFileName_notFoundMessageOut As Boolean = False
  ''' <summary>
  ''' Returns the full path of the label block file, or an empty string if the symbol folder is
  ''' unavailable or nothing matches. The trimmed constant gets ".dwg" unless it already ends in
  ''' that in any letter case, so "ValisDispRepLabel" is searched as "ValisDispRepLabel.dwg" in the
  ''' folder and all its subfolders.
  ''' </summary>
  Public Function getValisDispRepLabel_BlockNameFile() As String
    ' Only a successful search sets the evaluated flag, so after a miss every call searches the
    ' disk again.
    If pDispRepLabelBlock_FullFileName_Evaluated = False Then
      Dim symbFolder As String = DwgTools.getValisSymbolFolder
      If Not String.IsNullOrWhiteSpace(symbFolder) Then
        If Not String.IsNullOrWhiteSpace(ValisDispRepLabelBlock_BlockName) Then
          Dim sName As String = ValisDispRepLabelBlock_BlockName.Trim
          If sName.ToUpper.EndsWith(".DWG") = False Then
            sName &= ".dwg"
          End If

          ' The file name is used as the search pattern, and the first path GetFiles returns is
          ' the one kept when several subfolders hold a match.
          Dim foundFiles As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(
            symbFolder, FileIO.SearchOption.SearchAllSubDirectories, sName)

          If Not foundFiles Is Nothing AndAlso foundFiles.Count > 0 Then
            pDispRepLabelBlock_FullFileName = foundFiles(0)
            pDispRepLabelBlock_FullFileName_Evaluated = True
          End If
        End If
      End If

      ' The message flag is kept apart from the evaluated flag, so a lasting miss is reported once
      ' while lookups keep retrying.
      If pDispRepLabelBlock_FullFileName_Evaluated = False Then
        pDispRepLabelBlock_FullFileName = ""
        If pDispRepLabelBlock_FullFileName_notFoundMessageOut = False Then
          TORTERIOMessaging.MessageAdd2("ValisDispRepLabelBlock nicht gefunden, Name: '" & ValisDispRepLabelBlock_BlockName & "'")
          pDispRepLabelBlock_FullFileName_notFoundMessageOut = True
        End If
      End If
    End If

    Return pDispRepLabelBlock_FullFileName
  End Function


  Private pDispRepHektarMarkerBlock_FullFileName As String = ""
  Private pDispRepHektarMarkerBlock_FullFileName_Evaluated As Boolean = False
  Private pDispRepHektarMarkerBlock_FullFileName_notFoundMessageOut As Boolean = False
  ''' <summary>
  ''' Same lazy lookup as getValisDispRepLabel_BlockNameFile, with its own three cache fields, for
  ''' the hektar marker block file.
  ''' </summary>
  Public Function getValisDispRepHektarMarker_BlockNameFile() As String
    If pDispRepHektarMarkerBlock_FullFileName_Evaluated = False Then
      Dim symbFolder As String = DwgTools.getValisSymbolFolder
      If Not String.IsNullOrWhiteSpace(symbFolder) Then
        If Not String.IsNullOrWhiteSpace(ValisDispRep_HektarMarker_BlockName) Then
          Dim sName As String = ValisDispRep_HektarMarker_BlockName.Trim
          If sName.ToUpper.EndsWith(".DWG") = False Then
            sName &= ".dwg"
          End If

          Dim foundFiles As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(
            symbFolder, FileIO.SearchOption.SearchAllSubDirectories, sName)

          If Not foundFiles Is Nothing AndAlso foundFiles.Count > 0 Then
            pDispRepHektarMarkerBlock_FullFileName = foundFiles(0)
            pDispRepHektarMarkerBlock_FullFileName_Evaluated = True
          End If
        End If
      End If

      If pDispRepHektarMarkerBlock_FullFileName_Evaluated = False Then
        pDispRepHektarMarkerBlock_FullFileName = ""
        If pDispRepHektarMarkerBlock_FullFileName_notFoundMessageOut = False Then
          TORTERIOMessaging.MessageAdd2("ValisDispRepHektarMarkerBlock nicht gefunden, Name: '" & ValisDispRep_HektarMarker_BlockName & "'")
          pDispRepHektarMarkerBlock_FullFileName_notFoundMessageOut = True
        End If
      End If
    End If

    Return pDispRepHektarMarkerBlock_FullFileName
  End Function

  Public Const ValisGisLabelBlock_BlockName = "ValisLabelBase"
  Private pValisGisLabelBlock_FullFileName As String = ""
  Private pValisGisLabelBlock_FullFileName_Evaluated As Boolean = False
  Private pValisGisLabelBlock_FullFileName_notFoundMessageOut As Boolean = False
  ''' <summary>
  ''' Same lazy lookup again, with its own three cache fields, for the GIS label base block file.
  ''' </summary>
  Public Function getValisGisLabel_BlockNameFile() As String
    If pValisGisLabelBlock_FullFileName_Evaluated = False Then
      Dim symbFolder As String = DwgTools.getValisSymbolFolder
      If Not String.IsNullOrWhiteSpace(symbFolder) Then
        If Not String.IsNullOrWhiteSpace(ValisGisLabelBlock_BlockName) Then
          Dim sName As String = ValisGisLabelBlock_BlockName.Trim
          If sName.ToUpper.EndsWith(".DWG") = False Then
            sName &= ".dwg"
          End If

          Dim foundFiles As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(
            symbFolder, FileIO.SearchOption.SearchAllSubDirectories, sName)

          If Not foundFiles Is Nothing AndAlso foundFiles.Count > 0 Then
            pValisGisLabelBlock_FullFileName = foundFiles(0)
            pValisGisLabelBlock_FullFileName_Evaluated = True
          End If
        End If
      End If

      If pValisGisLabelBlock_FullFileName_Evaluated = False Then
        pValisGisLabelBlock_FullFileName = ""
        If pValisGisLabelBlock_FullFileName_notFoundMessageOut = False Then
          TORTERIOMessaging.MessageAdd2("ValisGisLabelBlock nicht gefunden, Name: '" & ValisGisLabelBlock_BlockName & "'")
          pValisGisLabelBlock_FullFileName_notFoundMessageOut = True
        End If
      End If
    End If

    Return pValisGisLabelBlock_FullFileName
  End Function

  ''' <summary>
  ''' EED application names are built by concatenation at compile time, e.g.
  ''' ValisEEDAppName_GisBaseData is "ValisGisBaseData" and ValisEEDAppName_EntType_GisPunkt is
  ''' "ValisGisPunkt".
  ''' </summary>
  Public Const ValisEEDAppName_Prefix = "Valis"
  Public Const ValisEEDAppName_GisBaseData = ValisEEDAppName_Prefix & "GisBaseData"
  Public Const ValisEEDAppName_GisBaseData_TBNamePrefix = ValisEEDAppName_Prefix & "Table_"
  Public Const ValisEEDAppName_DispRepBaseData = ValisEEDAppName_Prefix & "DispRep"

  Public Const ValisEEDAppName_EntType_GisPunkt = ValisEEDAppName_Prefix & "GisPunkt"
  Public Const ValisEEDAppName_EntType_GisGrafik = ValisEEDAppName_Prefix & "GisGrafik"
  Public Const ValisEEDAppName_EntType_GisSymbol = ValisEEDAppName_Prefix & "GisSymbol"
  Public Const ValisEEDAppName_EntType_GisFlaeche = ValisEEDAppName_Prefix & "GisFlaeche"
  Public Const ValisEEDAppName_EntType_GisBemass = ValisEEDAppName_Prefix & "GisBemass"

  ''' <summary>
  ''' The three arrays are parallel: one index gives a segment type ID, its display name and its
  ''' table name. Index and ID match up to index 6, but 7 is absent from the IDs, so ID 8 sits at
  ''' index 7 and maps to "Raster" and "RASTER". Keep all three the same length and order when
  ''' editing.
  ''' </summary>
  Public ValisSegmentType_IDs() As Integer = {0, 1, 2, 3, 4, 5, 6, 8}
  Public ValisSegmentType_ObjectTypeNames() As String = {"Punkt", "Beschriftung", "Symbol", "Netzmarke", "Verbindung", "Bemassung", "Fläche", "Raster"}
  Public ValisSegmentType_TableNames() As String = {"PUNKT", "BESCH", "SYMBOL", "HEKTAR", "GRAFIK", "BEMASS", "FLAECHE", "RASTER"}

  Public Const ValisColumnName_ObjectID = "V_ObjID"
  Public Const ValisDbNullStr = "<DbNull>"

  Public Const ValisXDictKeySep = "$"

  Public Const TREE_SETTINGS_DisplayName As String = "Einstellungen"
  Public Const TREE_FILES_DisplayName As String = "Dateien"


  Public Const ValisAcadDefNames_PREFIX = "Valis"
  Public Const ValisAcadDefNames_SUFFIX = ""
  Public Const ValisDwgSettings_EEDAppName = "ValisDwgSettings"

  'Layer für Punkt-objekt
  Public Const ValisGisPointBlock_LayerName = "ValisGisPoint"
  Public Const ValisGisPointBlock_LayerViewportFreeze As Boolean = True
  Public Const ValisGisPointBlock_LayerColorIndex As Short = 254

  'Layer für Linien-Objekte (Bogen etc.)
  Public Const ValisGisLine_LayerName = "ValisGisLine"
  Public Const ValisGisLine_LayerViewportFreeze As Boolean = True
  Public Const ValisGisLine_LayerColorIndex As Short = 254

  Public Const ValisGisLabelBlock_LayerName = "ValisGisLabel"
  Public Const ValisGisLabelBlock_LayerViewportFreeze As Boolean = True
  Public Const ValisGisLabelBlock_LayerColorIndex As Short = 254

  'Eigenes EE-Daten-Segment für GIS-Basisdatenobjekte
  Public Const ValisGisBaseGraphic_EEDAppName = "ValisGisBaseGraphic"
  Public Const ValisGisSourceData_EEDAppName2 = "ValisGisSourceData"

  Public Const ValisEEDAppName_GisBaseDataChangedFlag = "ValisGisBaseChangedFlag"

  Public Const ValisGisBase_LayerColorIndex As Short = 254

  Public Const ValisGisBase_ZoomExtentsAfterImport As Boolean = True


  Public Const ValisDispRep_LayerName = "DispRep"
  Public Const ValisDispRep_LayerColorIndex As Short = 30

  Public Const ValisDispRep_TextLineSpaceFactor As Double = 1.8
  Public Const ValidDispRep_TextWidthFactorDefault As Double = 0.75

  Public Const ValisView_EEDAppName = "ValisView"

  Public Const ValisView_LayerName = "ValisView"
  Public Const ValisView_LayerColorIndex As Short = 254

  Public Const MessagesShowGrouped As Boolean = True

  'Für eine saubere Namensgebung ungültige Zeichen müssen durch ein gültiges ersetzt werden
  '\ / :* ? " < > |
  'Symbole ; , = gehen im Linux nicht?
  Private Const disallowedCharForNAMES = "\/|:;"",'=*?<>"
  Private Const disallowedCharReplacement = "$"

  ''' <summary>
  ''' Walks SourceName one character at a time. Uppercase Ä, Ö and Ü become AE, OE and UE, ß becomes
  ''' SS, and any character in disallowedCharForNAMES becomes "$". Everything else is copied,
  ''' including lowercase umlauts. Example: "MÜLL/Ä" gives "MUELL$AE". SourceName must not be
  ''' Nothing, since its Length is read first.
  ''' </summary>
  Public Function convertToValidName(ByVal SourceName As String) As String
    Dim NewName As String = ""
    Dim checkName As String = SourceName
    While checkName.Length > 0
      Dim acChar As String = Strings.Left(checkName, 1)

      If acChar = "Ä" Then
        NewName = NewName & "AE"
      ElseIf acChar = "Ö" Then
        NewName = NewName & "OE"
      ElseIf acChar = "Ü" Then
        NewName = NewName & "UE"
      ElseIf acChar = "ß" Then
        NewName = NewName & "SS"
      ElseIf acChar.Trim.IndexOfAny(disallowedCharForNAMES.ToCharArray) >= 0 Then
        NewName = NewName & "$"
      Else
        NewName = NewName & acChar

      End If
      ' Mid from position 2 drops the first character; for a one-character string it yields an
      ' empty string, which ends the loop.
      checkName = Mid(checkName, 2)
    End While

    convertToValidName = NewName
  End Function

  ''' <summary>
  ''' Replaces two pairs ending in "?": a double quote followed by "?" becomes Ö, and G followed by
  ''' "?" becomes Ä, so a quote then "?L" gives "ÖL". Any other "?" is left as is. SourceStr must
  ''' not be Nothing.
  ''' </summary>
  Public Function convertOracleStr(ByVal SourceStr As String) As String
    Dim convStr As String = SourceStr
    If convStr.Contains("?") Then
      'Oracle-DB meldet falsche Zeichen 
    End If

    If convStr.Contains("""" & "?") Then
      convStr = convStr.Replace("""" & "?", "Ö")
    End If

    If convStr.Contains("G" & "?") Then
      convStr = convStr.Replace("G" & "?", "Ä")
    End If


    Return convStr
  End Function

End Module

End Namespace
