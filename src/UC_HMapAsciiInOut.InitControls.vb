' Sets up the ASCII import/export control when it loads and keeps its choices in My.Settings. Load
' makes sure a format configuration file exists in the parent of the assembly's folder, copying
' the base file there if needed. It points pFormatConfFile at that file, or empties it, before
' InitializeFormatCombo reads it. It then fills the layer-field, layer-source and code-list
' controls and restores the saved choices. The checked and selection handlers write each change
' back to the settings, so the next load shows the same state.
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices

Imports System
Imports System.Runtime.InteropServices

Imports System.Data.OleDb

Imports Oracle.DataAccess
Imports Oracle.DataAccess.Types
Imports Oracle.DataAccess.Client

Imports TORTERIO.TORTERIOTools

Partial Public Class UC_HMapAsciiInOut
    Inherits System.Windows.Forms.UserControl

    Private Sub UC_HMapAsciiInOut_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim ConfigFile As String = getConfigFileName()

        ' A failed copy is swallowed on purpose. The existence check further down decides whether
        ' the format combo is filled.
        If Not My.Computer.FileSystem.FileExists(ConfigFile) Then
            Dim Datei As String = getConfigFileNameBASE()
            If My.Computer.FileSystem.FileExists(Datei) Then
                Try
                    My.Computer.FileSystem.CopyFile(Datei, ConfigFile)
                Catch ex As System.Exception

                End Try
                'Datei kopieren
            Else

                pFormatConfFile = ""
                TORTERIOMessaging.MessageAdd2("Konfigurationsdatei (....BASE.dat) für Ascii-Import/Export nicht vorhanden", Nothing, TORTERIOMessaging.MsgTypes.Failure, True, Nothing)
            End If

        End If
        ' Checked again because the copy above may have created the file.
        If My.Computer.FileSystem.FileExists(ConfigFile) Then
            pFormatConfFile = ConfigFile
            InitializeFormatCombo()
        Else
            pFormatConfFile = ""
            TORTERIOMessaging.MessageAdd2("Konfigurationsdatei für Ascii-Import/Export nicht vorhanden", Nothing, TORTERIOMessaging.MsgTypes.Failure, True, Nothing)
        End If


        ' If the saved field name is not among AsciiPnt.KnownCodes, nothing is selected.
        COMB_AsciiImport_LayerFieldName.Items.Clear()
        COMB_AsciiImport_LayerFieldName.Items.AddRange(AsciiPnt.KnownCodes)
        For i As Integer = 0 To COMB_AsciiImport_LayerFieldName.Items.Count - 1
            If COMB_AsciiImport_LayerFieldName.Items(i).ToString = My.Settings.HMapAsciiInOut_LayerFieldName Then
                COMB_AsciiImport_LayerFieldName.SelectedIndex = i
                Exit For
            End If
        Next


        ' There is no Exit For, so the last matching item wins. The comparison is case-sensitive,
        ' unlike the format and code-list matches.
        For i As Integer = 0 To COMB_LayerSourceToUseForImport.Items.Count - 1
            If COMB_LayerSourceToUseForImport.Items(i).ToString = My.Settings.AppForm_AsciiInOut_LayerSourceToUseForImport Then
                COMB_LayerSourceToUseForImport.SelectedIndex = i
            End If
        Next

        ' Relies on the combo already holding items from the designer. Selecting index 0 also
        ' writes that item's text back to the setting through the handler.
        If COMB_LayerSourceToUseForImport.SelectedIndex < 0 Then
            COMB_LayerSourceToUseForImport.SelectedIndex = 0
        End If

        ' Must run before the checkbox is restored: with no code lists it disables the checkbox,
        ' and without a list the checkbox stays unchecked whatever the saved choice.
        InitializeCodelistControls()
        CHK_AsciiImport_UseBlockNameFromList.Checked = My.Settings.AppForm_AsciiInOut_CodeListUse AndAlso COMB_AsciiImport_UseBlockNameFromList.Items.Count > 0

    End Sub
    Public Sub setOwnCombos(ByRef PalSet As Autodesk.AutoCAD.Windows.PaletteSet)
    End Sub
    ''' <summary>
    ''' Each non-empty line not starting with # or ' adds its first "|"-separated field as a format
    ''' name. For example, "Name|rest" adds "Name". A case-insensitive match with the saved format
    ''' selects it, and for duplicates the last one wins. Otherwise the first entry is chosen. An
    ''' exception leaves the combo with whatever was added before it.
    ''' </summary>
    Private Sub InitializeFormatCombo()

        If My.Computer.FileSystem.FileExists(pFormatConfFile) Then
            Me.COMB_AsciiInOut_FileFormat.Items.Clear()
            Try
                Dim all As String = My.Computer.FileSystem.ReadAllText(pFormatConfFile)
                ' Lines are split only on CR+LF. A file with LF-only line endings is read as one
                ' long line, which yields a single entry.
                Dim alle() As String = Split(all, vbCrLf)
                Dim part As String
                Dim idx As Integer = -1
                For i As Integer = 0 To alle.GetUpperBound(0)
                    If alle(i).Length > 0 Then
                        If Not alle(i).StartsWith("#") AndAlso _
                          Not alle(i).StartsWith("'") Then
                            part = TORTERIOString.TORTERIO_StringPart(alle(i), 0, "|")
                            idx = Me.COMB_AsciiInOut_FileFormat.Items.Add(part)
                            If part.ToUpper = My.Settings.AppForm_AsciiFormatName.ToUpper Then
                                Me.COMB_AsciiInOut_FileFormat.SelectedIndex = idx
                            End If

                        End If
                    End If
                Next

                If Me.COMB_AsciiInOut_FileFormat.Items.Count > 0 AndAlso _
                   Me.COMB_AsciiInOut_FileFormat.SelectedIndex < 0 Then
                    Me.COMB_AsciiInOut_FileFormat.SelectedIndex = 0
                End If
            Catch ex As System.Exception

            End Try


        End If


    End Sub

    ''' <summary>
    ''' Strips the file name at the last \ or /. For example, C:\A\bin\x.dll gives
    ''' "C:\A\bin/../AsciiFormats.dat", which is the file in C:\A.
    ''' </summary>
    Private Function getConfigFileName() As String
        Dim sdir As String = System.Reflection.Assembly.GetExecutingAssembly.Location
        sdir = sdir.Substring(0, sdir.LastIndexOfAny({"\"c, "/"c}))
        Return sdir & "/../AsciiFormats.dat"
    End Function
    ''' <summary>
    ''' Same folder rule as getConfigFileName. This is the template copied when the working file is
    ''' missing.
    ''' </summary>
    Private Function getConfigFileNameBASE() As String
        Dim sdir As String = System.Reflection.Assembly.GetExecutingAssembly.Location
        sdir = sdir.Substring(0, sdir.LastIndexOfAny({"\"c, "/"c}))
        Return sdir & "/../AsciiFormats_base.dat"
    End Function

    ''' <summary>
    ''' Lists the top-level .txt and .csv files in the code-list folder under TORTERIOAcadAppsPath
    ''' and adds their bare file names. The panel and checkbox are enabled only when at least one
    ''' file exists.
    ''' </summary>
    Private Sub InitializeCodelistControls()
        Dim files As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
        Dim DirName As String = My.Computer.FileSystem.CombinePath(My.Settings.TORTERIOAcadAppsPath, CodeListSubDir)
        If My.Computer.FileSystem.DirectoryExists(DirName) Then
            files = My.Computer.FileSystem.GetFiles(DirName, FileIO.SearchOption.SearchTopLevelOnly, New String() {"*.txt", "*.csv"})
            If files IsNot Nothing AndAlso files.Count > 0 Then
                For Each cFile As String In files
                    Dim FileName As String = My.Computer.FileSystem.GetFileInfo(cFile).Name
                    Me.COMB_AsciiImport_UseBlockNameFromList.Items.Add(FileName)

                    If FileName.ToUpper = My.Settings.AppForm_AsciiInOut_CodeListFilename.ToUpper Then
                        ' Changing SelectedIndex raises the combo's SelectedIndexChanged handler,
                        ' which stores the same name back in the settings.
                        Me.COMB_AsciiImport_UseBlockNameFromList.SelectedIndex = Me.COMB_AsciiImport_UseBlockNameFromList.Items.Count - 1
                    End If

                Next
            End If
        End If
        If Me.COMB_AsciiImport_UseBlockNameFromList.Items.Count > 0 Then
            If Me.COMB_AsciiImport_UseBlockNameFromList.SelectedIndex < 0 Then
                ' Falling back to the first file also saves that file's name as the setting
                ' through the handler.
                Me.COMB_AsciiImport_UseBlockNameFromList.SelectedIndex = 0
            End If
            Me.PAN_AsciiImport_UseBlockNameFromList.Enabled = True
            Me.CHK_AsciiImport_UseBlockNameFromList.Enabled = True
        Else
            Me.PAN_AsciiImport_UseBlockNameFromList.Enabled = False
            Me.CHK_AsciiImport_UseBlockNameFromList.Enabled = False
            ' If the box was checked, this raises CheckedChanged, which stores False as the saved
            ' code-list choice.
            Me.CHK_AsciiImport_UseBlockNameFromList.Checked = False
        End If
    End Sub

    Private Sub CHK_AsciiImport_UseBlockNameFromList_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_AsciiImport_UseBlockNameFromList.CheckedChanged
        ' Runs during Load as well, when the checkbox is restored.
        My.Settings.AppForm_AsciiInOut_CodeListUse = Me.CHK_AsciiImport_UseBlockNameFromList.Checked
    End Sub

    Private Sub COMB_AsciiImport_UseBlockNameFromList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles COMB_AsciiImport_UseBlockNameFromList.SelectedIndexChanged
        ' Stores the displayed file name, which the code-list lookup in InitializeCodelistControls
        ' compares case-insensitively.
        My.Settings.AppForm_AsciiInOut_CodeListFilename = Me.COMB_AsciiImport_UseBlockNameFromList.Text
    End Sub
    Private Sub COMB_AsciiImport_LayerFieldName_SelectedIndexChanged(sender As Object, e As EventArgs) Handles COMB_AsciiImport_LayerFieldName.SelectedIndexChanged
        My.Settings.HMapAsciiInOut_LayerFieldName = Me.COMB_AsciiImport_LayerFieldName.Text
    End Sub
    Private Sub COMB_LayerToUseForImport_SelectedIndexChanged(sender As Object, e As EventArgs) Handles COMB_LayerSourceToUseForImport.SelectedIndexChanged
        ' The handler name differs from its control, COMB_LayerSourceToUseForImport. The Handles
        ' clause is what wires them.
        My.Settings.AppForm_AsciiInOut_LayerSourceToUseForImport = Me.COMB_LayerSourceToUseForImport.Text

    End Sub

    ''' <summary>
    ''' Releases the control through the base Dispose.
    ''' </summary>
    Public Sub myFinalize()
        MyBase.Dispose()
    End Sub
End Class
