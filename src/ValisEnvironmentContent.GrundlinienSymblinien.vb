' Parses two tab-separated line-style table files into keyed items and turns base-line items into
' AutoCAD geometry. Each getContentFromFile reads the whole file, checks the VALIS header line,
' then walks the remaining lines and constructs an Item at each index. A valid Item reports how
' many lines it consumed, so the loop can jump past it, and is stored under its code in
' pContentItems. Base-line items hold dash/gap sub-segments: createCadEnt first makes sure a
' matching linetype record exists via createLinetype, then either copies the base curve or emits
' trimmed two-point polylines per segment. Both drawing calls work inside a transaction and space
' supplied by the caller.
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports TORTERIO.HMap.HMapValis

Partial Public Class ValisEnvironmentContent

  Partial Public Class EnvSettingsFileItem_GRUNDLINIENTAB
    Inherits EnvSettingFileItem

    Partial Public Class Item
      Inherits EnvSettingsFileItem_SubItem

      ''' <summary>
      ''' Code from the definition's first line; it also becomes Key and, prefixed with Valis, the
      ''' linetype name.
      ''' </summary>
      Private pCode As String = ""
      ''' <summary>
      ''' Stays -1 until a count line is parsed; validity requires it to be positive and equal to
      ''' the number of sub-items actually read.
      ''' </summary>
      Private pCount As Integer = -1
      ''' <summary>
      ''' Start and end trim lengths are cut from each stretch segment in createCadEnt; when both
      ''' are zero, the whole curve is copied unchanged.
      ''' </summary>
      Private pDistStart As Double = 0
      Private pDistEnd As Double = 0
      ''' <summary>
      ''' Dash/gap pairs in file order; this order defines the dash pattern built in createLinetype.
      ''' </summary>
      Private pSegmentSubItems As New List(Of subItem)

      <CategoryAttribute("EnvSettingItem")>
      Public ReadOnly Property Code As String
        Get
          Return pCode
        End Get
      End Property

      <CategoryAttribute("EnvSettingItem")>
      Public ReadOnly Property LinienAnzahl As Integer
        Get
          Return pCount
        End Get
      End Property

      <CategoryAttribute("EnvSettingItem")>
      Public ReadOnly Property DistStart As Double
        Get
          Return pDistStart
        End Get
      End Property

      <CategoryAttribute("EnvSettingItem")>
      Public ReadOnly Property DistEnd As Double
        Get
          Return pDistEnd
        End Get
      End Property

      <CategoryAttribute("EnvSettingItem")>
      Public ReadOnly Property SegmentSubItems As List(Of subItem)
        Get
          ' Returns the live list, so changes made by a caller alter the pattern later built by
          ' createLinetype.
          Return pSegmentSubItems
        End Get
      End Property


      ''' <summary>
      ''' One tab-indented pattern line holding a gap distance and a dash length, both of which must
      ''' be positive.
      ''' </summary>
      Public Class subItem
        Private pDist As Double = 0
        Private pLen As Double = 0

        ''' <summary>
        ''' Set only when two fields were found and both parse above zero; the owning Item stops
        ''' reading sub-lines at the first tab line where this stays False.
        ''' </summary>
        Friend pIsValid As Boolean = False

        Public Sub New(LineStr As String, ValisVersion As String)

          ' Blank lines, comment lines and lines without a leading tab leave the sub-item invalid.
          If String.IsNullOrWhiteSpace(LineStr) = False Then  'leer
            If LineStr.StartsWith("#") = False Then  'Kommentarzeile
              If LineStr.StartsWith(vbTab) Then 'muss mit TAB beginnen
                Dim bIsOK As Boolean = True
                ' RemoveEmptyEntries collapses repeated tabs, so the leading tab yields no empty
                ' first field.
                Dim Infos() As String = LineStr.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)

                If Infos.GetUpperBound(0) >= 1 Then
                  ' Commas become points because Val reads only a dot as the decimal separator and
                  ' stops at the first character it cannot read; for example, 2,5 gives 2.5.
                  pDist = Val(Infos(0).Replace(",", "."))
                  pLen = Val(Infos(1).Replace(",", "."))
                  ' Example: fields 0.5 and 2 make a valid item, while 0 or a negative value in
                  ' either field leaves it invalid; fields after the second are ignored.
                  pIsValid = bIsOK AndAlso pDist > 0 AndAlso pLen > 0
                Else
                  '************* Teil der Liniendefiniton beginnen/enden oder Linien-Subsegmente *************
                  'Nicht als Fehler interpretieren, also kein LOG
                End If
              End If
            End If
          End If
        End Sub

        <CategoryAttribute("ThenEnvSettingItemSub")>
        Public ReadOnly Property Dist As Double
          Get
            ' Gap length that follows the dash; createLinetype writes it negated.
            Return pDist
          End Get
        End Property

        ''' <summary>
        ''' Breite  zwischen 0..1
        ''' </summary>
        <CategoryAttribute("EnvSettingItemSub")>
        <DisplayName("Relativbreite")>
        Public ReadOnly Property Len As Double
          Get
            Return pLen
          End Get
        End Property
      End Class

      ''' <summary>
      ''' Adds the geometry for BaseGeom to Space inside the caller's transaction and returns the
      ''' new ids, or Nothing when no entity was created; the linetype is resolved first so every
      ''' created entity shares it.
      ''' </summary>
      Public Function createCadEnt(ByRef AcadDocDB As Database, ByRef TrAct As Transaction, ByRef Space As BlockTableRecord, ByRef BaseGeom As Curve, LayID As ObjectId) As ObjectIdCollection

        Dim retIDs As New ObjectIdCollection

        Dim ltID As ObjectId = createLinetype(AcadDocDB, TrAct)
        ' Falls back to the database's current linetype when no usable record could be obtained.
        If ltID.IsValid = False OrElse ltID.IsErased Then
          MessageAdd2("Linientyp konnte nicht erzeugt werden, Vorgabelinientyp 'Continuous' wird stattdessen verwendet (" & getLinetypeName() & "').")
          ltID = AcadDocDB.Celtype
        End If

        'geht nicht über Transformation der Geometrie, da dazugehörige haltepunkte versetzt ausgegeben werden
        'sondern Punkte extrahieren und als Linienteile am bestimmten relaiven abstand aufteilen

        If pDistStart = 0 AndAlso pDistEnd = 0 Then
          'Linien/Polylinien komplett Gültig --> nur Linientyp umsetzen/übertragen
          Dim tmpEnt As Curve = BaseGeom.Clone
          ' With no trimming, the clone keeps the base curve's full shape; only its linetype and
          ' layer are replaced.
          tmpEnt.LinetypeId = ltID
          ' An invalid layer id places the entity on layer 0.
          If LayID.IsValid Then
            tmpEnt.LayerId = LayID
          Else
            tmpEnt.Layer = "0"
          End If
          Dim newID As ObjectId = Space.AppendEntity(tmpEnt)
          ' The clone is registered with the transaction after appending, so it is committed or
          ' discarded together with it.
          TrAct.AddNewlyCreatedDBObject(tmpEnt, True)
          retIDs.Add(tmpEnt.ObjectId)

        Else
          'die LinienEinzelstücke durchgehen
          Dim pointColl As New Point3dCollection
          ' Consecutive stretch points are treated as straight segments, so any curvature between
          ' them is not followed.
          BaseGeom.GetStretchPoints(pointColl)
          ' Visits count minus one pairs; fewer than two points creates nothing.
          For i As Integer = 0 To pointColl.Count - 2
            Dim StartP As Point3d = pointColl.Item(i)
            Dim EndP As Point3d = pointColl.Item(i + 1)
            Dim Len As Double = StartP.DistanceTo(EndP)
            ' Segments shorter than both trims together are skipped. Example: length 10 with
            ' DistStart 1 and DistEnd 2 yields a piece from distance 1 to 8, which is 7 long; a
            ' length of 2.5 would be skipped.
            If Len >= pDistStart + pDistEnd Then
              'Strecke künsltich als Curve erzeugen
              Dim tmpLine As New Line(StartP, EndP)

              ' The temporary Line is used only to measure along the segment; it is never added to
              ' the database and is disposed below.
              If pDistStart > 0 Then StartP = tmpLine.GetPointAtDist(pDistStart)
              If pDistEnd > 0 Then EndP = tmpLine.GetPointAtDist(tmpLine.Length - pDistEnd)

              'relatives  Einzelstück als Polylinie erzeugen und in den New-Linien bereich eintragen
              Dim RelSegPline As New Polyline(2)
              ' Point2d drops Z, so the piece lies at the polyline's default elevation whatever
              ' the heights of the source points.
              RelSegPline.AddVertexAt(0, New Point2d(StartP.X, StartP.Y), 0, 0, 0)
              RelSegPline.AddVertexAt(1, New Point2d(EndP.X, EndP.Y), 0, 0, 0)

              RelSegPline.LinetypeId = ltID
              If LayID.IsValid Then
                RelSegPline.LayerId = LayID
              Else
                RelSegPline.Layer = "0"
              End If
              Dim newID As ObjectId = Space.AppendEntity(RelSegPline)
              TrAct.AddNewlyCreatedDBObject(RelSegPline, True)
              ' Unlike the unchanged-copy branch, this collects the id returned by AppendEntity.
              retIDs.Add(newID)

              tmpLine.Dispose()
              tmpLine = Nothing
            Else
              'zu kurz für Symbole
            End If
          Next

        End If

        ' An empty collection is disposed and replaced by Nothing, so callers must test for
        ' Nothing rather than Count = 0.
        If retIDs IsNot Nothing AndAlso retIDs.Count = 0 Then
          retIDs.Dispose()
          retIDs = Nothing
        End If
        Return retIDs

      End Function

      ''' <summary>
      ''' Returns the id of the linetype named by getLinetypeName, creating it in the linetype table
      ''' when it is absent or erased.
      ''' </summary>
      Private Function createLinetype(ByRef AcadDocDB As Database, ByRef TrAct As Transaction) As ObjectId

        Dim retID As ObjectId = ObjectId.Null

        Dim strLT As String = getLinetypeName()
        Dim newLTID As ObjectId = ObjectId.Null
        Dim ltTab As LinetypeTable = TrAct.GetObject(AcadDocDB.LinetypeTableId, OpenMode.ForRead)

        ' Has is checked before Item so a missing name does not raise; an erased record with the
        ' same name is not reused, and a new one is added instead.
        If ltTab.Has(strLT) Then newLTID = ltTab.Item(strLT)
        If newLTID.IsValid AndAlso newLTID.IsErased = False Then
          'schon vorhanden
          retID = newLTID
        Else
          Dim newLt As New LinetypeTableRecord
          newLt.Name = strLT
          newLt.AsciiDescription = strLT

          'durchlaufen, ermitteln...
          newLt.NumDashes = pSegmentSubItems.Count * 2
          ' Each sub-item contributes a positive dash of length Len followed by a negative gap of
          ' length Dist. Example: sub-items (Dist 0.5, Len 2) and (Dist 1, Len 0.2) give dashes 2,
          ' -0.5, 0.2, -1, with NumDashes 4.
          Dim idx As Integer = 0
          For Each UMItem As subItem In pSegmentSubItems
            newLt.SetDashLengthAt(idx, UMItem.Len)
            newLt.SetDashLengthAt(idx + 1, -1.0 * UMItem.Dist)

            idx += 2 'die nächen 2 Nummern eine weiter verschieben
          Next

          ' The table is opened for read first and upgraded to write only when a record must be
          ' added.
          If ltTab.IsWriteEnabled = False Then ltTab = TrAct.GetObject(AcadDocDB.LinetypeTableId, OpenMode.ForWrite)
          newLTID = ltTab.Add(newLt)
          ' The new record is registered with the caller's transaction, so it persists only if
          ' that transaction commits.
          TrAct.AddNewlyCreatedDBObject(newLt, True)
          retID = newLTID
        End If

        Return retID

      End Function

      Private Function getLinetypeName() As String
        ' convertToValidName turns the string into an allowed table name; the same name is used
        ' for lookup, for creation and in the fallback message.
        Return HMapValis.AppConstants.convertToValidName("Valis" & pCode & "")
      End Function

      ''' <summary>
      ''' Parses one base-line definition starting at StartIndex: a code line without a leading tab,
      ''' a tab-indented count line, then tab-indented dash/gap lines, with comment lines allowed
      ''' before the count line and before the sub-lines. pLinesRead receives the number of lines
      ''' consumed so getContentFromFile can skip them.
      ''' </summary>
      Friend Sub New(ByRef TextLines() As String, StartIndex As Integer, ByVal ValisVersion As String, CallingTypeStr As String)
        MyBase.New(ValisVersion, CallingTypeStr)

        Dim RelIdx As Integer = 0
        Try
          ' Only VALIS4.1.1 is accepted, compared case-insensitively; any other version reports a
          ' message and leaves the item invalid.
          Select Case ValisVersion.ToUpper
            Case "VALIS4.1.1"

              Dim LineStr As String = TextLines(StartIndex)
              If String.IsNullOrWhiteSpace(LineStr) = False Then  'leer
                If LineStr.StartsWith("#") = False Then  'Kommentarzeile
                  ' Lines starting with a tab belong to an earlier definition and are not taken as
                  ' a start; the item then stays invalid and consumes no lines.
                  If LineStr.StartsWith(vbTab) = False Then  'beginnt nicht mit TAB
                    '************* Beginn oder Ende Substring *************
                    Dim bIsOK As Boolean = True

                    If bIsOK Then
                      'Code (string), als Tabbedfields getrennt
                      Dim Infos() As String = LineStr.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                      ' The code line must hold exactly one field; anything else aborts parsing,
                      ' though RelIdx still counts the line.
                      If Infos.GetUpperBound(0) = 0 Then
                        pCode = Infos(0).Trim
                        Key = pCode
                        DataStringLines.Add(LineStr)
                      Else
                        bIsOK = False
                      End If
                      RelIdx += 1
                    End If

                    If bIsOK Then
                      'Kommentarzeilen überlesen: wenn ein # am anfang, dann Kommentar und nächste Zeile einlesen, bis kein Kommentar
                      Do While StartIndex + RelIdx <= TextLines.GetUpperBound(0) AndAlso TextLines(StartIndex + RelIdx).StartsWith("#")
                        RelIdx += 1
                      Loop
                    End If

                    If bIsOK AndAlso StartIndex + RelIdx <= TextLines.GetUpperBound(0) Then
                      Dim CountLineStr As String = TextLines(StartIndex + RelIdx)
                      ' The count line must start with a tab and hold exactly three fields in the
                      ' order count, end trim, start trim. Example: tab 2 tab 0,5 tab 1 gives
                      ' pCount 2, pDistEnd 0.5 and pDistStart 1.
                      If String.IsNullOrWhiteSpace(CountLineStr) = False AndAlso CountLineStr.StartsWith("#") = False AndAlso CountLineStr.StartsWith(vbTab) Then
                        Dim Infos() As String = CountLineStr.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                        If Infos.GetUpperBound(0) = 2 Then
                          pCount = CInt(Val(Infos(0)))
                          pDistEnd = Val(Infos(1).Replace(",", "."))
                          pDistStart = Val(Infos(2).Replace(",", "."))
                          DataStringLines.Add(CountLineStr)
                          RelIdx += 1
                        Else
                          bIsOK = False
                        End If
                      Else
                        bIsOK = False
                      End If
                    End If

                    If bIsOK Then
                      'Kommentarzeilen überlesen: wenn ein # am anfang, dann Kommentar und nächste Zeile einlesen, bis kein Kommentar
                      Do While StartIndex + RelIdx <= TextLines.GetUpperBound(0) AndAlso TextLines(StartIndex + RelIdx).StartsWith("#")
                        RelIdx += 1
                      Loop
                    End If

                    If bIsOK Then
                      ' Reads sub-lines until the array ends, a tab line fails to parse, or a line
                      ' without a tab, the next definition, appears.
                      Do While TextLines.GetUpperBound(0) >= StartIndex + RelIdx
                        Dim SubLineStr As String = TextLines(StartIndex + RelIdx)
                        If SubLineStr.StartsWith("#") Then
                          RelIdx += 1
                        Else
                          ' For a non-tab line, RelIdx is stepped back by one. With two sub-lines
                          ' RelIdx ends at 3, and the caller's jump plus its loop step lands
                          ' exactly on the next code line.
                          If SubLineStr.StartsWith(vbTab) Then
                            Dim xSubItem As New subItem(SubLineStr, ValisVersion)
                            If xSubItem IsNot Nothing AndAlso xSubItem.pIsValid Then
                              pSegmentSubItems.Add(xSubItem)
                              DataStringLines.Add(SubLineStr)
                              RelIdx += 1
                            Else
                              'kein SubItem --> halt ende bzw NextElement
                              Exit Do
                            End If
                          Else
                            'raus
                            RelIdx -= 1
                            Exit Do
                          End If
                        End If
                      Loop

                      If bIsOK Then
                        ' Valid only when the declared count matches the sub-items actually read
                        ' and a key exists; a count of 3 with two good sub-lines leaves the item
                        ' invalid.
                        pIsValid = pCount > 0 AndAlso pSegmentSubItems.Count = pCount AndAlso String.IsNullOrWhiteSpace(KeyAsStr) = False
                        DataStringLines.Add(LineStr)
                      Else
                        Debug.Print("Fehler bei Auswertung Linientabelle")
                      End If
                    End If
                  End If
                End If
              End If
            Case Else
              MessageAdd2("Valis-Version not supported: '" & ValisVersion & "' / Filetype: '" & CallingTypeStr & "'")
          End Select

        Catch ex As Exception
          ' Exceptions are reported together with the start index; pLinesRead is still set below.
          MessageAdd2("Error importing  " & pParentTypeStr & " Line " & StartIndex.ToString)
        End Try

        ' Set even when parsing failed; the caller uses it only for valid items.
        pLinesRead = RelIdx

      End Sub

    End Class

    ''' <summary>
    ''' Loads and caches all base-line definitions of the file in pContentItems, keyed by code;
    ''' returns True only when at least one valid item was read.
    ''' </summary>
    Public Overrides Function getContentFromFile(refresh As Boolean) As Boolean

      Dim retval As Boolean = False

      If isValid = True Then

        ' Without refresh, an existing dictionary is reused and the file is not read again.
        If refresh = True OrElse pContentItems Is Nothing Then

          'einlesen
          pContentItems = New Dictionary(Of String, EnvSettingsFileItem_SubItem)()

          ' CR characters are removed and empty lines dropped, so blank lines never reach the item
          ' parsers and every index refers to a non-empty line.
          Dim TextLines() As String = My.Computer.FileSystem.ReadAllText(FileNameAbsolute).Replace(vbCr, "").Split(vbLf.ToCharArray, StringSplitOptions.RemoveEmptyEntries)


          ' The header check is case-sensitive; its trimmed text becomes the version passed to
          ' each Item.
          If TextLines.Length > 0 AndAlso TextLines(0).StartsWith("VALIS") Then
            pValisVersion = TextLines(0).Trim

            For Index As Integer = 1 To TextLines.GetUpperBound(0)  'ab Zeile nach valisX.X.X

              Try
                ' Every index is tried as the start of an item; an invalid one advances the loop
                ' by one line only.
                Dim x As New EnvSettingsFileItem_GRUNDLINIENTAB.Item(TextLines, Index, pValisVersion, pFileType)
                If x IsNot Nothing Then
                  If x.IsValid Then
                    'ok, valide Daten
                    If pContentItems.ContainsKey(x.KeyAsStr) Then
                      ' For a duplicate, the first definition is kept and the second is only
                      ' reported.
                      MessageAdd2("Doppelter Linientyp '" & x.KeyAsStr & "' in Datei: " & FileNameRelative)
                    Else
                      pContentItems.Add(x.KeyAsStr, x)
                    End If

                    ' Changing the For variable inside the body skips the consumed lines; the
                    ' loop's own step adds one more.
                    Index += x.pLinesRead

                  End If
                End If

              Catch ex As Exception
                MessageAdd2("Fehler beim Einlesen der '" & FileType & "', Datei: " & FileNameRelative & vbNewLine & FileNameAbsolute & ".", ex)
                ' A read error stops the scan; items collected until then stay in the dictionary.
                Exit For
              End Try

            Next
          Else
            MessageAdd2("Keine gültige Datei vom Typ '" & FileType & "', beginnt nicht mit VALIS<Version>, Datei: " & FileNameRelative & vbNewLine & FileNameAbsolute)
            ' A file without the header is marked invalid, so later calls return False without
            ' reading it again.
            isValid = False
          End If

        End If

        retval = pContentItems IsNot Nothing AndAlso pContentItems.Count > 0

      End If

      Return retval

    End Function

    Public Shared Function matchesFiletype(FullFileName As String) As Boolean

      Dim valMatch As Boolean = False
      ' The extension comparison ignores case through ToUpper, and the file must also exist at
      ' that path.
      If FullFileName.ToUpper.EndsWith(".GLIN") Then
        If My.Computer.FileSystem.FileExists(FullFileName) Then
          valMatch = True
        End If
      End If
      Return valMatch

    End Function


  End Class

  Partial Public Class EnvSettingsFileItem_SYMBLINIENTAB
    Inherits EnvSettingFileItem

    ''' <summary>
    ''' Fixed type text set in the constructor and passed to each Item as its calling type.
    ''' </summary>
    Private pFileType As String  'ACHTUNG: Dateiendung darf NICHT doppelt vorhanden sein!

    Sub New(EnvSettingName As String, EnvFileNameRelative As String, EnvFileNameAbsolute As String)
      MyBase.New(EnvSettingName, EnvFileNameRelative, EnvFileNameAbsolute)
      pFileType = "SYMBOLLINIENTABELLE"
    End Sub

    Public Overrides ReadOnly Property FileType() As String
      Get
        Return pFileType
      End Get
    End Property


    Partial Public Class Item
      Inherits EnvSettingsFileItem_SubItem


      Private pValisVersion As String = ""
      Private pCode As String = ""
      Private pMode As Integer = 0
      Private pDistStart As Double = 0
      Private pDistEnd As Double = 0
      Private pDist As Double = 0
      Private pDistMin As Double = 0
      Private pDistMid As Double = 0
      Private pSymbParam As Double = 0
      Private pSymbCode As String = ""

      ''' <summary>
      ''' The MS helpers scale a stored value by DispScale divided by 1000; example: pDist 2.5 at
      ''' DispScale 500 gives 1.25.
      ''' </summary>
      Private Function DistStartMS(DispScale As Double) As Double
        Return toMS(pDistStart, DispScale)
      End Function
      Private Function DistEndMS(DispScale As Double) As Double
        Return toMS(pDistEnd, DispScale)
      End Function
      Private Function DistMS(DispScale As Double) As Double
        Return toMS(pDist, DispScale)
      End Function
      Private Function DistMinMS(DispScale As Double) As Double
        Return toMS(pDistMin, DispScale)
      End Function
      Private Function DistMidMS(DispScale As Double) As Double
        Return toMS(pDistMid, DispScale)
      End Function

      ''' <summary>
      ''' Same formula as toMS, applied to a passed scale instead of a stored distance.
      ''' </summary>
      Private Function ScaleMS(Scale As Double, DispScale As Double) As Double
        Return Scale * DispScale / 1000.0
      End Function

      Private Function toMS(SourceVal As Double, DispScale As Double) As Double
        Return SourceVal * DispScale / 1000.0
      End Function
      ''' <summary>
      ''' Returns the angle unchanged.
      ''' </summary>
      Private Function correctAng(SourceAng As Double) As Double
        Return SourceAng
      End Function

      ''' <summary>
      ''' Parses one symbol-line definition: a code line with one field, optional comment lines,
      ''' then one tab-indented row of eight fields; accepts VALIS4.1.1 and VALIS4.3.1, compared
      ''' case-insensitively.
      ''' </summary>
      Friend Sub New(ByRef TextLines() As String, StartIndex As Integer, ValisVersion As String, CallingTypeStr As String)
        MyBase.New(ValisVersion, CallingTypeStr)

        Dim RelIdx As Integer = 0
        pValisVersion = ValisVersion
        Try
          Select Case ValisVersion.ToUpper
            Case "VALIS4.1.1", "VALIS4.3.1"

              Dim LineStr As String = TextLines(StartIndex)
              If String.IsNullOrWhiteSpace(LineStr) = False Then  'leer
                If LineStr.StartsWith("#") = False Then  'Kommentarzeile
                  If LineStr.StartsWith(vbTab) = False Then  'beginnt nicht mit TAB
                    '************* Beginn oder Ende Substring *************
                    Dim bIsOK As Boolean = True

                    If bIsOK Then
                      'Code (string), als Tabbedfields getrennt
                      Dim Infos() As String = LineStr.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                      If Infos.GetUpperBound(0) = 0 Then
                        pCode = Infos(0).Trim
                        Key = pCode
                        DataStringLines.Add(LineStr)
                      Else
                        bIsOK = False
                      End If
                      RelIdx += 1
                    End If

                    If bIsOK Then
                      'Kommentarzeilen überlesen: wenn ein # am anfang, dann Kommentar und nächste Zeile einlesen, bis kein Kommentar
                      Do While StartIndex + RelIdx <= TextLines.GetUpperBound(0) AndAlso TextLines(StartIndex + RelIdx).StartsWith("#")
                        RelIdx += 1
                      Loop
                    End If

                    If bIsOK AndAlso StartIndex + RelIdx <= TextLines.GetUpperBound(0) Then
                      LineStr = TextLines(StartIndex + RelIdx)
                      If String.IsNullOrWhiteSpace(LineStr) = False AndAlso LineStr.StartsWith("#") = False AndAlso LineStr.StartsWith(vbTab) Then

                        Dim Infos() As String = LineStr.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                        ' Fields in order: Mode, DistEnd, DistStart, Dist, DistMin, DistMid,
                        ' SymbParam, SymbCode (end before start); any other field count
                        ' invalidates the item.
                        If Infos.GetUpperBound(0) = 7 Then
                          '#Mod  #L#G#Rxxx:yyy###G##N#A###S::::::::::##
                          pMode = CInt(Val(Infos(0)))
                          pDistEnd = Val(Infos(1).Replace(",", "."))
                          pDistStart = Val(Infos(2).Replace(",", "."))
                          pDist = Val(Infos(3).Replace(",", "."))
                          pDistMin = Val(Infos(4).Replace(",", "."))
                          pDistMid = Val(Infos(5).Replace(",", "."))
                          pSymbParam = Val(Infos(6).Replace(",", "."))
                          pSymbCode = Infos(7).Trim
                          DataStringLines.Add(LineStr)
                          RelIdx += 1
                        Else
                          bIsOK = False
                        End If
                      Else
                        bIsOK = False
                      End If
                    End If

                    If bIsOK Then
                      ' Validity needs only a non-blank key; the numeric fields may be zero.
                      pIsValid = String.IsNullOrWhiteSpace(KeyAsStr) = False
                    Else
                      Debug.Print("Fehler bei Auswertung Symbollinientabelle")
                    End If
                  End If
                End If
              End If
            Case Else
              MessageAdd2("Valis-Version not supported: '" & ValisVersion & "' / Filetype: '" & CallingTypeStr & "'")
          End Select

        Catch ex As Exception
          MessageAdd2("Error importing  " & pParentTypeStr & " Line " & StartIndex.ToString)
        End Try

        ' Counts the code line, skipped comment lines and the parameter row; example: a code line,
        ' one comment and the row give 3.
        pLinesRead = RelIdx
      End Sub

      <CategoryAttribute("EnvSettingItem")>
      Public ReadOnly Property Code As String
        Get
          Return pCode
        End Get
      End Property

      <CategoryAttribute("EnvSettingItem")>
      Public ReadOnly Property Mode As Integer
        Get
          Return pMode
        End Get
      End Property

      <CategoryAttribute("EnvSettingItem")>
      Public ReadOnly Property DistStart As Double
        Get
          Return pDistStart
        End Get
      End Property

      <CategoryAttribute("EnvSettingItem")>
      Public ReadOnly Property DistEnd As Double
        Get
          Return pDistEnd
        End Get
      End Property

      <CategoryAttribute("EnvSettingItem")>
      Public ReadOnly Property Dist As Double
        Get
          Return pDist
        End Get
      End Property

      <CategoryAttribute("EnvSettingItem")>
      Public ReadOnly Property DistMin As Double
        Get
          Return pDistMin
        End Get
      End Property

      <CategoryAttribute("EnvSettingItem")>
      Public ReadOnly Property DistMid As Double
        Get
          Return pDistMid
        End Get
      End Property

      <CategoryAttribute("EnvSettingItem")>
      Public ReadOnly Property SymbParam As Double
        Get
          Return pSymbParam
        End Get
      End Property

      <CategoryAttribute("EnvSettingItem")>
      Public ReadOnly Property SymbCode As String
        Get
          Return pSymbCode
        End Get
      End Property


    End Class

    Public Shared Function matchesFiletype(FullFileName As String) As Boolean

      Dim valMatch As Boolean = False
      ' The extension .SLIN is compared ignoring case, and the file must exist.
      If FullFileName.ToUpper.EndsWith(".SLIN") Then
        If My.Computer.FileSystem.FileExists(FullFileName) Then
          valMatch = True
        End If
      End If
      Return valMatch

    End Function

    ''' <summary>
    ''' Same loading scheme as the base-line table, building symbol-line items keyed by code;
    ''' returns True only when at least one valid item was read.
    ''' </summary>
    Public Overrides Function getContentFromFile(refresh As Boolean) As Boolean

      Dim retval As Boolean = False

      If isValid = True Then

        If refresh = True OrElse pContentItems Is Nothing Then

          'einlesen
          pContentItems = New Dictionary(Of String, EnvSettingsFileItem_SubItem)()

          ' CR characters are removed and empty lines dropped, so every index refers to a
          ' non-empty line.
          Dim TextLines() As String = My.Computer.FileSystem.ReadAllText(FileNameAbsolute).Replace(vbCr, "").Split(vbLf.ToCharArray, StringSplitOptions.RemoveEmptyEntries)

          If TextLines.Length > 0 AndAlso TextLines(0).StartsWith("VALIS") Then
            pValisVersion = TextLines(0).Trim

            For Index As Integer = 1 To TextLines.GetUpperBound(0)  'ab Zeile nach valisX.X.X

              Try
                Dim x As New EnvSettingsFileItem_SYMBLINIENTAB.Item(TextLines, Index, pValisVersion, pFileType)
                If x IsNot Nothing Then
                  If x.IsValid Then
                    'ok, valide Daten
                    If pContentItems.ContainsKey(x.KeyAsStr) Then
                      MessageAdd2("Doppelter Linientyp '" & x.KeyAsStr & "' in Datei: " & FileNameRelative)
                    Else
                      pContentItems.Add(x.KeyAsStr, x)
                    End If

                    ' Subtracting one lets the loop's step land on the line after the row: with
                    ' pLinesRead 2, the next index tried is the start plus 2.
                    Index += x.pLinesRead - 1

                  End If
                End If

              Catch ex As Exception
                ' A read error stops the scan; items read so far remain cached.
                MessageAdd2("Fehler beim Einlesen der '" & FileType & "', Datei: " & FileNameRelative & vbNewLine & FileNameAbsolute & ".", ex)
                Exit For
              End Try

            Next
          Else
            MessageAdd2("Keine gültige Datei vom Typ '" & FileType & "', beginnt nicht mit VALIS<Version>, Datei: " & FileNameRelative & vbNewLine & FileNameAbsolute)
            isValid = False
          End If

        End If

        retval = pContentItems IsNot Nothing AndAlso pContentItems.Count > 0

      End If

      Return retval

    End Function

  End Class

End Class
