' Loads VALIS environment settings for point symbols and point types, and turns point symbols into
' AutoCAD block definitions. A point-type table file is split into lines, header comments are
' skipped and a "VALIS..." version line is stored. Each Item constructor then parses one entry
' from a given line and reports how many lines it used, so the reader can move on. For point
' symbols, getSymbAsBlockDef reuses the block named by getBlockName or builds it inside the
' caller's transaction from the symbol's outlines, as polylines or solid hatches. Two
' StringConverter classes show the names of a sorted name-to-number list as an exclusive dropdown
' and map a chosen name back to its integer.
Imports System.ComponentModel
Imports System.Globalization
Imports Autodesk.AutoCAD.DatabaseServices
Imports TORTERIO.TORTERIOTools
Partial Public Class ValisEnvironmentContent
    Partial Public Class EnvSettingsFileItem_PUNKTSYMBOLTAB
        Inherits EnvSettingFileItem
        Partial Public Class Item
            Inherits EnvSettingsFileItem_SubItem
            ''' <summary>
            ''' Symbol code, used here only to identify the symbol in error messages, in lower case.
            ''' </summary>
            Private pCode As String
            ''' <summary>
            ''' Outlines that make up the symbol; each one becomes either a polyline or, when
            ''' flagged as wipeout, a solid hatch inside the block definition.
            ''' </summary>
            Private pLines As List(Of ValisLine)
            ''' <summary>
            ''' Returns the ObjectId of the block definition for this symbol and creates it on first
            ''' use. It must run inside an open transaction on AcadDocDB; new objects are registered
            ''' with TrAct, so they persist only if the caller commits. ScaleCodeStr selects the
            ''' line definition and DispScale is handed to it. An existing, non-erased block of the
            ''' same name is returned untouched, so changed symbol data does not reach blocks
            ''' already in the drawing.
            ''' </summary>
            Friend Function getSymbAsBlockDef(ByRef AcadDocDB As Autodesk.AutoCAD.DatabaseServices.Database, ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction,
                                                           ByVal ScaleCodeStr As String, ByVal DispScale As Double) As Autodesk.AutoCAD.DatabaseServices.ObjectId
                Dim RetId As ObjectId = ObjectId.Null

                ' The name comes from the key, so all symbols with the same key share one block.
                Dim CadBlockName As String = getBlockName()
                Dim myBlocktable As Autodesk.AutoCAD.DatabaseServices.BlockTable
                ' Opened for read first; it is upgraded to write only when a new record must be
                ' added.
                myBlocktable = TrAct.GetObject(AcadDocDB.BlockTableId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                If myBlocktable.Has(CadBlockName) Then
                    RetId = myBlocktable.Item(CadBlockName)
                End If
                ' Covers both a missing name (RetId still Null) and a name whose record is erased;
                ' in either case a fresh record is built.
                If Not (RetId.IsValid AndAlso (Not (RetId.IsErased))) Then
                    Dim BlocTblRecord As New Autodesk.AutoCAD.DatabaseServices.BlockTableRecord
                    BlocTblRecord.Name = CadBlockName

                    ' Fetching again with ForWrite through the transaction upgrades the open mode;
                    ' Add needs a table that is open for write.
                    If Not myBlocktable.IsWriteEnabled Then myBlocktable = TrAct.GetObject(AcadDocDB.BlockTableId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite)
                    RetId = myBlocktable.Add(BlocTblRecord)
                    ' The record is made database-resident and known to the transaction before
                    ' entities are appended to it.
                    TrAct.AddNewlyCreatedDBObject(BlocTblRecord, True)

                    '--- Linie --> Polyline {LinietabellenId}
                    '--- Wipeout --> Hatch {?}

                    For Each oneValisLine As ValisLine In pLines
                        ' Capacity is preset from VertexCount; each vertex is appended at the
                        ' current end, so the order follows Vertices, with zero bulge and zero
                        ' widths, giving straight segments.
                        Dim newPoly As New Autodesk.AutoCAD.DatabaseServices.Polyline(oneValisLine.VertexCount)
                        For Each Vertex As Double() In oneValisLine.Vertices
                            newPoly.AddVertexAt(newPoly.NumberOfVertices, New Autodesk.AutoCAD.Geometry.Point2d(Vertex(0), Vertex(1)), 0.0, 0.0, 0.0)
                        Next

                        ' Ordinary outlines become visible polylines; wipeout outlines are turned
                        ' into a masking hatch in the Else branch.
                        If Not oneValisLine.isWipeout Then

                            Select Case oneValisLine.Linetype
                                ' These linetypes only produce a message; the polyline is not
                                ' appended to the block, so it stays outside the database.
                                Case 1, 3, 5
                                    TORTERIOMessaging.MessageAdd2("Error creating filling for linetype = '" & oneValisLine.Linetype.ToString() & "' not supported yet (code = '" & pCode.ToLower & ").", Nothing, TORTERIOMessaging.MsgTypes.Standard, False, Nothing)
                                Case Else
                                    ' The colour number is resolved against the colour table; the
                                    ' polyline gets that colour and layer "0" only when an entry
                                    ' is found, otherwise it keeps its defaults.
                                    Dim TestColor As EnvSettingsFileItem_FARBENTAB.Item = getFARBE(oneValisLine.Color)
                                    If (TestColor IsNot Nothing) Then
                                        newPoly.Color = getFARBE(oneValisLine.Color).getAsCadColor
                                        newPoly.Layer = "0"
                                    Else
                                        TORTERIOMessaging.MessageAdd2("Error finding color = '" & oneValisLine.Color.ToString() & "' (code = '" & pCode.ToLower & "), default color is used.", Nothing, TORTERIOMessaging.MsgTypes.Standard, False, Nothing)
                                    End If
                                    ' Appended to the block record, not to model space, so it
                                    ' becomes part of every insert of this block.
                                    BlocTblRecord.AppendEntity(newPoly)
                                    TrAct.AddNewlyCreatedDBObject(newPoly, True)
                            End Select

                            ' The linetype is looked up as a string together with the scale code;
                            ' when a definition exists, createCadEnt builds further entities from
                            ' this polyline on the current layer, scaled by DispScale.
                            Dim TestLineType As EnvSettingsFileItem_LINIENTAB.Item = getLINIENDEF(oneValisLine.Linetype.ToString(), ScaleCodeStr)
                            If TestLineType IsNot Nothing Then
                                Dim retIds As ObjectIdCollection = TestLineType.createCadEnt(AcadDocDB, TrAct, newPoly, 0.0, AcadDocDB.Clayer, DispScale)

                            Else

                            End If
                            ' A polyline that was never appended still has a null ObjectId and is
                            ' not owned by the database, so it is disposed here; appended ones
                            ' belong to the transaction.
                            If newPoly.ObjectId.IsNull Then newPoly.Dispose()
                        Else '--- Wipeout
                            ' The same vertices form one polyline-type hatch loop; the bulge list
                            ' needs one zero entry per point so that every edge stays straight.
                            Dim PptColl As New Autodesk.AutoCAD.Geometry.Point2dCollection
                            Dim BulgeColl As New Autodesk.AutoCAD.Geometry.DoubleCollection
                            For Each Vertex In oneValisLine.Vertices
                                PptColl.Add(New Autodesk.AutoCAD.Geometry.Point2d(Vertex(0), Vertex(1)))
                                BulgeColl.Add(0.0)
                            Next

                            Dim actHatch As New Hatch
                            ' The Outermost flag makes this loop the outer boundary; with the
                            ' SOLID pattern the whole enclosed area is filled.
                            actHatch.AppendLoop(HatchLoopTypes.Outermost Or HatchLoopTypes.Polyline, PptColl, BulgeColl)
                            actHatch.SetHatchPattern(HatchPatternType.PreDefined, "SOLID")

                            ' Fixed RGB colour, independent of the outline's colour number.
                            Dim WipeOutColor As Autodesk.AutoCAD.Colors.Color = Autodesk.AutoCAD.Colors.Color.FromRgb(254, 254, 254)

                            actHatch.Color = WipeOutColor
                            actHatch.Layer = "0"
                            BlocTblRecord.AppendEntity(actHatch)
                            TrAct.AddNewlyCreatedDBObject(actHatch, True)
                            ' Moving the hatch to the bottom of the block's draw order lets the
                            ' symbol's polylines draw over the fill instead of being hidden by it.
                            ' This needs the hatch's ObjectId, so it must come after
                            ' AddNewlyCreatedDBObject.
                            Dim TestDrawOS As DrawOrderTable = TrAct.GetObject(BlocTblRecord.DrawOrderTableId, OpenMode.ForWrite)
                            Dim tempColl As ObjectIdCollection = New ObjectIdCollection({actHatch.ObjectId})
                            TestDrawOS.MoveToBottom(tempColl)
                        End If
                    Next
                Else

                End If
                ' Either the id of the existing record or that of the record just added.
                Return RetId
            End Function
            ''' <summary>
            ''' Builds "Valis" followed by the key, or just "Valis" when there is no key, and passes
            ''' it through convertToValidName. Example: key "12" gives "Valis12" before conversion.
            ''' </summary>
            Friend Function getBlockName() As String
                Dim BlockName As String = "Valis" & If(KeyAsStr Is Nothing, "", KeyAsStr)
                Return HMapValis.AppConstants.convertToValidName(BlockName)
            End Function

        End Class

        ''' <summary>
        ''' Property-grid converter that lets a user pick a point symbol by name while the property
        ''' stores an integer. Names and values come from one SortedList, and Keys(i) and Values(i)
        ''' belong to the same entry, so the two cached arrays stay aligned index by index.
        ''' </summary>
        Public Class PunktSymbolStrListConverter
            Inherits StringConverter

            ''' <summary>
            ''' Loaded once per converter instance on first access; later changes to the symbol list
            ''' are not seen by this instance.
            ''' </summary>
            Dim pValues As SortedList(Of String, Integer) = Nothing
            Dim pValuesToUse() As Integer
            Dim pValuesToShow() As String
            ''' <summary>
            ''' These flags mark whether the array copies exist; nothing resets them, so the arrays
            ''' stay fixed after first use.
            ''' </summary>
            Dim pValuesToUseValid As Boolean = False
            Dim pValuesToShowValid As Boolean = False

            Public Overrides Function GetStandardValuesSupported(context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                Return True
            End Function

            ''' <summary>
            ''' Exclusive: the grid offers only the list entries and no free text.
            ''' </summary>
            Public Overrides Function GetStandardValuesExclusive(context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                Return True
            End Function

            ''' <summary>
            ''' The standard values are the integers; ConvertTo turns each one into its display
            ''' name.
            ''' </summary>
            Public Overrides Function GetStandardValues(context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                Return New StandardValuesCollection(getValuesToUse)
            End Function

            ''' <summary>
            ''' Maps a displayed name to its integer through the shared index. Example: the list
            ''' {"A":5, "B":2} gives names ["A","B"] and values [5,2], so "B" returns 2. A name not
            ''' in the list yields 1.
            ''' </summary>
            Public Overrides Function ConvertFrom(context As ITypeDescriptorContext, culture As CultureInfo, value As Object) As Object
                Dim ToReturn As Object
                Dim found As Boolean = False
                ToReturn = 1
                Dim DescArr() As String = getValuesToShow()
                For ix As Integer = getValuesToUse.GetLowerBound(0) To getValuesToUse.GetUpperBound(0)
                    If DescArr(ix) = CStr(value) Then
                        ToReturn = getValuesToUse(ix)
                        found = True
                        Exit For
                    End If
                Next
                Return ToReturn
            End Function
            ''' <summary>
            ''' Maps a stored integer to its display name; with the list above, 5 gives "A". A value
            ''' that is not an integer but equals the VariiesString marker is passed through
            ''' unchanged; anything unmatched gives "".
            ''' </summary>
            Public Overrides Function ConvertTo(context As ITypeDescriptorContext, culture As CultureInfo, value As Object, destinationType As System.Type) As Object
                Dim ToReturn As String = ""
                Dim found As Boolean = False
                For ix As Integer = getValuesToUse.GetLowerBound(0) To getValuesToUse.GetUpperBound(0)
                    Dim IntValue As Integer
                    If Integer.TryParse(value.ToString(), IntValue) Then
                        If getValuesToUse(ix) = IntValue Then
                            ToReturn = getValuesToShow()(ix)
                            found = True
                            Exit For
                        End If
                    Else
                        If value.ToString() = TORTERIOTypeDescriptor.TORTERIOTypeDescArray.VariiesString Then
                            ToReturn = TORTERIOTypeDescriptor.TORTERIOTypeDescArray.VariiesString
                        End If
                    End If
                Next
                Return ToReturn
            End Function

            ''' <summary>
            ''' Fetched lazily from getPunktSymbolNames and kept for the lifetime of the converter.
            ''' </summary>
            Private Function getValues() As SortedList(Of String, Integer)
                If pValues Is Nothing Then
                    pValues = getPunktSymbolNames()
                End If
                Return pValues
            End Function
            ''' <summary>
            ''' Values are copied once into an array, in the list's sorted key order.
            ''' </summary>
            Private Function getValuesToUse() As Integer()
                If Not pValuesToUseValid Then
                    pValuesToUse = getValues.Values.ToArray()
                    pValuesToUseValid = True
                End If
                Return pValuesToUse
            End Function
            ''' <summary>
            ''' Keys are copied once in sorted order, matching getValuesToUse index for index.
            ''' </summary>
            Private Function getValuesToShow() As String()
                If Not pValuesToShowValid Then
                    pValuesToShow = getValues.Keys.ToArray()
                    pValuesToShowValid = True
                End If
                Return pValuesToShow
            End Function

        End Class

    End Class

    ''' <summary>
    ''' Point-type table that reads a .PKT file into Item objects keyed by their point code.
    ''' </summary>
    Public Class EnvSettingsFileItem_PUNKTTYPENTAB
        Inherits EnvSettingFileItem

        ''' <summary>
        ''' Passed to every Item as its calling type and used in messages.
        ''' </summary>
        Private pFileType As String = "PUNKTTYPENTABELLE"
        Public Sub New(EnvSettingName As String, EnvFileNameRelative As String, EnvFileNameAbsolute As String)
            MyBase.New(EnvSettingName, EnvFileNameRelative, EnvFileNameAbsolute)
        End Sub

        Public Overrides ReadOnly Property FileType As String
            Get
                Return pFileType
            End Get
        End Property

        ''' <summary>
        ''' Parses the file into pContentItems and returns True only when at least one item is held.
        ''' The file is read only when nothing is loaded yet or refresh is True; otherwise the
        ''' cached items are reused. A file already marked invalid returns False without reading.
        ''' CRs are removed and empty lines dropped, so the line indices count non-empty lines only.
        ''' </summary>
        Public Overrides Function getContentFromFile(refresh As Boolean) As Boolean
            Dim ToReturn As Boolean = False
            If isValid Then
                If refresh OrElse pContentItems Is Nothing Then '--- not read yet or refresh
                    ' Replaced before reading, so a refresh never mixes old and new items.
                    pContentItems = New Dictionary(Of String, EnvSettingsFileItem_SubItem)
                    Dim FileContentLines() As String = My.Computer.FileSystem.ReadAllText(FileNameAbsolute).Replace(vbCr, "").Split(vbLf.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                    Dim LineIx As Integer = 0
                    ' Leading lines beginning with "#" are header comments and are skipped.
                    While LineIx < FileContentLines.Count AndAlso FileContentLines(LineIx).StartsWith("#")
                        LineIx += 1
                    End While
                    ' The first non-comment line must start with "VALIS"; its trimmed text is the
                    ' version string that Item uses to choose a parser, e.g. "VALIS4.4.1".
                    If LineIx < FileContentLines.Count AndAlso FileContentLines(LineIx).StartsWith("VALIS") Then
                        pValisVersion = FileContentLines(LineIx).Trim()
                        LineIx += 1
                        Do While LineIx < FileContentLines.Count

                            Try
                                ' Item parses from LineIx onward and sets pLinesRead to the lines
                                ' it took: the main line plus one line for each continuation its
                                ' flags enable.
                                Dim newsubobj As Item = New Item(FileContentLines, LineIx, pValisVersion, pFileType)
                                If newsubobj IsNot Nothing AndAlso newsubobj.IsValid Then
                                    ' On a duplicate code the first entry is kept and the later
                                    ' one is only reported; its lines are still skipped.
                                    If pContentItems.ContainsKey(newsubobj.KeyAsStr) Then
                                        TORTERIOMessaging.MessageAdd2("Doppelter Punkttyp (Punktcode) '" & newsubobj.KeyAsStr & "' in Datei: " & FileNameRelative, Nothing, TORTERIOMessaging.MsgTypes.Standard, False, Nothing)
                                    Else
                                        pContentItems.Add(newsubobj.KeyAsStr, newsubobj)
                                    End If
                                    ' Example: a main line with point-number flag 1 and height
                                    ' flag 0 takes two lines, so LineIx advances by 2.
                                    LineIx += newsubobj.pLinesRead
                                Else
                                    ' Entries that did not parse as valid advance by one line, so
                                    ' the loop always moves forward.
                                    LineIx += 1
                                End If
                            Catch ex As Exception
                                TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der '" & FileType & "', Datei: " & FileNameRelative & vbNewLine & FileNameAbsolute & ".", ex, TORTERIOMessaging.MsgTypes.Standard, False, Nothing)
                                ' Any exception stops parsing; items read so far remain and still
                                ' count for the return value.
                                Exit Do
                            End Try
                        Loop
                    Else
                        TORTERIOMessaging.MessageAdd2("Keine gültige Datei vom Typ '" & FileType & "', beginnt nicht mit VALIS<Version>, Datei: " & FileNameRelative & vbNewLine & FileNameAbsolute, Nothing, TORTERIOMessaging.MsgTypes.Standard, False, Nothing)
                        ' Marks the file invalid, so later calls return False without reading it
                        ' again.
                        isValid = False
                    End If
                End If
                ToReturn = pContentItems IsNot Nothing AndAlso pContentItems.Count > 0
            End If
            Return ToReturn
        End Function
#Region "Shared Functions"
        ''' <summary>
        ''' True only for a name ending in ".PKT", in any letter case, that also exists on disk.
        ''' </summary>
        Public Shared Function matchesFiletype(ByVal FullFileName As String) As Boolean
            Dim ToReturn As Boolean = False
            If FullFileName.ToUpper.EndsWith(".PKT") Then
                If My.Computer.FileSystem.FileExists(FullFileName) Then
                    ToReturn = True
                End If
            End If
            Return ToReturn
        End Function
#End Region
        ''' <summary>
        ''' One point type: a main line with code, name, two flags and a mode, optionally followed
        ''' by a tab-indented line for point-number placement and one for height placement.
        ''' </summary>
        Public Class Item
            Inherits EnvSettingsFileItem_SubItem
            Private pName As String = ""
            Private pPnrFlag As Integer = 0
            Private pHoeheFlag As Integer = 0
            Private pModus As Integer = 0
            Private pPnr_Code As String = ""
            Private pPnr_dX As Double = 0.0
            Private pPnr_dY As Double = 0.0
            Private pPnr_Rotation As Double = 0.0
            Private pPnr_CharCount As Integer = 0
            Private pPnr_SplitChar As String = ""
            Private pPnr_Prefix As String = ""
            Private pPnr_Suffix As String = ""
            Private pHoehe_Code As String = ""
            Private pHoehe_dX As Double = 0.0
            Private pHoehe_dY As Double = 0.0
            Private pHoehe_Rotation As Double = 0.0
            Private pHoehe_Vorkomma As Integer = 0
            Private pHoehe_Nachkomma As Integer = 0
            Private pHoehe_Prefix As String = ""
            Private pHoehe_Suffix As String = ""

            ''' <summary>
            ''' Parses one entry from TextLines(StartIndex) and stores the lines used in pLinesRead.
            ''' Only version "VALIS4.4.1", in any letter case, is parsed; other versions are
            ''' reported and use no lines. Any exception, such as a continuation line expected
            ''' beyond the end of the array, makes the item invalid, with pLinesRead as counted so
            ''' far.
            ''' </summary>
            Friend Sub New(ByRef TextLines() As String, StartIndex As Integer, ValisVersion As String, CallingTypeStr As String)
                MyBase.New(ValisVersion, CallingTypeStr)
                Dim LineIx As Integer = 0
                Try
                    Select Case ValisVersion.ToUpper()
                        Case "VALIS4.4.1"
                            pIsValid = True
                            Dim MainLine As String = TextLines(StartIndex)
                            ' The main line must be non-blank, not a comment, not indented, and
                            ' start with a positive number. Val reads the leading numeric part, so
                            ' "12<tab>..." gives 12, while a line starting with text gives 0 and
                            ' leaves LineIx at 0.
                            If Not String.IsNullOrWhiteSpace(MainLine) AndAlso Not MainLine.StartsWith("#") AndAlso Not MainLine.StartsWith(vbTab) AndAlso
                                Val(MainLine) > 0 Then
                                Dim LineOk As Boolean = True
                                If LineOk Then
                                    ' Split on tabs with empty entries removed, so consecutive
                                    ' tabs count as one separator; at least five fields are
                                    ' required.
                                    Dim parts() As String = MainLine.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                                    If parts.GetUpperBound(0) < 4 Then
                                        LineOk = False
                                        pIsValid = False
                                    Else
                                        Key = (parts(0)).Trim()
                                        ' All double quotes are removed from the name, so
                                        ' "Schacht" in quotes becomes Schacht.
                                        pName = (parts(1)).Trim().Replace("""", "")
                                        ' Flags are read with Val; only a value of exactly 1
                                        ' enables the matching continuation line below.
                                        pPnrFlag = Val(parts(2))
                                        pHoeheFlag = Val(parts(3))
                                        pModus = Val(parts(4))
                                        DataStringLines.Add(MainLine)
                                    End If
                                    ' The main line is counted even when it has too few fields.
                                    LineIx += 1
                                End If

                                ' The point-number line must be tab-indented; the empty entry
                                ' before the leading tab is removed, so parts(0) is the first real
                                ' field. Eight fields are required.
                                If LineOk AndAlso pPnrFlag = 1 Then
                                    Dim Line2 As String = TextLines(StartIndex + LineIx)
                                    If Not String.IsNullOrWhiteSpace(Line2) AndAlso Not Line2.StartsWith("#") AndAlso Line2.StartsWith(vbTab) Then
                                        Dim parts() As String = Line2.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                                        If parts.GetUpperBound(0) < 7 Then
                                            LineOk = False
                                            pIsValid = False
                                        Else

                                            pPnr_Code = parts(0).Replace("""", "")
                                            ' Commas become dots because Val accepts only a dot as
                                            ' decimal separator: "1,5" turns into 1.5, whereas
                                            ' Val("1,5") would stop at the comma and give 1.
                                            pPnr_dX = Val(parts(1).Replace(",", "."))
                                            pPnr_dY = Val(parts(2).Replace(",", "."))
                                            pPnr_Rotation = Val(parts(3).Replace(",", "."))
                                            pPnr_CharCount = Val(parts(4))
                                            pPnr_SplitChar = parts(5).Replace("""", "")
                                            pPnr_Prefix = parts(6).Replace("""", "")
                                            pPnr_Suffix = parts(7).Replace("""", "")
                                            DataStringLines.Add(Line2)

                                        End If
                                    Else
                                        ' A missing or non-indented line leaves the entry
                                        ' incomplete; it is marked invalid, but the line is still
                                        ' counted.
                                        LineOk = False
                                        pIsValid = False
                                    End If
                                    LineIx += 1
                                End If
                                ' The height line follows the point-number line when that one was
                                ' read, otherwise it follows the main line directly; it uses the
                                ' same eight-field layout and rules.
                                If LineOk AndAlso pHoeheFlag = 1 Then
                                    Dim Line2 As String = TextLines(StartIndex + LineIx)
                                    If Not String.IsNullOrWhiteSpace(Line2) AndAlso Not Line2.StartsWith("#") AndAlso Line2.StartsWith(vbTab) Then
                                        Dim parts() As String = Line2.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                                        If parts.GetUpperBound(0) < 7 Then
                                            LineOk = False
                                            pIsValid = False
                                        Else

                                            pHoehe_Code = parts(0).Replace("""", "")
                                            pHoehe_dX = Val(parts(1).Replace(",", "."))
                                            pHoehe_dY = Val(parts(2).Replace(",", "."))
                                            pHoehe_Rotation = Val(parts(3).Replace(",", "."))
                                            pHoehe_Vorkomma = Val(parts(4))
                                            pHoehe_Nachkomma = Val(parts(5))
                                            pHoehe_Prefix = parts(6).Replace("""", "")
                                            pHoehe_Suffix = parts(7).Replace("""", "")
                                            DataStringLines.Add(Line2)

                                        End If
                                    Else
                                        LineOk = False
                                        pIsValid = False
                                    End If
                                    LineIx += 1
                                End If
                            End If
                            ' The entry counts only if a non-blank key was set.
                            pIsValid = pIsValid AndAlso (Not String.IsNullOrWhiteSpace(KeyAsStr))
                        Case Else
                            TORTERIOMessaging.MessageAdd2("Valis-Version not supported: '" & ValisVersion & "' / Filetype: '" & CallingTypeStr & "'", Nothing, TORTERIOMessaging.MsgTypes.Standard, False, Nothing)
                    End Select
                Catch ex As Exception
                    pIsValid = False
                    TORTERIOMessaging.MessageAdd2("Error importing  " & pParentTypeStr & " Line " & StartIndex.ToString(), Nothing, TORTERIOMessaging.MsgTypes.Standard, False, Nothing)
                End Try
                ' Set on every path so the caller can advance; when the item is invalid, the
                ' caller advances one line instead.
                pLinesRead = LineIx
            End Sub

            ''' <summary>
            ''' Read-only properties in the "EnvSettingItem" category expose the parsed values; Code
            ''' returns the key.
            ''' </summary>
            <ComponentModel.Category("EnvSettingItem")>
            Public ReadOnly Property Code() As String
                Get
                    Return KeyAsStr()
                End Get
            End Property
            <ComponentModel.Category("EnvSettingItem")>
            Public ReadOnly Property Name As String
                Get
                    Return pName
                End Get
            End Property
            <ComponentModel.Category("EnvSettingItem")>
            Public ReadOnly Property PnrFlag As Integer
                Get
                    Return pPnrFlag
                End Get
            End Property
            <ComponentModel.Category("EnvSettingItem")>
            Public ReadOnly Property HoeheFlag As Integer
                Get
                    Return pHoeheFlag
                End Get
            End Property
            <ComponentModel.Category("EnvSettingItem")>
            Public ReadOnly Property Modus As Integer
                Get
                    Return pModus
                End Get
            End Property
            <ComponentModel.Category("EnvSettingItem")>
            Public ReadOnly Property Pnr_Code() As String
                Get
                    Return pPnr_Code
                End Get
            End Property
            <ComponentModel.Category("EnvSettingItem")>
            Public ReadOnly Property Pnr_dX As Double
                Get
                    Return pPnr_dX
                End Get
            End Property
            <ComponentModel.Category("EnvSettingItem")>
            Public ReadOnly Property Pnr_dY As Double
                Get
                    Return pPnr_dY
                End Get
            End Property
            <ComponentModel.Category("EnvSettingItem")>
            Public ReadOnly Property Pnr_Rotation As Double
                Get
                    Return pPnr_Rotation
                End Get
            End Property
            <ComponentModel.Category("EnvSettingItem")>
            Public ReadOnly Property Pnr_CharCount As Integer
                Get
                    Return pPnr_CharCount
                End Get
            End Property
            <ComponentModel.Category("EnvSettingItem")>
            Public ReadOnly Property Pnr_SplitChar As String
                Get
                    Return pPnr_SplitChar
                End Get
            End Property
            <ComponentModel.Category("EnvSettingItem")>
            Public ReadOnly Property Pnr_Prefix As String
                Get
                    Return pPnr_Prefix
                End Get
            End Property
            <ComponentModel.Category("EnvSettingItem")>
            Public ReadOnly Property Pnr_Suffix As String
                Get
                    Return pPnr_Suffix
                End Get
            End Property

            <ComponentModel.Category("EnvSettingItem")>
            Public ReadOnly Property Hoehe_Code() As String
                Get
                    Return pHoehe_Code
                End Get
            End Property
            <ComponentModel.Category("EnvSettingItem")>
            Public ReadOnly Property Hoehe_dX As Double
                Get
                    Return pHoehe_dX
                End Get
            End Property
            <ComponentModel.Category("EnvSettingItem")>
            Public ReadOnly Property Hoehe_dY As Double
                Get
                    Return pHoehe_dY
                End Get
            End Property
            <ComponentModel.Category("EnvSettingItem")>
            Public ReadOnly Property Hoehe_Rotation As Double
                Get
                    Return pHoehe_Rotation
                End Get
            End Property
            <ComponentModel.Category("EnvSettingItem")>
            Public ReadOnly Property Hoehe_Vorkomma As Integer
                Get
                    Return pHoehe_Vorkomma
                End Get
            End Property
            <ComponentModel.Category("EnvSettingItem")>
            Public ReadOnly Property Hoehe_Nachkomma As Integer
                Get
                    Return pHoehe_Nachkomma
                End Get
            End Property
            <ComponentModel.Category("EnvSettingItem")>
            Public ReadOnly Property Hoehe_Prefix As String
                Get
                    Return pHoehe_Prefix
                End Get
            End Property
            <ComponentModel.Category("EnvSettingItem")>
            Public ReadOnly Property Hoehe_Suffix As String
                Get
                    Return pHoehe_Suffix
                End Get
            End Property
        End Class
        ''' <summary>
        ''' Dropdown converter for point types, built like the point-symbol converter but filled
        ''' from getPunkttypNames.
        ''' </summary>
        Public Class PunktTypenStrListConverter
            Inherits StringConverter

            Dim pValues As SortedList(Of String, Integer) = Nothing
            Dim pValuesToUse() As Integer
            Dim pValuesToShow() As String
            Dim pValuesToUseValid As Boolean = False
            Dim pValuesToShowValid As Boolean = False

            Public Overrides Function GetStandardValuesSupported(context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                Return True
            End Function

            Public Overrides Function GetStandardValuesExclusive(context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                Return True
            End Function

            Public Overrides Function GetStandardValues(context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                Return New StandardValuesCollection(getValuesToUse)
            End Function

            ''' <summary>
            ''' Maps a name to its integer through the shared index; unmatched names give 1.
            ''' </summary>
            Public Overrides Function ConvertFrom(context As ITypeDescriptorContext, culture As CultureInfo, value As Object) As Object
                Dim ToReturn As Object
                Dim found As Boolean = False
                ToReturn = 1
                Dim DescArr() As String = getValuesToShow()
                For ix As Integer = getValuesToUse.GetLowerBound(0) To getValuesToUse.GetUpperBound(0)
                    If DescArr(ix) = CStr(value) Then
                        ToReturn = getValuesToUse(ix)
                        found = True
                        Exit For
                    End If
                Next
                Return ToReturn
            End Function
            ''' <summary>
            ''' Maps an integer to its name after Convert.ToInt32; unlike the point-symbol converter
            ''' there is no pass-through for the marker string, and an unmatched number gives "".
            ''' </summary>
            Public Overrides Function ConvertTo(context As ITypeDescriptorContext, culture As CultureInfo, value As Object, destinationType As System.Type) As Object
                Dim ToReturn As String = ""
                Dim found As Boolean = False
                For ix As Integer = getValuesToUse.GetLowerBound(0) To getValuesToUse.GetUpperBound(0)
                    If getValuesToUse(ix) = Convert.ToInt32(value) Then
                        ToReturn = getValuesToShow()(ix)
                        found = True
                        Exit For
                    End If
                Next
                Return ToReturn
            End Function

            ''' <summary>
            ''' Loaded once per instance from getPunkttypNames.
            ''' </summary>
            Private Function getValues() As SortedList(Of String, Integer)
                If pValues Is Nothing Then
                    pValues = getPunkttypNames()
                End If
                Return pValues
            End Function
            Private Function getValuesToUse() As Integer()
                If Not pValuesToUseValid Then
                    pValuesToUse = getValues.Values.ToArray()
                    pValuesToUseValid = True
                End If
                Return pValuesToUse
            End Function
            Private Function getValuesToShow() As String()
                If Not pValuesToShowValid Then
                    pValuesToShow = getValues.Keys.ToArray()
                    pValuesToShowValid = True
                End If
                Return pValuesToShow
            End Function

        End Class
    End Class
    Partial Public Class EnvSettingsFileItem_TEXTTAB
        Inherits EnvSettingFileItem
        ''' <summary>
        ''' Text table; here it defines only its file type name and its constructor.
        ''' </summary>
        Private pFileType As String = "TEXTTABELLE"
        Public Sub New(EnvSettingName As String, EnvFileNameRelative As String, EnvFileNameAbsolute As String)
            MyBase.New(EnvSettingName, EnvFileNameRelative, EnvFileNameAbsolute)
        End Sub

        Public Overrides ReadOnly Property FileType As String
            Get
                Return pFileType
            End Get
        End Property

    End Class

End Class
