''' <summary>
''' Symboldefinition (Punktsymbol der Bibliothek): &lt;Block&gt;.DWG mit der Beschreibung &lt;Block&gt;.cfg im selben Ordner.
''' Der Blockname ist der Dateiname. Die cfg-Datei besteht aus Zeilen "SCHLÜSSEL=Wert" (Groß/Klein egal);
''' Leerzeilen und Zeilen mit "#" oder "'" am Anfang sind Kommentare:
'''   GROUP=Vermessungspunkte        Gruppe in der Symbolauswahl (Vorgabe: Name des Ordners)
'''   PNR=1, HOEHE=1, WIPEOUT=0, ASCIIOUT=1, AUTOSCALE=1, GNR=0, DKMNUTZUNG=0   Merkmale (1/0)
'''   SCALETOPLANSCALE=1             Symbolgröße folgt dem Planmaßstab (0 = nein)
'''   AUTOROTATE=0, AUTOROTATEANGLE=0   Drehart (AutoRotateTypes) und Zusatzwinkel in Grad (die AutoRotate-Datei überschreibt)
'''   PROPERTY=HOEHE|0.00            Eigenschaft: NAME[|Format[|INT/DBL/DATE/STR]]; eine Zeile je Eigenschaft
'''   ATTRIBUTE=H;H;&lt;HOEHE&gt;;1      Attributvorlage: Attributname (Tag der Definition);Tag-Vorlage;Text-Vorlage;immer sichtbar (1/0)
''' </summary>
<Serializable>
Public Class Type2Block

    Public Property BlockName As String = ""
    ''' <summary>Vollständiger Pfad der Symbolzeichnung.</summary>
    Public Property BlockFullName As String = ""
    Public Property GroupName As String = ""
    Public Property IncludesPNR As Boolean
    Public Property IncludesHOEHE As Boolean
    Public Property IncludesWIPEOUT As Boolean
    Public Property IncludesASCIIOUT As Boolean
    Public Property IncludesAUTOSCALE As Boolean
    Public Property IncludesGNR As Boolean
    ''' <summary>Symbol einer DKM-Nutzung (Benützungsart).</summary>
    Public Property IsDkmNutzung As Boolean
    ''' <summary>&gt; 0: das Symbol wird auf Planmaßstab/1000 skaliert.</summary>
    Public Property ScaleToPlanscale As Integer
    ''' <summary>Drehart beim Einfügen (AutoRotateTypes).</summary>
    Public Property AutoRotate As Integer
    Public Property AutoRotateAngleRad As Double
    ''' <summary>Eigenschaften (Type2BlockProperties), Schlüssel "TORTERIOKey_" + Name.</summary>
    Public Property Properties As New Collection
    ''' <summary>Attributvorlagen (Type2BlockAttributes), Schlüssel "TORTERIOKey_" + Attributname.</summary>
    Public Property Attributes As New Collection

    ''' <summary>
    ''' Liest die Symbolbeschreibung &lt;Block&gt;.cfg; die Zeichnung ist &lt;Block&gt;.DWG daneben.
    ''' Nothing, wenn die Datei nicht lesbar ist (Fehler werden gemeldet).
    ''' </summary>
    Public Shared Function Point_ReadCfgFile(ByVal cfgPath As String) As Type2Block
        Try
            ' Pfade der Bibliothek mit "\" gelten auch dort, wo "/" das Trennzeichen ist
            cfgPath = cfgPath.Replace("\"c, IO.Path.DirectorySeparatorChar)
            Dim fName As String = IO.Path.GetFileNameWithoutExtension(cfgPath)
            Dim fDir As String = IO.Path.GetDirectoryName(cfgPath)
            Dim ret As New Type2Block With {.BlockName = fName, .GroupName = IO.Path.GetFileName(fDir)}
            ' die Zeichnung hat die Endung der Bibliothek (".DWG"), sonst ".dwg"
            ret.BlockFullName = IO.Path.ChangeExtension(cfgPath, ".DWG")
            If Not IO.File.Exists(ret.BlockFullName) AndAlso IO.File.Exists(IO.Path.ChangeExtension(cfgPath, ".dwg")) Then ret.BlockFullName = IO.Path.ChangeExtension(cfgPath, ".dwg")

            For Each sLine As String In IO.File.ReadAllLines(cfgPath)
                Dim s As String = sLine.Trim
                If s.Length = 0 OrElse s.StartsWith("#") OrElse s.StartsWith("'") OrElse s.IndexOf("=") <= 0 Then Continue For
                Dim sKey As String = s.Substring(0, s.IndexOf("=")).Trim.ToUpper
                Dim sVal As String = s.Substring(s.IndexOf("=") + 1).Trim
                Select Case sKey
                    Case "GROUP" : If sVal.Length > 0 Then ret.GroupName = sVal
                    Case "PNR" : ret.IncludesPNR = Val(sVal) <> 0
                    Case "HOEHE" : ret.IncludesHOEHE = Val(sVal) <> 0
                    Case "WIPEOUT" : ret.IncludesWIPEOUT = Val(sVal) <> 0
                    Case "ASCIIOUT" : ret.IncludesASCIIOUT = Val(sVal) <> 0
                    Case "AUTOSCALE" : ret.IncludesAUTOSCALE = Val(sVal) <> 0
                    Case "GNR" : ret.IncludesGNR = Val(sVal) <> 0
                    Case "DKMNUTZUNG" : ret.IsDkmNutzung = Val(sVal) <> 0
                    Case "SCALETOPLANSCALE" : ret.ScaleToPlanscale = CInt(Val(sVal))
                    Case "AUTOROTATE" : ret.AutoRotate = CInt(Val(sVal))
                    Case "AUTOROTATEANGLE" : ret.AutoRotateAngleRad = Val(sVal.Replace(",", ".")) * Math.PI / 180
                    Case "PROPERTY"
                        Dim prp As New Type2BlockProperties(sVal)
                        If prp.PropName.Length > 0 AndAlso Not ret.Properties.Contains("TORTERIOKey_" & prp.PropName) Then
                            ret.Properties.Add(prp, "TORTERIOKey_" & prp.PropName)
                        End If
                    Case "ATTRIBUTE"
                        Dim att As New Type2BlockAttributes(sVal)
                        If att.AttName.Length > 0 AndAlso Not ret.Attributes.Contains("TORTERIOKey_" & att.AttName.ToUpper) Then
                            ret.Attributes.Add(att, "TORTERIOKey_" & att.AttName.ToUpper)
                        End If
                End Select
            Next
            ' PNR/HOEHE/GNR sind immer auch Eigenschaften
            For Each sName As String In {If(ret.IncludesPNR, "PNR", ""), If(ret.IncludesHOEHE, "HOEHE", ""), If(ret.IncludesGNR, "GNR", "")}
                If sName.Length > 0 AndAlso Not ret.Properties.Contains("TORTERIOKey_" & sName) Then ret.Properties.Add(New Type2BlockProperties(sName), "TORTERIOKey_" & sName)
            Next
            Return ret
        Catch ex As Exception
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler beim Lesen der Symbolbeschreibung '" & cfgPath & "'",
                                                                "TORTERIO.HMap.Type2Block.Point_ReadCfgFile", ex,
                                                                TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Err, False, Nothing)
            Return Nothing
        End Try
    End Function

    ''' <summary>Attributvorlage zum Attributnamen (Tag der Attributdefinition), sonst Nothing.</summary>
    Public Function getAttribute(ByVal AttName As String) As Type2BlockAttributes
        If String.IsNullOrEmpty(AttName) OrElse Not Attributes.Contains("TORTERIOKey_" & AttName.ToUpper) Then Return Nothing
        Return CType(Attributes("TORTERIOKey_" & AttName.ToUpper), Type2BlockAttributes)
    End Function

End Class

''' <summary>
''' Eigenschaft eines Symbols aus "NAME|Format|Typ" (Format und Typ optional), z.B. "HOEHE|0.00" oder "DATUM|dd.MM.yyyy".
''' Ohne Typangabe folgt der Typ aus dem Format: Datumszeichen (d, M, y) = Datum, Dezimalstelle = Dbl, nur Ziffern = Int.
''' </summary>
<Serializable>
Public Class Type2BlockProperties

    Public Enum PropTypeEnum
        Str = 0
        Int = 1
        Dbl = 2
        DateStr = 3
    End Enum

    Public Property PropName As String = ""
    Public Property PropNumberFormat As String = ""
    Public Property PropType As PropTypeEnum = PropTypeEnum.Str

    Public Sub New(ByVal PropDef As String)
        Dim sParts() As String = If(PropDef, "").Split("|"c)
        PropName = sParts(0).Trim.ToUpper
        If sParts.Length > 1 Then PropNumberFormat = sParts(1).Trim
        If sParts.Length > 2 AndAlso sParts(2).Trim.Length > 0 Then
            Select Case sParts(2).Trim.ToUpper
                Case "INT" : PropType = PropTypeEnum.Int
                Case "DBL", "DOUBLE" : PropType = PropTypeEnum.Dbl
                Case "DATE", "DATESTR" : PropType = PropTypeEnum.DateStr
                Case Else : PropType = PropTypeEnum.Str
            End Select
        ElseIf PropNumberFormat.IndexOfAny({"d"c, "M"c, "y"c}) >= 0 Then
            PropType = PropTypeEnum.DateStr
        ElseIf PropNumberFormat.Length > 0 AndAlso PropNumberFormat.Trim("0"c, "#"c, "."c, ","c).Length = 0 Then
            PropType = If(PropNumberFormat.IndexOfAny({"."c, ","c}) >= 0, PropTypeEnum.Dbl, PropTypeEnum.Int)
        End If
    End Sub

    ''' <summary>Nachkommastellen des Formats (z.B. "0.00" = 2), -1 ohne Format.</summary>
    Public ReadOnly Property PropDecPlaces As Integer
        Get
            If PropType <> PropTypeEnum.Dbl AndAlso PropType <> PropTypeEnum.Int Then Return -1
            Dim p As Integer = PropNumberFormat.IndexOfAny({"."c, ","c})
            If p < 0 Then Return If(PropNumberFormat.Length > 0, 0, -1)
            Return PropNumberFormat.Length - p - 1
        End Get
    End Property

End Class

''' <summary>
''' Attributvorlage eines Symbols aus "Attributname;Tag-Vorlage;Text-Vorlage;immer sichtbar", z.B. "PNR;PNR;&lt;PNR&gt;;1".
''' Die Vorlagen enthalten Platzhalter "&lt;EIGENSCHAFT&gt;" oder "&lt;EIGENSCHAFT|Format&gt;"; eine leere Tag-Vorlage ist der Attributname.
''' </summary>
<Serializable>
Public Class Type2BlockAttributes

    Public Property AttName As String = ""
    Public Property TagString As String = ""
    Public Property TextString As String = ""
    Public Property AttVisibleEnable As Boolean

    Public Sub New(ByVal AttDef As String)
        Dim sParts() As String = If(AttDef, "").Split(";"c)
        AttName = sParts(0).Trim
        TagString = If(sParts.Length > 1 AndAlso sParts(1).Trim.Length > 0, sParts(1).Trim, AttName)
        If sParts.Length > 2 Then TextString = sParts(2).Trim
        If sParts.Length > 3 Then AttVisibleEnable = (Val(sParts(3)) <> 0)
    End Sub

End Class

''' <summary>Symbolgruppe der Symbolauswahl: Gruppenname und die Blocknamen der Gruppe.</summary>
<Serializable>
Public Class Type2BlockGroups

    Public Property GroupName As String = ""
    Public Property BlockNameList As New Collection

End Class
