' Looks up definition entries (point types, point symbols, lines, base lines, line symbols, symbol
' lines, texts, attribute labels, fonts, pens, colours, text sizes, symbols and areas) in the
' loaded environment content, and creates drawing layers. Each getter first calls initEnvironment,
' then walks every item in the shared pValisEnvContent.Content. It keeps only containers whose
' runtime type is exactly the wanted table type and returns the first valid sub-item whose Code
' matches. The getters for point symbols, lines, texts, symbols and areas also require the entry's
' ScaleCode to pass isScaleValid. getFlaechenNames builds a sorted list of area codes and caches
' it in shared fields, tied to the content file name and limited by a failure counter.
Option Explicit On

Imports System
Imports System.Collections.Generic
Imports System.Diagnostics.Debug
Imports System.Xml
Imports System.Xml.Serialization
Imports TORTERIO.TORTERIOTools

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Colors
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.HMap.HMapValis
Imports TORTERIO.FehlerAusgabe
Imports TORTERIO.HMap.ISHHMapGlobalTypesConstants

Partial Public Class ValisEnvironmentContent

    'typisierte Versionen:
    Friend Shared Function getFlaechenNames() As SortedList(Of String, String)
        ' The list is rebuilt when there is none yet, when it was marked invalid, or when the
        ' loaded content file name differs from the one it was built for. Otherwise the cached
        ' list is returned as is, so switching to another environment file forces a fresh read.
        If pCachedFlaechenTable Is Nothing OrElse Not pCachedFlaechenNamesValid OrElse pCachedFlaechenNamesValidForFile <> pValisEnvContent.ContentFileName Then
            ' The counter counts consecutive failed builds and is reset to 0 on success. Values 0
            ' to 3 allow a try, so four failures in a row (0→1→2→3→4) end the tries and only the
            ' message below is added.
            If pCachedFlaechenNamesHadErrorCounter <= 3 Then ' MaxCount of reading-problems.

                ' The content is read only after initEnvironment reports success. If it fails, the
                ' table is left untouched here and the result check below decides whether the
                ' attempt counts as a failure.
                If initEnvironment(False, False, False) Then
                    ' A fresh list replaces any earlier one, so codes from a previously loaded
                    ' file do not carry over into this build.
                    pCachedFlaechenTable = New SortedList(Of String, String)
                    ' All content items are scanned because more than one item may be an area
                    ' table; codes from every valid one are merged.
                    For Each aContentItem As EnvSettingItem In pValisEnvContent.Content.Values
                        ' The type check is an exact runtime type comparison, so an item of a type
                        ' derived from the area table type would be skipped.
                        If aContentItem.GetType.Equals(GetType(EnvSettingsFileItem_FLAECHENTAB)) Then
                            If aContentItem.isValid Then
                                ' Sub-items are taken through the base file item, and the cast
                                ' below assumes each of them is an area table item. A sub-item of
                                ' another type would raise an InvalidCastException there.
                                For Each subItem As EnvSettingsFileItem_SubItem In CType(aContentItem, EnvSettingFileItem).pContentItems.Values
                                    If subItem IsNot Nothing Then
                                        If subItem.IsValid Then
                                            Dim tmpContentItem As EnvSettingsFileItem_FLAECHENTAB.Item = CType(subItem, EnvSettingsFileItem_FLAECHENTAB.Item)
                                            ' SortedList.Add throws on a duplicate key, so when a
                                            ' code occurs twice, in one table or across several,
                                            ' the first occurrence is kept and later ones are
                                            ' skipped. Key and value are both the code, and the
                                            ' list stays sorted by code.
                                            If Not pCachedFlaechenTable.ContainsKey(tmpContentItem.Code) Then
                                                pCachedFlaechenTable.Add(tmpContentItem.Code, tmpContentItem.Code)
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    Next
                End If
            Else
                ' This is reached only after the counter has passed 3. The failure branch below
                ' still runs and keeps increasing the counter, so every further call repeats this
                ' message and returns Nothing.
                TORTERIOMessaging.MessageAdd2("Fehler bei Einlesen der Flaechentab-Codeliste, nach max. Anzahl Versuche nun Abbruch. Bitte neu starten.")
            End If
            ' An empty result is treated like a failed read: a file without any valid area code
            ' yields Nothing, not an empty list.
            If (pCachedFlaechenTable IsNot Nothing) AndAlso (pCachedFlaechenTable.Count > 0) Then
                pCachedFlaechenNamesValid = True
                ' Storing the file name ties the cache to this content file, which is what the
                ' comparison at the top checks.
                pCachedFlaechenNamesValidForFile = pValisEnvContent.ContentFileName
                pCachedFlaechenNamesHadErrorCounter = 0
            Else
                ' Clearing the table and validity makes the condition at the top true again, so
                ' the next call tries again while the counter still allows it.
                pCachedFlaechenTable = Nothing
                pCachedFlaechenNamesValid = False
                pCachedFlaechenNamesValidForFile = ""
                pCachedFlaechenNamesHadErrorCounter += 1
            End If
        End If
        ' Callers receive the shared cached list itself, so changing its entries changes what
        ' later calls return until the cache is rebuilt.
        Return pCachedFlaechenTable
    End Function


#Region " Get Methods for Definitions" 'GetDEF, GET

    ''' <summary>
    ''' Get PUNKTTYPENTAB
    ''' </summary>
    ''' <param name="CODE"></param>
    ''' <param name="ScaleCodeStr"></param>
    ''' <returns></returns>
    Public Shared Function getPUNKTTYP(ByVal CODE As String, ByVal ScaleCodeStr As String) As EnvSettingsFileItem_PUNKTTYPENTAB.Item
        ' Stays Nothing when initEnvironment fails or no valid entry has this code. Only Code is
        ' compared in this lookup, so ScaleCodeStr does not affect the result.
        Dim retObj As EnvSettingsFileItem_PUNKTTYPENTAB.Item = Nothing
        If initEnvironment(False, False, False) Then
            ' Containers are visited in the enumeration order of Content.Values, and the first
            ' matching entry in that order wins.
            For Each aContentItem As EnvSettingItem In pValisEnvContent.Content.Values
                If aContentItem.GetType.Equals(GetType(EnvSettingsFileItem_PUNKTTYPENTAB)) Then
                    If aContentItem.isValid Then
                        ' The For Each declares the item type, so each value is converted to it; a
                        ' value of another type would raise an InvalidCastException.
                        For Each tmpContentItem As EnvSettingsFileItem_PUNKTTYPENTAB.Item In CType(aContentItem, EnvSettingsFileItem_PUNKTTYPENTAB).pContentItems.Values
                            If tmpContentItem IsNot Nothing Then
                                If tmpContentItem.IsValid Then
                                    If tmpContentItem.Code = CODE Then
                                        retObj = tmpContentItem
                                    End If
                                End If
                            End If
                            ' Stops at the first hit inside this table. The check after the inner
                            ' loop then ends the outer scan, so the same code in a later table is
                            ' never reached.
                            If retObj IsNot Nothing Then Exit For
                        Next
                    End If
                End If
                If retObj IsNot Nothing Then Exit For
            Next
        End If
        Return retObj
    End Function

    ''' <summary>
    ''' Get PUNKTSYMBOLTAB
    ''' </summary>
    ''' <param name="CODE"></param>
    ''' <param name="ScaleCodeStr"></param>
    ''' <returns></returns>
    Public Shared Function getPUNKTSYMBOL(ByVal CODE As String, ByVal ScaleCodeStr As String) As EnvSettingsFileItem_PUNKTSYMBOLTAB.Item
        ' Both the code and the scale must fit. For example, ScaleCodeStr "500" with an entry
        ' ScaleCode "1 1000" passes through the "1" group, because 500 < 1000. A code whose
        ' entries all fail the scale test yields Nothing.
        Dim retObj As EnvSettingsFileItem_PUNKTSYMBOLTAB.Item = Nothing
        If initEnvironment(False, False, False) Then
            For Each aContentItem As EnvSettingItem In pValisEnvContent.Content.Values
                If aContentItem.GetType.Equals(GetType(EnvSettingsFileItem_PUNKTSYMBOLTAB)) Then
                    If aContentItem.isValid Then
                        For Each tmpContentItem As EnvSettingsFileItem_PUNKTSYMBOLTAB.Item In CType(aContentItem, EnvSettingsFileItem_PUNKTSYMBOLTAB).pContentItems.Values
                            If tmpContentItem IsNot Nothing Then
                                If tmpContentItem.IsValid Then
                                    ' AndAlso means isScaleValid runs only for entries whose code
                                    ' already matches, so its numeric conversion of ScaleCodeStr
                                    ' happens only for those entries.
                                    If tmpContentItem.Code = CODE AndAlso isScaleValid(ScaleCodeStr, tmpContentItem.ScaleCode) Then
                                        retObj = tmpContentItem
                                    End If
                                End If
                            End If
                            If retObj IsNot Nothing Then Exit For
                        Next
                    End If
                End If
                If retObj IsNot Nothing Then Exit For
            Next
        End If
        Return retObj

    End Function

    ''' <summary>
    ''' Get LINIENTAB
    ''' </summary>
    ''' <param name="CODE"></param>
    ''' <param name="ScaleCodeStr"></param>
    ''' <returns></returns>
    Public Shared Function getLINIENDEF(ByVal CODE As String, ByVal ScaleCodeStr As String) As EnvSettingsFileItem_LINIENTAB.Item
        ' A missed lookup is not returned as Nothing here; see the fallback after the scan.
        Dim retObj As EnvSettingsFileItem_LINIENTAB.Item = Nothing
        If initEnvironment(False, False, False) Then
            For Each aContentItem As EnvSettingItem In pValisEnvContent.Content.Values
                If aContentItem.GetType.Equals(GetType(EnvSettingsFileItem_LINIENTAB)) Then
                    If aContentItem.isValid Then
                        For Each tmpContentItem As EnvSettingsFileItem_LINIENTAB.Item In CType(aContentItem, EnvSettingsFileItem_LINIENTAB).pContentItems.Values
                            If tmpContentItem IsNot Nothing Then
                                If tmpContentItem.IsValid Then
                                    ' An entry ScaleCode of "ALLE" fits any ScaleCodeStr. An entry
                                    ' without spaces must equal ScaleCodeStr exactly, ignoring
                                    ' case.
                                    If tmpContentItem.Code = CODE AndAlso isScaleValid(ScaleCodeStr, tmpContentItem.ScaleCode) Then
                                        retObj = tmpContentItem
                                    End If
                                End If
                            End If
                            If retObj IsNot Nothing Then Exit For
                        Next
                    End If
                End If
                If retObj IsNot Nothing Then Exit For
            Next
        End If
        ' This is the only getter here that never returns Nothing. When no entry fits the code and
        ' scale, a message is queued as part of a complex error, and the item built with True is
        ' handed back in place of a table entry.
        If retObj Is Nothing Then
            TORTERIOMessaging.MessageAdd2("Linientyp nicht gefunden, 'Continuous' wird statt dessen verwendet.", , TORTERIOMessaging.MsgTypes.PartOfComplexError)
            retObj = New EnvSettingsFileItem_LINIENTAB.Item(True)
        End If
        Return retObj
    End Function

    ''' <summary>
    ''' Get GRUNDLINIENTAB
    ''' </summary>
    ''' <param name="CODE"></param>
    ''' <returns></returns>
    Public Shared Function getGRUNDLINIENDEF(ByVal CODE As String) As EnvSettingsFileItem_GRUNDLINIENTAB.Item
        ' Matches on code only, without a scale test. Callers get Nothing when initEnvironment
        ' fails or the code is absent.
        Dim retObj As EnvSettingsFileItem_GRUNDLINIENTAB.Item = Nothing
        If initEnvironment(False, False, False) Then
            For Each aContentItem As EnvSettingItem In pValisEnvContent.Content.Values
                If aContentItem.GetType.Equals(GetType(EnvSettingsFileItem_GRUNDLINIENTAB)) Then
                    If aContentItem.isValid Then
                        For Each tmpContentItem As EnvSettingsFileItem_GRUNDLINIENTAB.Item In CType(aContentItem, EnvSettingsFileItem_GRUNDLINIENTAB).pContentItems.Values
                            If tmpContentItem IsNot Nothing Then
                                If tmpContentItem.IsValid Then
                                    If tmpContentItem.Code = CODE Then
                                        retObj = tmpContentItem
                                    End If
                                End If
                            End If
                            If retObj IsNot Nothing Then Exit For
                        Next
                    End If
                End If
                If retObj IsNot Nothing Then Exit For
            Next
        End If
        Return retObj
    End Function

    ''' <summary>
    ''' Get LINIENSYMBOLTAB
    ''' </summary>
    ''' <param name="CODE"></param>
    ''' <returns></returns>
    Public Shared Function getLINIENSYMBOL(ByVal CODE As String) As EnvSettingsFileItem_LINIENSYMBOLTAB.Item
        ' Same first-match scan by code only; Nothing means no valid entry with this code exists
        ' in any line symbol table.
        Dim retObj As EnvSettingsFileItem_LINIENSYMBOLTAB.Item = Nothing
        If initEnvironment(False, False, False) Then
            For Each aContentItem As EnvSettingItem In pValisEnvContent.Content.Values
                If aContentItem.GetType.Equals(GetType(EnvSettingsFileItem_LINIENSYMBOLTAB)) Then
                    If aContentItem.isValid Then
                        For Each tmpContentItem As EnvSettingsFileItem_LINIENSYMBOLTAB.Item In CType(aContentItem, EnvSettingsFileItem_LINIENSYMBOLTAB).pContentItems.Values
                            If tmpContentItem IsNot Nothing Then
                                If tmpContentItem.IsValid Then
                                    If tmpContentItem.Code = CODE Then
                                        retObj = tmpContentItem
                                    End If
                                End If
                            End If
                            If retObj IsNot Nothing Then Exit For
                        Next
                    End If
                End If
                If retObj IsNot Nothing Then Exit For
            Next
        End If
        Return retObj
    End Function

    ''' <summary>
    ''' Get SYMBLINIENTAB
    ''' </summary>
    ''' <param name="CODE"></param>
    ''' <returns></returns>
    Public Shared Function getSYMBOLLINIEN(ByVal CODE As String) As EnvSettingsFileItem_SYMBLINIENTAB.Item
        ' Same first-match scan by code only over the symbol line tables, returning Nothing on a
        ' miss.
        Dim retObj As EnvSettingsFileItem_SYMBLINIENTAB.Item = Nothing
        If initEnvironment(False, False, False) Then
            For Each aContentItem As EnvSettingItem In pValisEnvContent.Content.Values
                If aContentItem.GetType.Equals(GetType(EnvSettingsFileItem_SYMBLINIENTAB)) Then
                    If aContentItem.isValid Then
                        For Each tmpContentItem As EnvSettingsFileItem_SYMBLINIENTAB.Item In CType(aContentItem, EnvSettingsFileItem_SYMBLINIENTAB).pContentItems.Values
                            If tmpContentItem IsNot Nothing Then
                                If tmpContentItem.IsValid Then
                                    If tmpContentItem.Code = CODE Then
                                        retObj = tmpContentItem
                                    End If
                                End If
                            End If
                            If retObj IsNot Nothing Then Exit For
                        Next
                    End If
                End If
                If retObj IsNot Nothing Then Exit For
            Next
        End If
        Return retObj
    End Function

    ''' <summary>
    ''' Get TEXTTAB
    ''' </summary>
    ''' <param name="CODE"></param>
    ''' <param name="ScaleCodeStr"></param>
    ''' <returns></returns>
    Public Shared Function getTEXTDEF(ByVal CODE As String, ByVal ScaleCodeStr As String) As EnvSettingsFileItem_TEXTTAB.Item
        ' Text definitions are scale dependent. The first entry that matches the code and passes
        ' isScaleValid is returned, so the entry order decides between overlapping scale ranges.
        Dim retObj As EnvSettingsFileItem_TEXTTAB.Item = Nothing
        If initEnvironment(False, False, False) Then
            For Each aContentItem As EnvSettingItem In pValisEnvContent.Content.Values
                If aContentItem.GetType.Equals(GetType(EnvSettingsFileItem_TEXTTAB)) Then
                    If aContentItem.isValid Then
                        For Each tmpContentItem As EnvSettingsFileItem_TEXTTAB.Item In CType(aContentItem, EnvSettingsFileItem_TEXTTAB).pContentItems.Values
                            If tmpContentItem IsNot Nothing Then
                                If tmpContentItem.IsValid Then
                                    ' If two entries share the code and both fit the scale, for
                                    ' example "ALLE" and "1000 10000" with scale 2000, whichever
                                    ' comes first in the table is taken.
                                    If tmpContentItem.Code = CODE AndAlso isScaleValid(ScaleCodeStr, tmpContentItem.ScaleCode) Then
                                        retObj = tmpContentItem
                                    End If
                                End If
                            End If
                            If retObj IsNot Nothing Then Exit For
                        Next
                    End If
                End If
                If retObj IsNot Nothing Then Exit For
            Next
        End If
        Return retObj
    End Function

    ''' <summary>
    ''' Get ATTRIBUTBESCHRIFTUNGSTAB
    ''' </summary>
    ''' <param name="CODE"></param>
    ''' <returns></returns>
    Public Shared Function getATTRIBUTBESCHRIFTUNGDEF(ByVal CODE As String) As EnvSettingsFileItem_ATTRIBUTBESCHRIFTUNGSTAB.Item
        ' Code-only lookup over the attribute label tables; Nothing on a miss.
        Dim retObj As EnvSettingsFileItem_ATTRIBUTBESCHRIFTUNGSTAB.Item = Nothing
        If initEnvironment(False, False, False) Then
            For Each aContentItem As EnvSettingItem In pValisEnvContent.Content.Values
                If aContentItem.GetType.Equals(GetType(EnvSettingsFileItem_ATTRIBUTBESCHRIFTUNGSTAB)) Then
                    If aContentItem.isValid Then
                        For Each tmpContentItem As EnvSettingsFileItem_ATTRIBUTBESCHRIFTUNGSTAB.Item In CType(aContentItem, EnvSettingsFileItem_ATTRIBUTBESCHRIFTUNGSTAB).pContentItems.Values
                            If tmpContentItem IsNot Nothing Then
                                If tmpContentItem.IsValid Then
                                    If tmpContentItem.Code = CODE Then
                                        retObj = tmpContentItem
                                    End If
                                End If
                            End If
                            If retObj IsNot Nothing Then Exit For
                        Next
                    End If
                End If
                If retObj IsNot Nothing Then Exit For
            Next
        End If
        Return retObj
    End Function

    ''' <summary>
    ''' Get FONTTAB
    ''' </summary>
    ''' <param name="CODE"></param>
    ''' <returns></returns>
    Public Shared Function getFONT(ByVal CODE As String) As EnvSettingsFileItem_FONTTAB.Item
        ' Code-only lookup over the font tables; Nothing on a miss.
        Dim retObj As EnvSettingsFileItem_FONTTAB.Item = Nothing
        If initEnvironment(False, False, False) Then
            For Each aContentItem As EnvSettingItem In pValisEnvContent.Content.Values
                If aContentItem.GetType.Equals(GetType(EnvSettingsFileItem_FONTTAB)) Then
                    If aContentItem.isValid Then
                        For Each tmpContentItem As EnvSettingsFileItem_FONTTAB.Item In CType(aContentItem, EnvSettingsFileItem_FONTTAB).pContentItems.Values
                            If tmpContentItem IsNot Nothing Then
                                If tmpContentItem.IsValid Then
                                    If tmpContentItem.Code = CODE Then
                                        retObj = tmpContentItem
                                    End If
                                End If
                            End If
                            If retObj IsNot Nothing Then Exit For
                        Next
                    End If
                End If
                If retObj IsNot Nothing Then Exit For
            Next
        End If
        Return retObj
    End Function

    ''' <summary>
    ''' Get FEDERNTAB
    ''' </summary>
    ''' <param name="CODE"></param>
    ''' <returns></returns>
    Public Shared Function getFEDER(ByVal CODE As Integer) As EnvSettingsFileItem_FEDERNTAB.Item
        ' The lookup key is an Integer here, unlike the String codes of most other getters;
        ' Nothing on a miss.
        Dim retObj As EnvSettingsFileItem_FEDERNTAB.Item = Nothing
        If initEnvironment(False, False, False) Then
            For Each aContentItem As EnvSettingItem In pValisEnvContent.Content.Values
                If aContentItem.GetType.Equals(GetType(EnvSettingsFileItem_FEDERNTAB)) Then
                    If aContentItem.isValid Then
                        For Each tmpContentItem As EnvSettingsFileItem_FEDERNTAB.Item In CType(aContentItem, EnvSettingsFileItem_FEDERNTAB).pContentItems.Values
                            If tmpContentItem IsNot Nothing Then
                                If tmpContentItem.IsValid Then
                                    If tmpContentItem.Code = CODE Then
                                        retObj = tmpContentItem
                                    End If
                                End If
                            End If
                            If retObj IsNot Nothing Then Exit For
                        Next
                    End If
                End If
                If retObj IsNot Nothing Then Exit For
            Next
        End If
        Return retObj
    End Function

    ''' <summary>
    ''' Get FARBENTAB
    ''' </summary>
    ''' <param name="CODE"></param>
    ''' <returns></returns>
    Public Shared Function getFARBE(ByVal CODE As Integer) As EnvSettingsFileItem_FARBENTAB.Item
        ' Integer key as in getFEDER; the first valid entry with this code across all colour
        ' tables is returned.
        Dim retObj As EnvSettingsFileItem_FARBENTAB.Item = Nothing
        If initEnvironment(False, False, False) Then
            For Each aContentItem As EnvSettingItem In pValisEnvContent.Content.Values
                If aContentItem.GetType.Equals(GetType(EnvSettingsFileItem_FARBENTAB)) Then
                    If aContentItem.isValid Then
                        For Each tmpContentItem As EnvSettingsFileItem_FARBENTAB.Item In CType(aContentItem, EnvSettingsFileItem_FARBENTAB).pContentItems.Values
                            If tmpContentItem IsNot Nothing Then
                                If tmpContentItem.IsValid Then
                                    If tmpContentItem.Code = CODE Then
                                        retObj = tmpContentItem
                                    End If
                                End If
                            End If
                            If retObj IsNot Nothing Then Exit For
                        Next
                    End If
                End If
                If retObj IsNot Nothing Then Exit For
            Next
        End If
        Return retObj
    End Function

    ''' <summary>
    ''' Get TEXTGROESSENTAB
    ''' </summary>
    ''' <param name="CODE"></param>
    ''' <returns></returns>
    Public Shared Function getTEXTGROESSE(ByVal CODE As String) As EnvSettingsFileItem_TEXTGROESSENTAB.Item
        ' Code-only lookup over the text size tables; Nothing on a miss.
        Dim retObj As EnvSettingsFileItem_TEXTGROESSENTAB.Item = Nothing
        If initEnvironment(False, False, False) Then
            For Each aContentItem As EnvSettingItem In pValisEnvContent.Content.Values
                If aContentItem.GetType.Equals(GetType(EnvSettingsFileItem_TEXTGROESSENTAB)) Then
                    If aContentItem.isValid Then
                        For Each tmpContentItem As EnvSettingsFileItem_TEXTGROESSENTAB.Item In CType(aContentItem, EnvSettingsFileItem_TEXTGROESSENTAB).pContentItems.Values
                            If tmpContentItem IsNot Nothing Then
                                If tmpContentItem.IsValid Then
                                    If tmpContentItem.Code = CODE Then
                                        retObj = tmpContentItem
                                    End If
                                End If
                            End If
                            If retObj IsNot Nothing Then Exit For
                        Next
                    End If
                End If
                If retObj IsNot Nothing Then Exit For
            Next
        End If
        Return retObj
    End Function

    ''' <summary>
    ''' Get SYMBOLTAB
    ''' </summary>
    ''' <param name="CODE"></param>
    ''' <param name="ScaleCodeStr"></param>
    ''' <returns></returns>
    Public Shared Function getSYMBOL(ByVal CODE As String, ByVal ScaleCodeStr As String) As EnvSettingsFileItem_SYMBOLTAB.Item
        ' Scale-aware like getPUNKTSYMBOL: the first valid symbol entry whose code matches and
        ' whose ScaleCode accepts ScaleCodeStr is returned.
        Dim retObj As EnvSettingsFileItem_SYMBOLTAB.Item = Nothing
        If initEnvironment(False, False, False) Then
            For Each aContentItem As EnvSettingItem In pValisEnvContent.Content.Values
                If aContentItem.GetType.Equals(GetType(EnvSettingsFileItem_SYMBOLTAB)) Then
                    If aContentItem.isValid Then
                        For Each tmpContentItem As EnvSettingsFileItem_SYMBOLTAB.Item In CType(aContentItem, EnvSettingsFileItem_SYMBOLTAB).pContentItems.Values
                            If tmpContentItem IsNot Nothing Then
                                If tmpContentItem.IsValid Then
                                    If tmpContentItem.Code = CODE AndAlso isScaleValid(ScaleCodeStr, tmpContentItem.ScaleCode) Then
                                        retObj = tmpContentItem
                                    End If
                                End If
                            End If
                            If retObj IsNot Nothing Then Exit For
                        Next
                    End If
                End If
                If retObj IsNot Nothing Then Exit For
            Next
        End If
        Return retObj

    End Function


    ''' <summary>
    ''' Flächendefinition zurückgeben
    ''' </summary>
    ''' <param name="CODE"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function getFLAECHENDEF(ByVal CODE As String, ByVal ScaleCodeStr As String) As EnvSettingsFileItem_FLAECHENTAB.Item
        ' getFlaechenNames lists area codes regardless of scale, so a code taken from that list
        ' can still give Nothing here when none of its entries fits ScaleCodeStr.
        Dim retObj As EnvSettingsFileItem_FLAECHENTAB.Item = Nothing
        If initEnvironment(False, False, False) Then
            For Each aContentItem As EnvSettingItem In pValisEnvContent.Content.Values
                If aContentItem.GetType.Equals(GetType(EnvSettingsFileItem_FLAECHENTAB)) Then
                    If aContentItem.isValid Then
                        For Each tmpContentItem As EnvSettingsFileItem_FLAECHENTAB.Item In CType(aContentItem, EnvSettingsFileItem_FLAECHENTAB).pContentItems.Values
                            If tmpContentItem IsNot Nothing Then
                                If tmpContentItem.IsValid Then
                                    ' Example: an entry "A1" with ScaleCode "10000" and
                                    ' ScaleCodeStr "25000" matches, because 25000 >= 10000. With
                                    ' ScaleCodeStr "5000" it does not.
                                    If tmpContentItem.Code = CODE AndAlso isScaleValid(ScaleCodeStr, tmpContentItem.ScaleCode) Then
                                        retObj = tmpContentItem
                                    End If
                                End If
                            End If
                            If retObj IsNot Nothing Then Exit For
                        Next
                    End If
                End If
                If retObj IsNot Nothing Then Exit For
            Next
        End If
        Return retObj
    End Function

#End Region

#Region " Held function functions valid..."

    ''' <summary>
    ''' Spec. PlotScale is valid for the (possibly range of) scales of a symbol.
    ''' </summary>
    ''' <param name="PlotScale"></param>
    ''' <param name="SymbolDefScale"></param>
    ''' <returns></returns>
    ''' <remarks>Diese Funktion sollte auch logisch in ValisEnvironmentContent.EnvSettingsFileItem_SYMBOLTAB.EnvSettingsFileItem_SubItem_SYMBOLTAB.Item.IsValid berücksichtigt werden.</remarks>
    Private Shared Function isScaleValid(ByVal PlotScale As String, ByVal SymbolDefScale As String) As Boolean
        ' The function name is the result variable. It starts False and is set True only in a
        ' branch that finds a match, so every unmatched path ends False.
        isScaleValid = False
        ' Tabs become spaces, then the text is uppercased and trimmed, so "alle" or
        ' "1000<tab>10000" are handled like "ALLE" and "1000 10000". A Nothing definition raises a
        ' NullReferenceException here.
        Dim sDefScale As String = SymbolDefScale.Replace(vbTab, " ").ToUpper.Trim
        If sDefScale = "ALLE" Then
            isScaleValid = True
        ElseIf (sDefScale = PlotScale.ToUpper) Then
            isScaleValid = True
        ElseIf Not sDefScale.Contains(" ") Then
            'not a value, but has also no spaces -> it is a detail code like XL-, V4 -> the old, complete way should than be used, is not valid in this version
            '(can than be added later, if somebody needs)
        Else
            ' Splitting on spaces and dropping empty entries turns "1  1000" into the two groups
            ' "1" and "1000".
            Dim defScaleValues As String() = sDefScale.Split(" ".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
            Dim PlotScaleValue As Double = Convert.ToDouble(PlotScale)
            ' Group "1" covers scales below 1000, "1000" covers 1000 up to below 10000, and
            ' "10000" covers 10000 and above; any other token matches nothing. Example: "1000
            ' 10000" with scale 2500 is True through "1000", and with scale 500 it is False.
            For Each testScaleGroup As String In defScaleValues
                If testScaleGroup = "1" AndAlso PlotScaleValue < 1000 Then
                    isScaleValid = True
                    Exit For
                ElseIf testScaleGroup = "1000" AndAlso PlotScaleValue >= 1000 AndAlso PlotScaleValue < 10000 Then
                    isScaleValid = True
                    Exit For
                ElseIf testScaleGroup = "10000" AndAlso PlotScaleValue >= 10000 Then
                    isScaleValid = True
                    Exit For
                End If
            Next
        End If
    End Function

#End Region

    ''' <summary>
    ''' Creates the layer inside the caller's transaction and returns its ObjectId. The name first
    ''' goes through convertToValidName, so the stored layer name can differ from LayerName.
    ''' </summary>
    Friend Shared Function createLayer(ByRef AcadDocDB As Database, ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction,
                              ByVal LayerName As String, ByVal LayerColorIndex As Short, ByVal Plotable As Boolean, ByVal ValisLayerNumber As Integer,
                              ByVal ViewportFrozen As Boolean) As ObjectId
        createLayer = TORTERIOAcTools.createLayer(TrAct, AcadDocDB, AppConstants.convertToValidName(LayerName), LayerColorIndex, -1, 0, "", Plotable, True, 0)
        ' A negative ValisLayerNumber means no number is stored, and the description stays as
        ' TORTERIOAcTools.createLayer left it.
        If ValisLayerNumber >= 0 Then
            'save the ValisLayerNumber in the LayerDescription, needed later for delete the layer in xml-mode
            Dim aLayer As LayerTableRecord = TrAct.GetObject(createLayer, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite)
            aLayer.Description = ValisLayerNumber.ToString
        End If
        If ViewportFrozen Then
            ' The record is opened again when both options apply. Setting
            ' ViewportVisibilityDefault to True makes the layer frozen in newly created viewports,
            ' not in existing ones.
            Dim aLayer As LayerTableRecord = TrAct.GetObject(createLayer, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite)
            aLayer.ViewportVisibilityDefault = True ' frozen vp
        End If
    End Function

End Class
