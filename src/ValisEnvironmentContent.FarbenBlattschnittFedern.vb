' Reads VALIS environment table files into dictionaries of sub-items keyed by their code: color
' tables (.FAR), sheet cut tables (.BLS) and pen tables (.FED). It also defines the sub-item type
' for attribute label tables. For each table class, matchesFiletype decides whether a path belongs
' to it. Its getContentFromFile then reads the file, drops CR characters, splits it into non-empty
' lines and takes the first line as the VALIS version. It passes line indices to its nested Item
' constructor, which parses the fields for that version and sets Key, validity and the raw
' DataStringLines. Errors from a single entry are caught and reported through TORTERIOMessaging,
' so reading goes on with the next entry. Pen items resolve their color number to an AutoCAD color
' through getFARBE, and two TypeConverters give property grids fixed drop-down lists.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports TORTERIO.TORTERIOTools
Imports System.Runtime.InteropServices
Imports TORTERIO.TORTERIOTools.TORTERIOAcadTools
Imports System.ComponentModel
Imports TORTERIO.HMap.ValisEnvironmentContent.EnvSettingsFileItem_INITDBTAB
Imports TORTERIO.HMap.ValisEnvironmentContent.EnvSettingsFileItem_VERBINDTAB

Partial Public Class ValisEnvironmentContent

#Region "FARBEN, LINIEN, LINETYPes"

    ''' <summary>
    ''' Loads a color table in which each data line after the version line defines one color, stored
    ''' in pContentItems under its numeric code.
    ''' </summary>
    Public Class EnvSettingsFileItem_FARBENTAB
        Inherits EnvSettingFileItem

        ''' <summary>
        ''' Returned by FileType and passed to each Item, so version and read error messages name
        ''' the table kind.
        ''' </summary>
        Private pFileType As String = "FARBENTABELLE"

        Public Sub New(EnvSettingName As String, EnvFileNameRelative As String, EnvFileNameAbsolute As String)
            MyBase.New(EnvSettingName, EnvFileNameRelative, EnvFileNameAbsolute)
        End Sub

        Public Overrides ReadOnly Property FileType As String
            Get
                Return pFileType
            End Get
        End Property

        ''' <summary>
        ''' Rebuilds pContentItems only when refresh is True or nothing has been loaded yet;
        ''' otherwise the cached items are reused. Returns True only while the object is valid and
        ''' holds at least one item, so a file with only comments or rejected lines gives False
        ''' without being marked invalid.
        ''' </summary>
        Public Overrides Function getContentFromFile(refresh As Boolean) As Boolean
            Dim OK As Boolean = False
            If isValid = True Then
                If refresh = True OrElse pContentItems Is Nothing Then
                    ' The dictionary is replaced before the file is read, so if reading fails the
                    ' previous items are gone and an empty dictionary remains.
                    pContentItems = New Dictionary(Of String, EnvSettingsFileItem_SubItem)
                    Dim ctstr As String = My.Computer.FileSystem.ReadAllText(FileNameAbsolute)
                    ' Removing CR first lets CRLF and LF files split the same way on LF alone.
                    ctstr = ctstr.Replace(vbCr, "")
                    ' A file without non-empty lines is treated as not starting with VALIS.
                    ' Blank lines are dropped here, so indices count only
                    ' non-empty lines.
                    Dim textLines As String() = ctstr.Split(vbLf.ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
                    'Check First Line
                    If textLines.Length > 0 AndAlso textLines(0).StartsWith("VALIS") = True Then
                        ' The trimmed first line, such as "VALIS4.1.1", selects the parsing branch
                        ' in Item, which compares it after upper-casing.
                        pValisVersion = textLines(0).Trim
                        Dim idx As Integer = 1
                        ' Every remaining line is tried as one item. Lines that Item rejects
                        ' (comments, wrong field count, code not above zero) are simply not added.
                        Do Until idx > textLines.GetUpperBound(0)
                            Try
                                ' Item gets the whole array and the index but reads only that one
                                ' line.
                                Dim it As New Item(textLines, idx, pValisVersion, pFileType)
                                If it IsNot Nothing AndAlso it.IsValid = True Then
                                    ' A second line with the same code makes Dictionary.Add throw;
                                    ' the catch below reports it and the loop goes on, so the
                                    ' first definition of a code is kept.
                                    pContentItems.Add(it.KeyAsStr, it)
                                End If
                            Catch ex As Exception
                                TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der '" & FileType & "'.", ex, TORTERIOMessaging.MsgTypes.MsgError, False, Nothing)
                            End Try
                            idx += 1
                        Loop
                    Else
                        TORTERIOTools.TORTERIOMessaging.MessageAdd2("Keine gültige Datei vom Typ '" & FileType & "', beginnt nicht mit VALIS<Version>, Datei: " & FileNameRelative & vbCrLf & FileNameAbsolute, Nothing, TORTERIOMessaging.MsgTypes.MsgError, False, Nothing)
                        ' Once marked invalid, every later call returns False at once without
                        ' rereading the file.
                        isValid = False
                    End If
                End If
                OK = pContentItems IsNot Nothing AndAlso pContentItems.Count > 0
            End If
            Return OK
        End Function

        ''' <summary>
        ''' The extension test is case-insensitive because the path is upper-cased. The file must
        ''' also exist, but its content is not inspected.
        ''' </summary>
        Public Shared Function matchesFiletype(FullFileName As String) As Boolean
            Dim OK As Boolean = False
            If FullFileName.ToUpper.EndsWith(".FAR") Then
                If My.Computer.FileSystem.FileExists(FullFileName) Then
                    OK = True
                End If
            End If
            Return OK
        End Function

#Region "SubItem Type Farben"

        ''' <summary>
        ''' One color entry. The key is the color code, and R, G and B are kept as Doubles until
        ''' they are read through the integer properties.
        ''' </summary>
        Public Class Item
            Inherits EnvSettingsFileItem_SubItem

            Private pColorName As String = ""
            Private pR As Double = 0
            Private pG As Double = 0
            Private pB As Double = 0

            ''' <summary>
            ''' Only version VALIS4.1.1 is parsed; any other version logs a message and leaves the
            ''' item invalid. A line is used only if it does not start with "#", splits into exactly
            ''' five tab fields and has a first field above zero. Example:
            ''' "12&lt;tab&gt;&lt;Gruen&gt;&lt;tab&gt;0&lt;tab&gt;128,5&lt;tab&gt;0" gives Key 12,
            ''' ColorName "Gruen", pR 0, pG 128.5, pB 0.
            ''' </summary>
            Friend Sub New(ByRef TextLines As String(), StartIndex As Integer, ValisVersion As String, CallingTypeStr As String)
                MyBase.New(ValisVersion, CallingTypeStr)
                Dim ver As String = ValisVersion.ToUpper
                Select Case ver
                    Case "VALIS4.1.1"
                        Dim tline As String = TextLines(StartIndex)
                        If tline.StartsWith("#") = False Then
                            ' RemoveEmptyEntries treats consecutive tabs as one separator, so
                            ' columns may be aligned with several tabs, but an empty column cannot
                            ' be expressed.
                            Dim ar As String() = tline.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                            If ar.GetUpperBound(0) = 4 Then
                                If Val(ar(0)) > 0 Then
                                    ' Val stops at the first character it cannot read, so a code
                                    ' such as "3,7" is stored as key 3.
                                    Key = CInt(Val(ar(0)))
                                    ' Angle brackets around the name are stripped, so "<Rot>" is
                                    ' stored as "Rot".
                                    pColorName = ar(1).Trim.Replace("<", "").Replace(">", "")
                                    ' Val reads only a dot as decimal separator, so commas become
                                    ' dots and ChrW(&H22) characters are removed first; "128,5"
                                    ' becomes 128.5.
                                    pR = Val(ar(2).Trim.Replace(ChrW(&H22), "").Replace(",", "."))
                                    pG = Val(ar(3).Trim.Replace(ChrW(&H22), "").Replace(",", "."))
                                    pB = Val(ar(4).Trim.Replace(ChrW(&H22), "").Replace(",", "."))
                                    DataStringLines.Add(tline)
                                    pIsValid = (KeyAsInt > 0)
                                End If
                            End If
                        End If
                    Case Else
                        TORTERIOTools.TORTERIOMessaging.MessageAdd2("Valis-Version not supported: '" & ValisVersion & "' / Filetype: '" & CallingTypeStr & "'", Nothing, TORTERIOMessaging.MsgTypes.MsgError, False, Nothing)
                End Select
            End Sub


            ''' <summary>
            ''' Code exposes the key as an integer. The Category attribute groups these properties
            ''' under EnvSettingItem in a property grid.
            ''' </summary>
            <Category("EnvSettingItem")> Public ReadOnly Property Code As Integer
                Get
                    Return KeyAsInt
                End Get
            End Property


            <Category("EnvSettingItem")> Public ReadOnly Property ColorName As String
                Get
                    Return pColorName
                End Get
            End Property

            ''' <summary>
            ''' CInt rounds the stored Double to the nearest integer with ties to even, so 128.5
            ''' gives 128 and 129.5 gives 130.
            ''' </summary>
            <Category("EnvSettingItem")> Public ReadOnly Property R As Integer
                Get
                    Return CInt(pR)
                End Get
            End Property


            <Category("EnvSettingItem")> Public ReadOnly Property G As Integer
                Get
                    Return CInt(pG)
                End Get
            End Property

            <Category("EnvSettingItem")> Public ReadOnly Property B As Integer
                Get
                    Return CInt(pB)
                End Get
            End Property

            ''' <summary>
            ''' Color.FromArgb raises an ArgumentException when a component is outside 0 to 255, so
            ''' such values from the file surface here rather than while parsing.
            ''' </summary>
            <Category("EnvSettingItem")> Public ReadOnly Property Color As System.Drawing.Color
                Get
                    Return System.Drawing.Color.FromArgb(R, G, B)
                End Get
            End Property

            ''' <summary>
            ''' Converts the RGB value to an AutoCAD true color. An entry of exactly 255, 255, 255
            ''' comes back as 0, 0, 0, and all other entries are unchanged; the test compares
            ''' against a newly built RGB color.
            ''' </summary>
            Public Function getAsCadColor() As Autodesk.AutoCAD.Colors.Color
                Dim res As Autodesk.AutoCAD.Colors.Color = Autodesk.AutoCAD.Colors.Color.FromColor(Color)

                If res = Autodesk.AutoCAD.Colors.Color.FromRgb(CByte(255), CByte(255), CByte(255)) Then res = Autodesk.AutoCAD.Colors.Color.FromRgb(CByte(0), CByte(0), CByte(0))

                Return res
            End Function

        End Class

#End Region

    End Class

    Partial Public Class EnvSettingsFileItem_GRUNDLINIENTAB
        Inherits EnvSettingFileItem

        ''' <summary>
        ''' Names the table kind returned by FileType; the constructor only passes its arguments to
        ''' EnvSettingFileItem.
        ''' </summary>
        Private pFileType As String = "GRUNDLINIENTABELLE"

        Public Sub New(EnvSettingName As String, EnvFileNameRelative As String, EnvFileNameAbsolute As String)
            MyBase.New(EnvSettingName, EnvFileNameRelative, EnvFileNameAbsolute)
        End Sub

        Public Overrides ReadOnly Property FileType As String
            Get
                Return pFileType
            End Get
        End Property


    End Class

#End Region

#Region "BLATTSCHNITTTABELLE"

    ''' <summary>
    ''' Loads a sheet cut table made of two-line entries, a key line followed by a tab-separated
    ''' data line, into pContentItems keyed by the trimmed key line.
    ''' </summary>
    Public Class EnvSettingsFileItem_BLATTSCHNITTTAB
        Inherits EnvSettingFileItem

        Private pFileType As String = "BLATTSCHNITTTABELLE"

        Public Sub New(EnvSettingName As String, EnvFileNameRelative As String, EnvFileNameAbsolute As String)
            MyBase.New(EnvSettingName, EnvFileNameRelative, EnvFileNameAbsolute)
        End Sub

        ''' <summary>
        ''' Uses the same cache and result rules as the color table loader. However, the first line
        ''' is taken as the version without checking for a VALIS prefix, and this method never marks
        ''' the object invalid.
        ''' </summary>
        Public Overrides Function getContentFromFile(refresh As Boolean) As Boolean
            Dim OK As Boolean = False
            If isValid = True Then
                If refresh = True OrElse pContentItems Is Nothing Then
                    pContentItems = New Dictionary(Of String, EnvSettingsFileItem_SubItem)
                    Dim ctstr As String = My.Computer.FileSystem.ReadAllText(FileNameAbsolute)
                    ctstr = ctstr.Replace(vbCr, "")
                    Dim textLines As String() = ctstr.Split(vbLf.ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
                    ' With no lines at all, no version is set here and the loop below does not
                    ' run, so the result is False.
                    If textLines.Length > 0 Then pValisVersion = textLines(0).Trim
                    'Example of an Item:
                    '"3,35" 
                    '	5	"1102"	0	1,       130,60000        14,27500	          0,        18,02500	1
                    Dim idx As Integer = 1
                    Do Until idx >= textLines.GetUpperBound(0)
                        Try
                            Dim it As New Item(textLines, idx, pValisVersion, pFileType)
                            ' Items are added without an IsValid check. An entry whose Item
                            ' throws, or whose key is already present, is reported by the catch
                            ' and skipped.
                            If it IsNot Nothing Then
                                pContentItems.Add(it.KeyAsStr, it)
                            End If
                        Catch ex As Exception
                            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der '" & FileType & "'.", ex, TORTERIOMessaging.MsgTypes.MsgError, False, Nothing)
                        End Try
                        ' Pairing is purely by position, so one extra or missing non-empty line
                        ' shifts every following entry by one line.
                        idx += 2
                    Loop
                End If
                OK = pContentItems IsNot Nothing AndAlso pContentItems.Count > 0
            End If
            Return OK
        End Function

        Public Overrides ReadOnly Property FileType As String
            Get
                Return pFileType
            End Get
        End Property

        ''' <summary>
        ''' Claims a path when it ends in ".BLS" in any case and the file exists; the content is not
        ''' read.
        ''' </summary>
        Public Shared Function matchesFiletype(FullFileName As String) As Boolean
            Dim OK As Boolean = False
            If FullFileName.ToUpper.EndsWith(".BLS") Then
                If My.Computer.FileSystem.FileExists(FullFileName) Then
                    OK = True
                End If
            End If
            Return OK
        End Function


#Region "SubItem Type BLS"

        ''' <summary>
        ''' One sheet cut entry. The key line becomes Key, and the data line supplies color number,
        ''' BeschriftungsCode, Sperrung, Rotation, DX, DY and base point type.
        ''' </summary>
        Friend Class Item
            Inherits EnvSettingsFileItem_SubItem

            Private pColor As Integer
            Private pBeschriftungsCode As String
            Private pSperrung As Double
            Private pRotation As Double
            Private pDX As Double
            Private pDY As Double
            Private pBasepointType As Integer

            ''' <summary>
            ''' Parses only version VALIS4.2.1. It reads the line after StartIndex without a bounds
            ''' check, relying on the caller's loop to keep that index inside the array.
            ''' </summary>
            Friend Sub New(ByRef TextLines As String(), StartIndex As Integer, ValisVersion As String, CallingTypeStr As String)
                MyBase.New(ValisVersion, CallingTypeStr)
                Dim ver As String = ValisVersion.ToUpper
                Select Case ver
                    Case "VALIS4.2.1"
                        ValisVersion = ValisVersion.Trim()
                        ' The key is the whole trimmed line, so any quote characters around it are
                        ' kept as part of the key.
                        Me.Key = TextLines(StartIndex).Trim

                        Me.DataStringLines.Add(TextLines(StartIndex + 0))
                        Me.DataStringLines.Add(TextLines(StartIndex + 1))
                        Dim ar As String() = TextLines(StartIndex + 1).Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                        ' Anything other than exactly seven non-empty tab fields throws. The index
                        ' in the message counts non-empty lines only, so it can differ from the
                        ' line number in the file.
                        If ar.GetLength(0) <> 7 Then
                            Throw New Exception("ungültiger Syntax in Zeile " & (StartIndex + 1).ToString)
                        Else
                            pColor = CInt(Val(ar(0)))
                            pBeschriftungsCode = ar(1).Trim
                            ' Commas become dots so Val reads decimals; "130,60000" gives 130.6,
                            ' and Val skips leading blanks inside the field.
                            pSperrung = Val(ar(2).Replace(",", "."))
                            pRotation = Val(ar(3).Replace(",", "."))
                            pDX = Val(ar(4).Replace(",", "."))
                            pDY = Val(ar(5).Replace(",", "."))
                            pBasepointType = CInt(Val(ar(6)))
                        End If
                    Case Else
                        TORTERIOTools.TORTERIOMessaging.MessageAdd2("Valis-Version not supported: '" & ValisVersion & "' / Filetype: '" & CallingTypeStr & "'", Nothing, TORTERIOMessaging.MsgTypes.MsgError, False, Nothing)
                End Select
            End Sub

            <Category("EnvSettingItem")> Public ReadOnly Property Color As Integer
                Get
                    Return pColor
                End Get
            End Property

            <Category("EnvSettingItem")> Public ReadOnly Property BeschriftungsCode As String
                Get
                    Return pBeschriftungsCode
                End Get
            End Property

            <Category("EnvSettingItem")> Public ReadOnly Property Sperrung As Double
                Get
                    Return pSperrung
                End Get
            End Property

            <Category("EnvSettingItem")> Public ReadOnly Property Rotation As Double
                Get
                    Return pRotation
                End Get
            End Property

            <Category("EnvSettingItem")> Public ReadOnly Property DX As Double
                Get
                    Return pDX
                End Get
            End Property

            <Category("EnvSettingItem")> Public ReadOnly Property DY As Double
                Get
                    Return pDY
                End Get
            End Property

            <Category("EnvSettingItem"), TypeConverter(GetType(VA_BasePointTypeConverter))> Public ReadOnly Property BasepointType As Integer
                Get
                    Return pBasepointType
                End Get
            End Property

            ''' <summary>
            ''' Shows BasepointType in a property grid as a fixed drop-down of five labels while the
            ''' property stays an Integer from 0 to 4.
            ''' </summary>
            Public Class VA_BasePointTypeConverter
                Inherits Int32Converter

                ''' <summary>
                ''' pValuesToUse and pValuesToShow are matched by position, so both arrays must keep
                ''' the same length and order.
                ''' </summary>
                Private pValuesToUse As Integer() = New Integer() {0, 1, 2, 3, 4}
                Private pValuesToShow As String() = New String() {"links-unten", "rechts-unten", "links-oben", "rechts-oben", "zentrum"}
                Public Sub New()
                    MyBase.New()
                End Sub

                Public Overrides Function GetStandardValuesSupported(context As ITypeDescriptorContext) As Boolean
                    Return True
                End Function

                Public Overrides Function GetStandardValuesExclusive(context As ITypeDescriptorContext) As Boolean
                    Return True
                End Function

                Public Overrides Function GetStandardValues(context As ITypeDescriptorContext) As Global.System.ComponentModel.TypeConverter.StandardValuesCollection
                    ' The grid's list holds the integers; ConvertTo turns each one into its label
                    ' for display.
                    Return New StandardValuesCollection(pValuesToUse)
                End Function

                ''' <summary>
                ''' Maps a label back to its integer by exact, case-sensitive comparison, so
                ''' "rechts-oben" gives 3; an unknown label falls back to 0.
                ''' </summary>
                Public Overrides Function ConvertFrom(context As ITypeDescriptorContext, culture As Globalization.CultureInfo, value As Object) As Object
                    Dim res As Integer = CInt(pValuesToUse(0))
                    Dim found As Boolean = False
                    For idx As Integer = pValuesToUse.GetLowerBound(0) To pValuesToUse.GetUpperBound(0)
                        If pValuesToShow(idx) = CStr(value) Then
                            res = CInt(pValuesToUse(idx))
                            found = True
                            Exit For
                        End If
                    Next
                    Return res
                End Function

                ''' <summary>
                ''' Returns the label as a string whatever destinationType asks for, so 4 gives
                ''' "zentrum"; values outside 0 to 4 show as "links-unten".
                ''' </summary>
                Public Overrides Function ConvertTo(context As ITypeDescriptorContext, culture As Globalization.CultureInfo, value As Object, destinationType As Type) As Object
                    Dim res As String = CStr(pValuesToShow(0))
                    Dim found As Boolean = False
                    For idx As Integer = pValuesToUse.GetLowerBound(0) To pValuesToUse.GetUpperBound(0)
                        If CInt(pValuesToUse(idx)) = Val(value) Then
                            res = CStr(pValuesToShow(idx))
                            found = True
                            Exit For
                        End If
                    Next
                    Return res
                End Function
            End Class


        End Class

#End Region

    End Class

#End Region

#Region "FEDERNTABELLE"

    ''' <summary>
    ''' Loads a pen table whose lines are grouped into sections by header lines. Single-pen lines
    ''' and pen range lines become items keyed by pen number.
    ''' </summary>
    Public Class EnvSettingsFileItem_FEDERNTAB
        Inherits EnvSettingFileItem

        Private pFileType As String = "FEDERN"

        Public Sub New(EnvSettingName As String, EnvFileNameRelative As String, EnvFileNameAbsolute As String)
            MyBase.New(EnvSettingName, EnvFileNameRelative, EnvFileNameAbsolute)
        End Sub

        Public Overrides ReadOnly Property FileType As String
            Get
                Return pFileType
            End Get
        End Property

        ''' <summary>
        ''' Same cache and validity rules as the color table. curserie holds the section of the last
        ''' header line seen, so lines before any header and lines in the TEXTFEDERNBEREICH section
        ''' are read but produce no items.
        ''' </summary>
        Public Overrides Function getContentFromFile(refresh As Boolean) As Boolean
            Dim OK As Boolean = False
            If isValid = True Then
                If refresh = True OrElse pContentItems Is Nothing Then
                    pContentItems = New Dictionary(Of String, EnvSettingsFileItem_SubItem)
                    Dim ctstr As String = My.Computer.FileSystem.ReadAllText(FileNameAbsolute)
                    ctstr = ctstr.Replace(vbCr, "")
                    Dim textLines As String() = ctstr.Split(vbLf.ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
                    'Check First Line
                    If textLines(0).StartsWith("VALIS") = True Then
                        pValisVersion = textLines(0).Trim
                        Dim idx As Integer = 1
                        Dim curserie As String = ""
                        Do Until idx > textLines.GetUpperBound(0)
                            Try
                                Dim curRowUpper As String = textLines(idx).ToUpper
                                ' GRAFIKFEDERNBEREICH must be tested before GRAFIKFEDERN because
                                ' the shorter header is a prefix of the longer one; in reverse
                                ' order, range headers would be taken as single-pen headers.
                                ' Matching is on the start of the upper-cased line, so headers are
                                ' case-insensitive and may carry trailing text.
                                If curRowUpper.StartsWith("GRAFIKFEDERNBEREICH") Then
                                    curserie = "GRAFIKFEDERNBEREICH"
                                ElseIf curRowUpper.StartsWith("GRAFIKFEDERN") Then
                                    curserie = "GRAFIKFEDERN"
                                ElseIf curRowUpper.StartsWith("TEXTFEDERNBEREICH") Then
                                    curserie = "TEXTFEDERNBEREICH"
                                Else
                                    Select Case curserie
                                        Case "GRAFIKFEDERN"
                                            ' Every line in the single-pen section goes to Item,
                                            ' which accepts only two-field lines; other lines are
                                            ' skipped without a message.
                                            Dim it As New Item(textLines, idx, pValisVersion, pFileType)
                                            If it IsNot Nothing AndAlso it.IsValid = True Then
                                                pContentItems.Add(it.KeyAsStr, it)
                                            End If
                                        Case "GRAFIKFEDERNBEREICH"
                                            Dim ln As String = textLines(idx)
                                            Dim vals As String() = ln.Split(vbTab.ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
                                            ' A range line needs at least three tab fields: first
                                            ' pen, last pen and color number, optionally followed
                                            ' by a name. Example: "10<tab>12<tab>5" creates pens
                                            ' 10, 11 and 12, each with color number 5 and the same
                                            ' raw line.
                                            If vals.GetUpperBound(0) >= 2 Then
                                                Dim idst As Integer = CInt(Val(vals(0)))
                                                Dim idEnd As Integer = CInt(Val(vals(1)))
                                                ' A range whose start is zero or below, or whose end
                                                ' is below its start, adds nothing.
                                                If idst > 0 AndAlso idEnd >= idst Then
                                                    For i As Integer = idst To idEnd
                                                        Dim it As New Item(i, ln, pValisVersion, pFileType)
                                                        If it IsNot Nothing AndAlso it.IsValid = True Then
                                                            ' If a pen in the range already exists, Add throws
                                                            ' and the remaining pens of that line are skipped;
                                                            ' the catch reports it and reading continues with
                                                            ' the next line.
                                                            pContentItems.Add(it.KeyAsStr, it)
                                                        End If
                                                    Next
                                                End If

                                            End If
                                        ' Lines in this section are accepted, but nothing is
                                        ' stored for them.
                                        Case "TEXTFEDERNBEREICH"
                                    End Select
                                End If
                            Catch ex As Exception
                                TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der '" & FileType & "'.", ex, TORTERIOMessaging.MsgTypes.MsgError, False, Nothing)
                            End Try
                            idx += 1
                        Loop
                    Else
                        TORTERIOTools.TORTERIOMessaging.MessageAdd2("Keine gültige Datei vom Typ '" & FileType & "', beginnt nicht mit VALIS<Version>, Datei: " & FileNameRelative & vbCrLf & FileNameAbsolute, Nothing, TORTERIOMessaging.MsgTypes.MsgError, False, Nothing)
                        isValid = False
                    End If
                End If
                OK = pContentItems IsNot Nothing AndAlso pContentItems.Count > 0
            End If
            Return OK
        End Function


        ''' <summary>
        ''' Besides a ".FED" extension in any case and an existing file, the whole file is read and
        ''' must contain GRAFIKFEDERN or TEXTFEDERN anywhere, in any case, so other .FED files are
        ''' not claimed by this type.
        ''' </summary>
        Public Shared Function matchesFiletype(FullFileName As String) As Boolean
            Dim OK As Boolean = False
            If FullFileName.ToUpper.EndsWith(".FED") Then
                If My.Computer.FileSystem.FileExists(FullFileName) Then
                    Dim federtext As String = My.Computer.FileSystem.ReadAllText(FullFileName).ToUpper
                    If federtext.Contains("GRAFIKFEDERN") OrElse federtext.Contains("TEXTFEDERN") Then
                        OK = True
                    End If
                End If
            End If
            Return OK
        End Function


#Region "SubItemType FED"

        ''' <summary>
        ''' One pen. Key is the pen number, pColor is the color number resolved through the color
        ''' table, and pColorName is an optional label taken from range lines.
        ''' </summary>
        Public Class Item
            Inherits EnvSettingsFileItem_SubItem
            ''' <summary>
            ''' Starts at -1, so an item whose line was never parsed fails the pColor &gt; 0 check.
            ''' </summary>
            Private pColor As Integer = -1
            Private pColorName As String = ""

            ''' <summary>
            ''' Builds a pen from a single-pen line for VALIS4.2.1: exactly two tab fields, pen
            ''' number above zero and color number in the second field. Key is set even when the
            ''' color is zero or below; only IsValid then turns False, so the loader skips the item.
            ''' Example: "7&lt;tab&gt;3" gives Key 7, FarbNummer 3.
            ''' </summary>
            Friend Sub New(ByRef TextLines As String(), StartIndex As Integer, ValisVersion As String, CallingTypeStr As String)
                MyBase.New(ValisVersion, CallingTypeStr)
                Dim ver As String = ValisVersion.ToUpper
                Select Case ver
                    Case "VALIS4.2.1"
                        Dim tline As String = TextLines(StartIndex)
                        If tline.StartsWith("#") = False Then
                            Dim ar As String() = tline.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                            If ar.GetUpperBound(0) = 1 Then
                                If Val(ar(0)) > 0 Then
                                    Key = CInt(Val(ar(0)))
                                    pColor = CInt(Val(ar(1).Trim.Replace(ChrW(&H22), "").Replace(",", ".")))
                                    DataStringLines.Add(tline)
                                    pIsValid = (pColor > 0)
                                End If
                            End If
                        End If
                    Case Else
                        TORTERIOTools.TORTERIOMessaging.MessageAdd2("Valis-Version not supported: '" & ValisVersion & "' / Filetype: '" & CallingTypeStr & "'", Nothing, TORTERIOMessaging.MsgTypes.MsgError, False, Nothing)
                End Select
            End Sub

            Friend Sub New(FederID As Integer, ByRef TextLine As String, ValisVersion As String, CallingTypeStr As String)
                MyBase.New(ValisVersion, CallingTypeStr)
                Dim ver As String = ValisVersion.ToUpper
                Select Case ver
                    Case "VALIS4.2.1"
                        Dim tline As String = TextLine
                        If tline.StartsWith("#") = False Then
                            Dim ar As String() = tline.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                            If ar.GetUpperBound(0) >= 2 Then
                                If Val(ar(0)) > 0 Then
                                    Key = CInt(FederID)
                                    pColor = CInt(Val(ar(2).Trim.Replace(ChrW(&H22), "").Replace(",", ".")))
                                    If ar.GetUpperBound(0) >= 3 Then pColorName = ar(3).Replace("/*", "").Trim
                                    DataStringLines.Add(tline)
                                    pIsValid = (pColor > 0)
                                End If
                            End If
                        End If
                    Case Else
                        TORTERIOTools.TORTERIOMessaging.MessageAdd2("Valis-Version not supported: '" & ValisVersion & "' / Filetype: '" & CallingTypeStr & "'", Nothing, TORTERIOMessaging.MsgTypes.MsgError, False, Nothing)
                End Select
            End Sub


            <Category("EnvSettingItem")> Public ReadOnly Property Code As Integer
                Get
                    Return KeyAsInt
                End Get
            End Property

            <Category("EnvSettingItem")> Public ReadOnly Property FarbNummer As Integer
                Get
                    Return pColor
                End Get
            End Property

            <Category("EnvSettingItem")> Public ReadOnly Property ColorName As String
                Get
                    Return pColorName
                End Get
            End Property

            ''' <summary>
            ''' Returns ByLayer (color index 256) unless getFARBE finds a color table item for
            ''' pColor. If an item is found, its RGB conversion is used, including the
            ''' white-to-black mapping; if not, a miss is logged.
            ''' </summary>
            Public Function getAsCadColor() As Autodesk.AutoCAD.Colors.Color
                Dim res As Autodesk.AutoCAD.Colors.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.ByLayer, 256)
                Dim farbitem As EnvSettingsFileItem_FARBENTAB.Item = getFARBE(pColor)
                If farbitem IsNot Nothing Then
                    res = farbitem.getAsCadColor
                Else
                    TORTERIOTools.TORTERIOMessaging.MessageAdd2("Color not found in FEDERN '" & CStr(pColor) & "'", Nothing, TORTERIOMessaging.MsgTypes.MsgError, False, Nothing)
                End If

                Return res
            End Function

        End Class

#End Region

    End Class

#End Region

#Region "ATTRIBUTBESCHRIFTUNGSTABELLE"

    Partial Public Class EnvSettingsFileItem_ATTRIBUTBESCHRIFTUNGSTAB
        Inherits EnvSettingFileItem

#Region "SubItem Type Attributbeschriftung"

        Partial Public Class Item
            Inherits EnvSettingsFileItem_SubItem

            ''' <summary>
            ''' Both come from the second line of the block, the object type and its number.
            ''' </summary>
            Private pObjectType As String = ""
            Private pNumber As Integer = 0

            ''' <summary>
            ''' Parses one attribute label block starting at StartIndex and records in pLinesRead
            ''' how many lines it consumed. Versions VALIS4.2.1, VALIS4.4.1 and VALIS5.1.1 share the
            ''' first two lines: a key line that does not start with a tab and has one field, then a
            ''' tab-indented type line with exactly two fields. Any exception, such as reading past
            ''' the last line, is reported here and not passed on.
            ''' </summary>
            Friend Sub New(ByRef TextLines As String(), StartIndex As Integer, ValisVersion As String, CallingTypeStr As String)
                MyBase.New(ValisVersion, CallingTypeStr)
                Dim lineOffset As Integer = 0
                Try
                    Dim ver As String = ValisVersion.ToUpper
                    Select Case ver
                        Case "VALIS4.2.1", "VALIS4.4.1", "VALIS5.1.1"
                            ' Validity starts True and is cleared by each failed check below. A
                            ' first line that is blank, a comment or tab-indented skips all
                            ' parsing, leaving pLinesRead at 0, and only the key check at the end
                            ' decides validity.
                            pIsValid = True
                            Dim tline As String = TextLines(StartIndex)
                            If String.IsNullOrWhiteSpace(tline) = False AndAlso tline.StartsWith("#") = False AndAlso tline.StartsWith(vbTab) = False Then
                                Dim goOn As Boolean = True
                                'Key line
                                If goOn Then
                                    Dim ar As String() = tline.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                                    If ar.GetUpperBound(0) = 0 Then
                                        Key = ar(0).Trim
                                        DataStringLines.Add(tline)
                                    Else
                                        goOn = False
                                        pIsValid = False
                                    End If
                                    ' The key line counts as read even when it is rejected, so a
                                    ' bad key line gives pLinesRead 1.
                                    lineOffset += 1
                                End If
                                'Object type line
                                If goOn Then
                                    Dim typeLine As String = TextLines(StartIndex + lineOffset)
                                    If String.IsNullOrWhiteSpace(typeLine) = False AndAlso typeLine.StartsWith("#") = False AndAlso typeLine.StartsWith(vbTab) = True Then
                                        Dim typeAr As String() = typeLine.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                                        If typeAr.GetUpperBound(0) = 1 Then
                                            pObjectType = typeAr(0).Trim
                                            pNumber = CInt(Val(typeAr(1)))
                                            DataStringLines.Add(typeLine)
                                        Else
                                            goOn = False
                                            pIsValid = False
                                        End If
                                    Else
                                        goOn = False
                                        pIsValid = False
                                    End If
                                    ' The type line is counted whether or not it was accepted.
                                    lineOffset += 1
                                End If
                                'Attribute lines
                                If goOn Then
                                    ' Attribute lines are read until one fails: VALIS4.2.1 and
                                    ' VALIS4.4.1 need exactly two fields, VALIS5.1.1 needs at
                                    ' least three. In every version, a tab-indented line with the
                                    ' wrong field count ends the block and is counted as consumed.
                                    If ValisVersion.ToUpper = "VALIS4.2.1" Then
                                        Do While goOn
                                            Dim attLine As String = TextLines(StartIndex + lineOffset)
                                            If String.IsNullOrWhiteSpace(attLine) = False AndAlso attLine.StartsWith("#") = False AndAlso attLine.StartsWith(vbTab) = True Then
                                                Dim attAr As String() = attLine.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                                                If attAr.GetUpperBound(0) = 1 Then
                                                    DataStringLines.Add(attLine)
                                                Else
                                                    goOn = False
                                                End If
                                            Else
                                                goOn = False
                                                ' Only this branch takes back the count for a line
                                                ' that is not a tab-indented attribute line, so the
                                                ' following key line is left unconsumed. Example:
                                                ' key, type, two attributes, then the next key give
                                                ' offsets 1, 2, 3, 4, then 3 and back to 4, so
                                                ' pLinesRead is 4, exactly the block.
                                                lineOffset -= 1
                                            End If
                                            lineOffset += 1
                                            ' Leaves the loop when the next index would be past
                                            ' the last line, so the final block of a file ends
                                            ' without an index error.
                                            If StartIndex + lineOffset >= TextLines.Count Then Exit Do
                                        Loop
                                    ElseIf ValisVersion.ToUpper = "VALIS4.4.1" Then
                                        Do While goOn
                                            Dim attLine As String = TextLines(StartIndex + lineOffset)
                                            If String.IsNullOrWhiteSpace(attLine) = False AndAlso attLine.StartsWith("#") = False AndAlso attLine.StartsWith(vbTab) = True Then
                                                Dim attAr As String() = attLine.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                                                If attAr.GetUpperBound(0) = 1 Then
                                                    DataStringLines.Add(attLine)
                                                Else
                                                    goOn = False
                                                End If
                                            Else
                                                ' Here the line that ends the block is counted, so
                                                ' the same block read as VALIS4.4.1 gives pLinesRead
                                                ' 5.
                                                goOn = False
                                            End If
                                            lineOffset += 1
                                            If StartIndex + lineOffset >= TextLines.Count Then Exit Do
                                        Loop
                                    ElseIf ValisVersion.ToUpper = "VALIS5.1.1" Then
                                        Do While goOn
                                            Dim attLine As String = TextLines(StartIndex + lineOffset)
                                            If String.IsNullOrWhiteSpace(attLine) = False AndAlso attLine.StartsWith("#") = False AndAlso attLine.StartsWith(vbTab) = True Then
                                                Dim attAr As String() = attLine.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                                                If attAr.GetUpperBound(0) >= 2 Then
                                                    DataStringLines.Add(attLine)
                                                Else
                                                    goOn = False
                                                End If
                                            Else
                                                goOn = False
                                            End If
                                            lineOffset += 1
                                            If StartIndex + lineOffset >= TextLines.Count Then Exit Do
                                        Loop
                                    End If
                                End If
                            End If
                            ' Even when every line was accepted, the item stays valid only if a
                            ' non-blank key was read.
                            pIsValid = pIsValid AndAlso Not String.IsNullOrWhiteSpace(KeyAsStr)
                        Case Else
                            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Valis-Version not supported: '" & ValisVersion & "' / Filetype: '" & CallingTypeStr & "'", Nothing, TORTERIOMessaging.MsgTypes.MsgError, False, Nothing)
                    End Select
                Catch ex As Exception
                    TORTERIOTools.TORTERIOMessaging.MessageAdd2("Error importing  " & pParentTypeStr & " Line " & StartIndex.ToString, ex, TORTERIOMessaging.MsgTypes.MsgError, False, Nothing)
                End Try
                ' Set outside the Try, so a block that failed partway still reports how far it
                ' got; a key line that is the last line gives 1.
                pLinesRead = lineOffset
            End Sub

            ''' <summary>
            ''' Code is the key string itself, unlike the integer Code of color and pen items.
            ''' </summary>
            <Category("EnvSettingItem")> Public ReadOnly Property Code As String
                Get
                    Return KeyAsStr
                End Get
            End Property

        End Class

#End Region

        ''' <summary>
        ''' Turns a string property in a property grid into a closed drop-down whose choices come
        ''' from ValisEnvironmentContent.getAttributBeschriftungNames.
        ''' </summary>
        Public Class AttributBeschriftungNamesListConverter
            Inherits StringConverter

            Friend Shared pTypes As Collection = Nothing

            Public Sub New()
            End Sub

            ''' <summary>
            ''' Exclusive means the grid accepts only listed names, not free text.
            ''' </summary>
            Public Overrides Function GetStandardValuesExclusive(context As ITypeDescriptorContext) As Boolean
                Return True
            End Function

            Public Overrides Function GetStandardValuesSupported(context As ITypeDescriptorContext) As Boolean
                Return True
            End Function

            Public Overrides Function GetStandardValues(context As ITypeDescriptorContext) As Global.System.ComponentModel.TypeConverter.StandardValuesCollection
                ' The list is fetched anew on every call, so the drop-down reflects the attribute
                ' label names available at the moment it opens.
                Return New StandardValuesCollection(getValueCollection())
            End Function

            Private Function getValueCollection() As List(Of String)
                Return ValisEnvironmentContent.getAttributBeschriftungNames()
            End Function
        End Class

    End Class

#End Region

End Class
