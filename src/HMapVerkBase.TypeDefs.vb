Imports System.Windows.Forms
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports TORTERIO.TORTERIOTools

Partial Public Class HMapObjects
    Partial Public MustInherit Class HMapVerkBase

        ''' <summary>Rolle eines Elements in den XData unter dem Schlüssel (siehe getAllGeom)</summary>
        Public Enum VerkEntityType
            SubEnt = 8193
            LineObj = 8448
            LineObj2 = 8450
            LineObj3 = 8451
            LineObj4 = 8452
            BlRefObj = 8704
        End Enum

        ''' <summary>zwischengespeicherte Typdefinition (getTypeDef)</summary>
        Protected pVerkTypeDef As HMapVerkTypeDef = Nothing

        ''' <summary>Zeichnet die Darstellung (pDispLines) aus der Grundgeometrie; True, wenn etwas gezeichnet wurde.</summary>
        Public Overridable Function createDispElements(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As Boolean
            ' The base implementation draws nothing and reports False; derived types override it
            ' to build their display from the base geometry.
            Return False
        End Function

        ''' <summary>Layer der Darstellung (wird angelegt, Farbe der Typdefinition)</summary>
        Protected Function getDispLayer(ByVal TrAct As Transaction, ByVal AcadDoc As Document, ByVal TypDef As HMapVerkTypeDef) As ObjectId
            ' The layer name and color come from the type definition; Parse turns an empty layer
            ' column into "0", so parsed definitions never pass an empty layer name.
            Return TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, TypDef.ALayerName0, TypDef.AColor)
        End Function

        ''' <summary>Fügt ein Darstellungselement in den Modellbereich ein und merkt es in pDispLines.</summary>
        Protected Sub addDispEnt(ByVal TrAct As Transaction, ByVal AcadDoc As Document, ByVal Ent As Entity, ByVal LayerID As ObjectId)
            Dim ms As BlockTableRecord = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForWrite)
            ' SetDatabaseDefaults assigns the current layer among other defaults, so it must run
            ' before LayerId is set or the chosen layer would be overwritten.
            Ent.SetDatabaseDefaults()
            Ent.LayerId = LayerID
            ' AppendEntity returns the new ObjectId, which is what pDispLines collects; Ent must
            ' be a new entity that does not yet belong to a database.
            pDispLines.Add(ms.AppendEntity(Ent))
            ' Registers the new entity with the transaction so it is committed or rolled back
            ' together with it; appending alone would leave it unmanaged by the transaction.
            TrAct.AddNewlyCreatedDBObject(Ent, True)
        End Sub

        ''' <summary>
        ''' Definition eines Markierungstyps (eine Zeile der Datei Verkehr\HMapVerkTypes.csv):
        ''' ID;Art;Name;Beschreibung;Layer;Farbe;Breite;Strich;Lücke;Versatz;Block;Blockskalierung
        ''' Art L = Linie, F = Fläche, P = Parkplatzlinie, B = Punkt (Block). Strich/Lücke 0 = durchgezogen; Versatz: Abstände
        ''' der Parallelen zur Achse, durch "|" getrennt (Linie), bei Fläche der Schraffurabstand, bei Parkplatz die Platzbreite.
        ''' </summary>
        Public Class HMapVerkTypeDef
            Public ID As Integer
            Public Kind As String = "L"
            Public Name As String = ""
            Public Desc As String = ""
            Public ALayerName0 As String = "0"
            ''' <summary>
            ''' Default color 7 and the single zero offset below apply only to definitions not built
            ''' by Parse, which overwrites every field.
            ''' </summary>
            Public AColor As Short = 7
            Public DashLen As Double = 0
            Public GapLen As Double = 0
            ''' <summary>
            ''' One offset of 0 means a single line on the axis; Parse keeps at least one entry.
            ''' </summary>
            Public Offsets As Double() = {0.0}
            Public PBlockName As String = ""
            Public PBlockScale As Double = 1.0

            ''' <summary>Schlüssel der Typdefinition in HMapVerkTypes.HMapVerkTypeDefs</summary>
            Public Shared Function IDtoKey(ByVal ID As Integer) As String
                ' Used both to add definitions and to detect duplicate IDs, so each ID maps to
                ' exactly one key.
                Return "TORTERIOKey_" & ID.ToString
            End Function

            ''' <summary>
            ''' Splits on ";" and returns Nothing for fewer than 12 fields; a non-numeric ID or
            ''' number makes CInt or Double.Parse throw, which getConfigFileData catches and logs.
            ''' </summary>
            Friend Shared Function Parse(ByVal Line As String) As HMapVerkTypeDef
                Dim f As String() = Line.Split(";"c)
                If f.Length < 12 Then Return Nothing
                Dim inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
                ' An empty number gives 0; a decimal comma is turned into a point and parsed
                ' invariantly, so "0,15" and "0.15" both give 0.15.
                Dim num = Function(s As String) If(s.Trim = "", 0.0, Double.Parse(s.Trim.Replace(","c, "."c), inv))
                Dim d As New HMapVerkTypeDef
                d.ID = CInt(f(0).Trim)
                ' Kind is stored upper-cased, so "l" in the file is treated as the line kind "L"
                ' by the Select Case in getConfigFileData.
                d.Kind = f(1).Trim.ToUpper
                d.Name = f(2).Trim
                d.Desc = f(3).Trim
                d.ALayerName0 = If(f(4).Trim = "", "0", f(4).Trim)
                ' The color goes through num, so "7" and "7,0" both give 7.
                d.AColor = CShort(num(f(5)))
                d.DashLen = num(f(7))
                d.GapLen = num(f(8))
                ' Example: "0,5| |-0,5" gives {0.5, -0.5}; blank segments between separators are
                ' dropped.
                d.Offsets = f(9).Split("|"c).Where(Function(s) s.Trim <> "").Select(Function(s) num(s)).ToArray
                ' An empty or all-blank offset column falls back to one line on the axis.
                If d.Offsets.Length = 0 Then d.Offsets = {0.0}
                d.PBlockName = f(10).Trim
                ' An empty, zero or negative scale becomes 1.0.
                d.PBlockScale = If(num(f(11)) > 0, num(f(11)), 1.0)
                Return d
            End Function

            Public Overrides Function ToString() As String
                ' Combo boxes and lists show the type name.
                Return Name
            End Function
        End Class

        ''' <summary>Die Markierungstypen aus der Konfigurationsdatei (Verkehr\HMapVerkTypes.csv neben der Programmdatei oder im Apps-Pfad).</summary>
        Public Class HMapVerkTypes
            ''' <summary>alle Typdefinitionen, Schlüssel HMapVerkTypeDef.IDtoKey(ID)</summary>
            Public Shared HMapVerkTypeDefs As New Collection
            ''' <summary>Namen und IDs der Linientypen (gleiche Reihenfolge, wie in der Auswahlliste)</summary>
            Public Shared pVerkTypeDefNamesL As String() = {}
            ''' <summary>
            ''' Filled in the same loop as CombLinien's items, so position i in the name list, the
            ''' ID array and that combo box refers to the same line type.
            ''' </summary>
            Public Shared pVerkTypeDefIDsL As Integer() = {}

            Public Const ConfigFileName As String = "HMapVerkTypes.csv"

            ''' <summary>
            ''' Tries the assembly's folder first, then the apps path from the settings with
            ''' backslashes turned into the platform separator; the first existing
            ''' Verkehr\HMapVerkTypes.csv wins, and "" means none was found.
            ''' </summary>
            Public Shared Function getConfigFilePath() As String
                For Each dir1 As String In {IO.Path.GetDirectoryName(GetType(AppGlobal).Assembly.Location), Replace(My.Settings.TORTERIOAcadAppsPath, "\", IO.Path.DirectorySeparatorChar)}
                    Dim f As String = IO.Path.Combine(dir1, "Verkehr", ConfigFileName)
                    If IO.File.Exists(f) Then Return f
                Next
                Return ""
            End Function

            ''' <summary>
            ''' Liest die Typdefinitionen und füllt die Auswahllisten der Flächen-, Linien- und Parkplatztypen (Namen). False, wenn die
            ''' Datei fehlt oder keinen Typ enthält.
            ''' </summary>
            Public Shared Function getConfigFileData(ByVal CombFlaechen As ComboBox, ByVal CombLinien As ComboBox, ByVal CombParkplatz As ComboBox) As Boolean
                ' Cleared before the file check, so a missing file leaves no definitions while the
                ' combo boxes and the line name/ID arrays keep their previous contents.
                HMapVerkTypeDefs.Clear()
                Dim fileName As String = getConfigFilePath()
                If fileName = "" Then
                    TORTERIOMessaging.MessageAdd("Konfigurationsdatei der Bodenmarkierungen nicht gefunden (Verkehr\" & ConfigFileName & ")", "TORTERIO.HMap.HMapObjects.HMapVerkBase.HMapVerkTypes.getConfigFileData", Nothing, TORTERIOMessaging.MsgTypes.Warning, False, Nothing)
                    Return False
                End If
                Dim namesL As New List(Of String), idsL As New List(Of Integer)
                ' Any combo box may be Nothing; definitions of its kind are still loaded into
                ' HMapVerkTypeDefs.
                For Each c As ComboBox In {CombFlaechen, CombLinien, CombParkplatz}
                    If c IsNot Nothing Then c.Items.Clear()
                Next
                For Each line As String In IO.File.ReadAllLines(fileName, Text.Encoding.UTF8)
                    ' Blank lines and lines starting with "#" after leading spaces are skipped as
                    ' comments.
                    If line.Trim = "" OrElse line.TrimStart.StartsWith("#") Then Continue For
                    Dim d As HMapVerkTypeDef = Nothing
                    ' A parse error is logged as a warning and the line skipped; lines with too
                    ' few fields come back as Nothing and are skipped silently.
                    Try
                        d = HMapVerkTypeDef.Parse(line)
                    Catch ex As System.Exception
                        TORTERIOMessaging.MessageAdd("Ungültige Zeile in " & fileName & ": " & line, "TORTERIO.HMap.HMapObjects.HMapVerkBase.HMapVerkTypes.getConfigFileData", ex, TORTERIOMessaging.MsgTypes.Warning, False, Nothing)
                    End Try
                    ' For a repeated ID the first line wins; later lines with that ID are ignored
                    ' entirely.
                    If d Is Nothing OrElse HMapVerkTypeDefs.Contains(HMapVerkTypeDef.IDtoKey(d.ID)) Then Continue For
                    HMapVerkTypeDefs.Add(d, HMapVerkTypeDef.IDtoKey(d.ID))
                    ' Other kinds, such as B, are stored in HMapVerkTypeDefs but added to no list.
                    Select Case d.Kind
                        Case "L"
                            namesL.Add(d.Name) : idsL.Add(d.ID)
                            If CombLinien IsNot Nothing Then CombLinien.Items.Add(d.Name)
                        Case "F"
                            If CombFlaechen IsNot Nothing Then CombFlaechen.Items.Add(d.Name)
                        Case "P"
                            If CombParkplatz IsNot Nothing Then CombParkplatz.Items.Add(d.Name)
                    End Select
                Next
                ' Both arrays are replaced as a whole after the loop.
                pVerkTypeDefNamesL = namesL.ToArray
                pVerkTypeDefIDsL = idsL.ToArray
                For Each c As ComboBox In {CombFlaechen, CombLinien, CombParkplatz}
                    ' Items.Clear resets the selection, so after each reload the first entry of
                    ' every filled list is selected.
                    If c IsNot Nothing AndAlso c.Items.Count > 0 AndAlso c.SelectedIndex < 0 Then c.SelectedIndex = 0
                Next
                ' True as soon as any definition was read, even one of a kind not shown in a list.
                Return HMapVerkTypeDefs.Count > 0
            End Function

            ''' <summary>Typdefinition der Art Kind mit dem Namen Name (Nothing, wenn keine)</summary>
            Public Shared Function getTypeDefByName(ByVal Kind As String, ByVal Name As String) As HMapVerkTypeDef
                ' Linear scan in file order; the first definition with that kind and name is
                ' returned, Nothing if none matches.
                For Each d As HMapVerkTypeDef In HMapVerkTypeDefs
                    If d.Kind = Kind AndAlso d.Name = Name Then Return d
                Next
                Return Nothing
            End Function
        End Class

    End Class
End Class
