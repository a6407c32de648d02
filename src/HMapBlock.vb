' Fills the attribute references of an HMap block from patterns in their configured tag or text
' strings, and reads single property values back out of them. A pattern holds placeholders such as
' "<PNR>" or "<HOEHE|0.00>" with literal separators between them. setAttValues has
' setAttValues_EvalFromCfgLine replace each placeholder with the block's property value, then
' writes tag, text and visibility to the AttributeReference inside the caller's open transaction.
' getPropValue works the other way: it cuts one property's value out of the stored attribute text,
' using the separators of the same pattern; getPropValue_PREV does the same but does not recognise
' format suffixes. ISHXData turns one XData item of a block reference into a key/value pair, with
' fixed names for positions 0 to 14 and "name:value" text from position 15 on.
Imports TORTERIO.TORTERIOTools.TORTERIOString
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging

Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Extensions
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Geometry


Partial Public Class HMapObjects
    Partial Public Class HMapBlock
        Inherits HMapObjectBase

        ''' <summary>
        ''' zugehöriger Attribut-Referenz (in HMap)
        ''' </summary>
        ''' <remarks></remarks>
        Partial Public Class TORTERIOAttRef

            #Region "public Functions"

            ''' <summary>
            ''' Property aus DB-Parametern lesen
            ''' </summary>
            ''' <param name="PropName"></param>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Function getPropValue_PREV(ByVal PropName As String) As String
                ' Reads one property back out of the attribute's current AutoCAD text by matching
                ' it against the configured pattern, returning "" when no pattern segment carries
                ' the placeholder. Only plain placeholders are recognised here, so "<HOEHE|0.00>"
                ' is never found.
                Dim RetStr As String = ""
                Dim sPropName As String = "<" & PropName.ToUpper & ">"
                sPropName = sPropName.ToUpper

                Dim s_AcadAtt As String = ""

                Dim pHMapAtt_TS As String = ""
                ' The tag string is the pattern when it contains the placeholder; otherwise the
                ' text string is used, even if the placeholder is missing there too, in which case
                ' no segment matches below.
                If pHMapAtt.TagString.ToUpper.IndexOf(sPropName) >= 0 Then
                    s_AcadAtt = Me.AcadTagString
                    pHMapAtt_TS = pHMapAtt.TagString.ToUpper
                Else
                    s_AcadAtt = Me.AcadTextString
                    pHMapAtt_TS = pHMapAtt.TextString.ToUpper
                End If

                ' A pattern that is exactly the placeholder maps the whole attribute text to the
                ' property.
                If pHMapAtt_TS = sPropName Then
                    RetStr = s_AcadAtt
                Else

                    ' Splitting at ">" leaves each placeholder at the end of its segment, after
                    ' the literal text that precedes it: "<PNR>/<HOEHE>" gives "<PNR", "/<HOEHE"
                    ' and "", so HOEHE is at index 1 and "/" is read from the segment after PNR.
                    Dim sPropArr() As String = pHMapAtt_TS.Split(">"c)

                    For i As Integer = 0 To sPropArr.GetUpperBound(0)
                        If (sPropArr(i) & ">").EndsWith(sPropName) = True Then

                            Dim i2 As Integer = 0
                            ' Walks the value one placeholder at a time up to the wanted one. For
                            ' each step, the separator is the literal start of the next pattern
                            ' segment, TORTERIO_StringPart cuts the value at it, and value plus
                            ' separator are removed from the front of s_AcadAtt; with
                            ' "<PNR>/<HOEHE>" the PNR part and "/" are consumed first.
                            Do Until i2 > i
                                Dim s_Sep As String = ""
                                ' The last segment has no successor, so its separator stays empty
                                ' and the whole remaining text is taken.
                                If i2 < sPropArr.GetUpperBound(0) Then
                                    s_Sep = TORTERIO_StringPart(sPropArr(i2 + 1), 0, "<")
                                End If

                                Dim s_Val As String
                                If s_Sep.Length > 0 Then
                                    s_Val = TORTERIO_StringPart(s_AcadAtt, 0, s_Sep)
                                Else
                                    s_Val = s_AcadAtt
                                End If

                                If i2 = i Then
                                    RetStr = s_Val
                                    Exit Do
                                Else
                                    ' Keeps Substring from running past the end when the cut value
                                    ' plus separator would be longer than the remaining text.
                                    If (s_Val.Length + s_Sep.Length) > s_AcadAtt.Length Then
                                        s_AcadAtt = ""
                                    Else
                                        s_AcadAtt = s_AcadAtt.Substring(s_Val.Length + s_Sep.Length)
                                    End If
                                    ' Running out of text before reaching the wanted placeholder
                                    ' ends the walk, and the result below is then "".
                                    If s_AcadAtt.Length = 0 Then Exit Do
                                End If

                                i2 += 1
                            Loop
                            ' Recomputes the result from the remaining text and the separator that
                            ' follows the matched placeholder; when the walk stopped on the match,
                            ' this is the same cut as inside the loop, otherwise the whole
                            ' remaining text is returned.
                            If (s_AcadAtt.Length > 0) AndAlso (sPropArr.GetUpperBound(0) > i) Then
                                Dim s_Sep As String = TORTERIO_StringPart(sPropArr(i2 + 1), 0, "<")
                                If s_Sep.Length > 0 Then
                                    RetStr = TORTERIO_StringPart(s_AcadAtt, 0, s_Sep)
                                Else
                                    RetStr = s_AcadAtt
                                End If
                            Else
                                RetStr = s_AcadAtt
                            End If

                            ' An extracted value that is literally "KGNR" or "PNUM" is returned as
                            ' ""; the comparison is case-sensitive.
                            If RetStr = "KGNR" OrElse RetStr = "PNUM" Then RetStr = ""

                        End If
                    Next
                End If
                Return RetStr
            End Function

            ''' <summary>
            ''' Property aus DB-Parametern lesen
            ''' </summary>
            ''' <param name="PropName"></param>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Function getPropValue(ByVal PropName As String) As String
                ' Same extraction as getPropValue_PREV, except that format suffixes are stripped
                ' from the pattern before it is split, so "<HOEHE|0.00>" is matched like
                ' "<HOEHE>".
                Dim RetStr As String = ""
                Dim sPropName As String = "<" & PropName.ToUpper & ">"
                sPropName = sPropName.ToUpper
                Dim sPropNameFmt As String = "<" & PropName.ToUpper & "|"
                sPropNameFmt = sPropNameFmt.ToUpper

                Dim s_AcadAtt As String = ""

                Dim pHMapAtt_TS As String = ""
                ' A placeholder in the tag, with or without a format such as "<HOEHE|0.00>",
                ' selects the tag; otherwise the text string is read.
                If pHMapAtt.TagString.ToUpper.IndexOf(sPropName) >= 0 OrElse
                   pHMapAtt.TagString.ToUpper.IndexOf(sPropNameFmt) >= 0 Then
                    s_AcadAtt = Me.AcadTagString
                    pHMapAtt_TS = pHMapAtt.TagString.ToUpper
                Else
                    s_AcadAtt = Me.AcadTextString
                    pHMapAtt_TS = pHMapAtt.TextString.ToUpper
                End If

                ' Only an unformatted placeholder takes this whole-text shortcut; "<HOEHE|0.00>"
                ' on its own goes through the split below, which also ends up returning the whole
                ' text.
                If pHMapAtt_TS = sPropName Then
                    RetStr = s_AcadAtt
                Else
                    ' Copies the pattern without the part from "|" up to the next ">", keeping the
                    ' ">": "<PNR>/<HOEHE|0.00>" becomes "<PNR>/<HOEHE>". A "|" outside a
                    ' placeholder likewise drops everything up to the next ">".
                    Dim s_Rest As String = pHMapAtt_TS
                    Dim s_PropFmt As String = ""
                    Dim in_PropFmt As Boolean = False
                    Dim c As String
                    While s_Rest.Length > 0
                        c = Left(s_Rest, 1)
                        Select Case c
                            Case "|"
                                in_PropFmt = True
                            Case ">"
                                in_PropFmt = False
                                s_PropFmt += c
                            Case Else
                                If in_PropFmt = False Then s_PropFmt += c
                        End Select
                        s_Rest = Mid(s_Rest, 2)
                    End While

                    Dim sPropArr() As String = s_PropFmt.Split(">"c)

                    ' From here on the logic matches getPropValue_PREV, applied to the stripped
                    ' pattern.
                    For i As Integer = 0 To sPropArr.GetUpperBound(0)
                        If (sPropArr(i) & ">").EndsWith(sPropName) = True Then

                            Dim i2 As Integer = 0
                            Do Until i2 > i
                                Dim s_Sep As String = ""
                                If i2 < sPropArr.GetUpperBound(0) Then
                                    s_Sep = TORTERIO_StringPart(sPropArr(i2 + 1), 0, "<")
                                End If

                                Dim s_Val As String
                                If s_Sep.Length > 0 Then
                                    s_Val = TORTERIO_StringPart(s_AcadAtt, 0, s_Sep)
                                Else
                                    s_Val = s_AcadAtt
                                End If

                                If i2 = i Then
                                    RetStr = s_Val
                                    Exit Do
                                Else
                                    If (s_Val.Length + s_Sep.Length) > s_AcadAtt.Length Then
                                        s_AcadAtt = ""
                                    Else
                                        s_AcadAtt = s_AcadAtt.Substring(s_Val.Length + s_Sep.Length)
                                    End If
                                    If s_AcadAtt.Length = 0 Then Exit Do
                                End If

                                i2 += 1
                            Loop
                            If (s_AcadAtt.Length > 0) AndAlso (sPropArr.GetUpperBound(0) > i) Then
                                Dim s_Sep As String = TORTERIO_StringPart(sPropArr(i2 + 1), 0, "<")
                                If s_Sep.Length > 0 Then
                                    RetStr = TORTERIO_StringPart(s_AcadAtt, 0, s_Sep)
                                Else
                                    RetStr = s_AcadAtt
                                End If
                            Else
                                RetStr = s_AcadAtt
                            End If

                            If RetStr = "KGNR" OrElse RetStr = "PNUM" Then RetStr = ""

                        End If
                    Next
                End If
                Return RetStr
            End Function

            ''' <summary>
            ''' Attribut-Werte setzen (bzw. überprüfen und ggf. updaten)
            ''' </summary>
            ''' <param name="TrAct">Transaktion (muss offen sein)</param>
            Function setAttValues(ByRef TrAct As Transaction,
                                  ByRef Bl As HMapBlock) As Boolean

                ' Returns True only when the attribute was rewritten and its new tag starts with
                ' "TEXTSPLIT" in any letter case.
                Dim ret As Boolean = False ' true: Öffner für Text-Splitting gefunden
                Dim UpdateDB As Boolean = False
                Dim OldAttTag As String = pAttTag
                Dim OldAttValue As String = pAttValue
                ' Visibility starts from the cached visible flag or the configured enable flag;
                ' each evaluated pattern can only clear it, through its VisAdd result.
                Dim AttVis As Boolean = pAttVisible Or pHMapAtt.AttVisibleEnable

                ' Tag-String prüfen
                If pHMapAtt.TagString.IndexOf("<") >= 0 Then
                    Dim sValue As String = ""
                    Dim VisAdd As Boolean = True
                    setAttValues_EvalFromCfgLine(pHMapAtt.TagString, Bl, sValue, VisAdd)
                    If sValue.Trim.Length = 0 Then sValue = pHMapAtt.AttName

                    If pAttValue <> sValue Then
                        pAttValue = sValue
                        UpdateDB = True
                    End If

                    AttVis = AttVis And VisAdd

                    ' A result made only of "*" and spaces is not used as the tag; the attribute
                    ' name is used instead, while pAttValue keeps the starred text.
                    If sValue.Replace("*", "").Trim.Length = 0 Then sValue = pHMapAtt.AttName
                    If pAttTag <> sValue Then
                        pAttTag = sValue
                        UpdateDB = True
                    End If
                End If


                ' Runs after the tag pattern, so when both strings carry placeholders the value
                ' comes from the text pattern and the tag from the tag pattern; a whitespace-only
                ' result becomes "".
                If pHMapAtt.TextString.IndexOf("<") >= 0 Then
                    Dim sValue As String = ""
                    Dim VisAdd As Boolean = True
                    setAttValues_EvalFromCfgLine(pHMapAtt.TextString, Bl, sValue, VisAdd)
                    If sValue.Trim.Length = 0 Then sValue = ""
                    If pAttValue <> sValue Then
                        pAttValue = sValue
                        UpdateDB = True
                    End If
                    AttVis = AttVis And VisAdd
                End If


                ' Tag, text and visibility are written together only when the tag or the value
                ' changed; Invisible is cleared as well, so that the Invisible flag does not
                ' override a visible result.
                If UpdateDB = True Then
                    ' Attribut updaten
                    Try
                        ' TrAct must be open; the attribute is opened for write through its cached
                        ' ObjectId.
                        Dim Att As AttributeReference = CType(TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, pAttObjID, OpenMode.ForWrite), AttributeReference)
                        Att.Tag = pAttTag
                        Att.TextString = pAttValue
                        Att.Visible = AttVis
                        If AttVis = True AndAlso Att.Invisible = True Then Att.Invisible = False
                        If Att.Tag.ToUpper Like "TEXTSPLIT*" Then ret = True
                    Catch ex As Exception
                        pAttTag = OldAttTag
                        pAttValue = OldAttValue
                    End Try
                Else
                    ' ggf. Visibility überprüfen
                    Dim Att As AttributeReference = CType(TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, pAttObjID, OpenMode.ForRead), AttributeReference)
                    ' Unchanged text still gets its visibility corrected. The attribute is
                    ' reopened for write only when the flag differs, and write failures are
                    ' ignored.
                    If AttVis <> Att.Visible Then
                        Try
                            Dim AttW As AttributeReference = CType(TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, pAttObjID, OpenMode.ForWrite), AttributeReference)
                            AttW.Visible = AttVis
                            If AttVis = True AndAlso AttW.Invisible = True Then AttW.Invisible = False
                        Catch ex As Exception

                        End Try
                    End If

                End If

                Return ret
            End Function

            #End Region

            #Region "private Functions"

            ''' <summary>
            ''' Wert aus Attribut (bzw. Tag-String o.ä.) ermitteln auf Basis der Configuration
            ''' </summary>
            ''' <param name="CfgStr">Eintrag aus Tag/Text-String</param>
            ''' <param name="Bl">Parent-HMapBlock</param>
            ''' <param name="RetStr">Resultierender Wert/String</param>
            ''' <remarks></remarks>
            Private Sub setAttValues_EvalFromCfgLine(ByVal CfgStr As String,
                                                     ByRef Bl As HMapBlock,
                                                     ByRef RetStr As String,
                                                     ByRef RetAttVisible As Boolean)
                Dim TempStr As String = ""
                Dim sValue As String = CfgStr

                ' Placeholders are replaced left to right until no "<" remains. Each "<" needs a
                ' ">" after it; s2 is the first ">" after that "<".
                ' Substituted values are scanned again, so a value containing
                ' "<" is itself treated as a placeholder.
                Do Until sValue.IndexOf("<") < 0
                    Dim s1 As Integer = sValue.IndexOf("<")
                    Dim s2 As Integer = sValue.IndexOf(">", s1)
                    ' The text between the brackets is handed to Type2BlockProperties, which
                    ' supplies the PropName, PropNumberFormat and PropType used below.
                    Dim BlPrp As New Type2BlockProperties(sValue.Substring(s1 + 1, s2 - s1 - 1))

                    Dim sPropName As String = BlPrp.PropName
                    Dim sValueRet As String = ""
                    ' The value comes from the block's default indexer under the upper-cased name;
                    ' a failed lookup or Nothing gives "", so an unknown property blanks its
                    ' placeholder.
                    Try
                        sValueRet = CStr(Bl(sPropName.ToUpper))
                    Catch ex As Exception
                        sValueRet = ""
                    End Try
                    If sValueRet Is Nothing Then sValueRet = ""

                    ' A HOEHE placeholder without its own format uses the block's HOEHE_DecPlaces
                    ' and HOEHE_Visible. Both are read in one Try, so a failing HOEHE_DecPlaces
                    ' also skips HOEHE_Visible and leaves visibility as it was.
                    If (sPropName.ToUpper = "HOEHE") AndAlso
                       (String.IsNullOrWhiteSpace(BlPrp.PropNumberFormat) = True) Then
                        ' implizite Anwendung der Format-Property aus dem Block

                        ' Property "HOEHE_DecPlaces" = "DecPlaces" der Höhe
                        Dim i_HoeheDecPlaces As Integer = -1
                        Try
                            i_HoeheDecPlaces = CShort(Bl("HOEHE_DecPlaces"))
                            RetAttVisible = CBool(Bl("HOEHE_Visible"))
                        Catch ex As Exception

                        End Try
                        ' A value of -1 means HOEHE_DecPlaces was missing or unreadable, and the
                        ' height keeps its raw text. With 2 places the format is "0.00": "7,5" is
                        ' read as 7.5 and written as 7.50 with the current culture's decimal mark.
                        If i_HoeheDecPlaces >= 0 Then ' Property ist definiert
                            sValueRet = Format(Val(sValueRet.Replace(",", ".")), "0." & StrDup(i_HoeheDecPlaces, "0"))
                        End If

                        ' Either decimal mark is first turned into "." and then into the
                        ' configured HMapPnt_HeightDecSep, so the output does not depend on the
                        ' culture.
                        sValueRet = sValueRet.Replace(",", ".").Replace(".", My.Settings.HMapPnt_HeightDecSep)

                    ElseIf (sPropName.ToUpper = "PNR") AndAlso
                       (String.IsNullOrWhiteSpace(BlPrp.PropNumberFormat) = True) Then

                        ' PNR without a format only takes its visibility from PNR_Visible; the
                        ' number text stays as read.
                        Try
                            RetAttVisible = CBool(Bl("PNR_Visible"))
                        Catch ex As Exception

                        End Try

                    Else
                        ' With an explicit format, the text is converted by PropType and then
                        ' formatted; a format error is reported through MessageAdd2, and the
                        ' unformatted text is kept.
                        If (String.IsNullOrWhiteSpace(BlPrp.PropNumberFormat) = False) Then
                            ' spezielles Format angegeben => Ausgabekonvertierung nach Typ
                            Select Case BlPrp.PropType
                                Case Type2BlockProperties.PropTypeEnum.Int
                                    Dim i_Num As Integer
                                    ' Val reads the leading number once a comma is turned into
                                    ' ".", and gives 0 for non-numeric text. CInt then rounds half
                                    ' to even, so "2,5" becomes 2.
                                    i_Num = CInt(Val(sValueRet.Replace(",", ".")))
                                    Try
                                        Dim sValueStrFmt As String = Format(i_Num, BlPrp.PropNumberFormat)
                                        sValueRet = sValueStrFmt
                                    Catch ex As Exception
                                        MessageAdd2("Error in FormatString '" & BlPrp.PropNumberFormat & "' for value: '" & sValueRet & "'",
                                                    ex,
                                                    MsgTypes.Err,
                                                    False,
                                                    Nothing)
                                    End Try

                                Case Type2BlockProperties.PropTypeEnum.Dbl
                                    Dim dbl_Num As Double
                                    dbl_Num = Val(sValueRet.Replace(",", "."))
                                    Try
                                        sValueRet = Format(dbl_Num, BlPrp.PropNumberFormat)
                                    Catch ex As Exception
                                        MessageAdd2("Error in FormatString '" & BlPrp.PropNumberFormat & "' for value: '" & sValueRet & "'",
                                                    ex,
                                                    MsgTypes.Err,
                                                    False,
                                                    Nothing)
                                    End Try

                                Case Type2BlockProperties.PropTypeEnum.DateStr
                                    Try
                                        Dim dtm_Num As Date
                                        ' A date is formatted only when Date.TryParse accepts the
                                        ' text under the current culture; otherwise the text stays
                                        ' as read.
                                        If Date.TryParse(sValueRet, dtm_Num) = True Then
                                            sValueRet = Format(dtm_Num, BlPrp.PropNumberFormat)
                                        End If
                                    Catch ex As Exception
                                        MessageAdd2("Error in FormatString '" & BlPrp.PropNumberFormat & "' for value: '" & sValueRet & "'",
                                                    ex,
                                                    MsgTypes.Err,
                                                    False,
                                                    Nothing)
                                    End Try

                            End Select

                            ' A formatted HOEHE skips the decimal-place handling but still takes
                            ' its visibility from HOEHE_Visible.
                            If sPropName.ToUpper = "HOEHE" Then
                                RetAttVisible = CBool(Bl("HOEHE_Visible"))
                            End If

                        End If
                    End If

                    ' Replaces the whole placeholder with the result, so "P<PNR>:" with PNR "12"
                    ' becomes "P12:", and the scan restarts from the beginning.
                    sValue = sValue.Substring(0, s1) & sValueRet & sValue.Substring(s2 + 1, sValue.Length - s2 - 1)
                Loop

                ' Properties other than HOEHE and PNR never touch RetAttVisible, so for them the
                ' caller's starting value stands.
                RetStr = sValue
            End Sub

            #End Region

        End Class


        ''' <summary>
        ''' XData-Klasse
        ''' </summary>
        ''' <remarks></remarks>
        Public Class ISHXData

            ''' <summary>
            ''' Items are keyed by their tag; only an item without a tag falls back to its index,
            ''' which happens for a negative index or for an empty value from position 15 on.
            ''' </summary>
            Public ReadOnly Property Key() As String
                Get
                    Dim Ret As String
                    If pXDTag.Length > 0 Then
                        Ret = pXDTag
                    Else
                        Ret = pXDIndex.ToString
                    End If
                    Return Ret
                End Get
            End Property

            Public ReadOnly Property ValueStr() As String
                Get
                    ' For items from position 15 on, this is the text after the name and its
                    ' colon.
                    Return pXDValue.Value.ToString
                End Get
            End Property

            Property pBlRefObjID As ObjectId

            ''' <summary>
            ''' Stays -1 until the constructor sets it.
            ''' </summary>
            Private pXDIndex As Integer = -1
            Private pXDValue As TypedValue
            Private pXDTag As String = ""

            Public Sub New(ByRef BlRef As BlockReference,
                           ByVal XDIndex As Integer,
                           ByVal XData As TypedValue)
                pBlRefObjID = BlRef.ObjectId
                pXDIndex = XDIndex
                pXDValue = XData
                ' Positions 0 to 14 have fixed names and keep the TypedValue as given.
                Select Case pXDIndex
                    Case 0
                        pXDTag = "XDAppString"
                    Case 1
                        pXDTag = "Pnr"
                    Case 2
                        pXDTag = "X"
                    Case 3
                        pXDTag = "Y"
                    Case 4
                        pXDTag = "Z"
                    Case 5
                        pXDTag = "PointDesc"
                    Case 6
                        pXDTag = "Code"
                    Case 7
                        pXDTag = "DbId"
                    Case 8
                        pXDTag = "PointScale"
                    Case 9
                        pXDTag = "HeightVisible"
                    Case 10
                        pXDTag = "HeightDecPlaces"
                    Case 11
                        pXDTag = "PntVisible"
                    Case 12
                        pXDTag = "Kgnr"
                    Case 13
                        pXDTag = "DkmTagString"
                    Case 14
                        pXDTag = "LCode"
                    ' From position 15 on, an item carries its own name as "name:value", and the
                    ' value is rebuilt as a DXF 1000 string. Mid is 1-based and starts at the tag
                    ' length plus two, so a five-character tag puts the value start at the seventh
                    ' character.
                    Case Is >= 15
                        If pXDValue.Value.ToString.Contains(":") Then
                            pXDTag = TORTERIO_StringPart(pXDValue.Value.ToString, 0, ":")
                            pXDValue = New TypedValue(1000, Mid(pXDValue.Value.ToString,
                                                                pXDTag.Length + 2))
                        Else
                            ' Without a colon, the whole text becomes the name and the value
                            ' becomes an empty string.
                            pXDTag = pXDValue.Value.ToString
                            pXDValue = New TypedValue(1000, "")
                        End If
                End Select

            End Sub
        End Class

    End Class
End Class
