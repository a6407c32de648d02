' Declares the designer-managed part of a Windows Forms user control: the child controls it holds,
' a few private fields for format-file and filtered-import state, its constructor and its
' disposal. Every control field is declared WithEvents, so handlers in the class can attach
' through Handles clauses. The fields have no initializers and start as Nothing, which is why the
' constructor calls InitializeComponent before anything else. Option Strict Off allows late
' binding and implicit narrowing conversions in this file, while Option Explicit On still requires
' every variable to be declared.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Collections.Generic
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports TORTERIOStringLib
Imports TORTERIODkmTools
Imports TORTERIO.HMap.Settings
Imports HMapDGM
Imports TORTERIOAcadConn

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class UC_HMapAsciiInOut
    Inherits System.Windows.Forms.UserControl

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Friend exposes each control to any code in the same assembly, not only to this class. With
    ''' WithEvents, assigning a new instance to a field moves its Handles-bound handlers to that new
    ''' instance.
    ''' </summary>
    Friend WithEvents PAN_DistTop As System.Windows.Forms.Panel
    Friend WithEvents PAN_Main As System.Windows.Forms.Panel
    Friend WithEvents TXT_AsciiFile_Name As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents PAN_AsciiInOut_File As System.Windows.Forms.Panel
    Friend WithEvents L_AsciiInOut_File As System.Windows.Forms.Label
    Friend WithEvents TTMain As System.Windows.Forms.ToolTip
    Friend WithEvents CMD_AsciiFile_Select As System.Windows.Forms.Button
    ''' <summary>
    ''' The dialog appears only when code calls ShowDialog on it, and the chosen path is then
    ''' available from its FileName property.
    ''' </summary>
    Friend WithEvents FDLG_AsciiFile_Select As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents COMB_AsciiInOut_FileFormat As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents PAN_AsciiInOut_Format As System.Windows.Forms.Panel
    Friend WithEvents PAN_Dist01 As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    ''' <summary>
    ''' From here the text boxes come in From/To pairs, one pair per field. Text always returns a
    ''' string, empty rather than Nothing for a blank box, so any numeric value read from them must
    ''' be parsed first.
    ''' </summary>
    Friend WithEvents TXT_PNrTo As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TXT_PNrFrom As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Separate boxes per axis let X, Y and Z each carry their own decimal separator setting.
    ''' </summary>
    Friend WithEvents TXT_AsciiInOut_DecSepZ As System.Windows.Forms.TextBox
    Friend WithEvents TXT_AsciiInOut_DecSepY As System.Windows.Forms.TextBox
    Friend WithEvents TXT_AsciiInOut_DecSepX As System.Windows.Forms.TextBox
    Friend WithEvents TXT_LCodeTo As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents TXT_LCodeFrom As System.Windows.Forms.TextBox
    Friend WithEvents TXT_IndTo As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents TXT_IndFrom As System.Windows.Forms.TextBox
    Friend WithEvents TXT_VHWTo As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents TXT_VHWFrom As System.Windows.Forms.TextBox
    Friend WithEvents TXT_KGNrTo As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents TXT_KGNrFrom As System.Windows.Forms.TextBox
    Friend WithEvents TXT_CodeTo As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents TXT_CodeFrom As System.Windows.Forms.TextBox
    Friend WithEvents TXT_DescTo As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents TXT_DescFrom As System.Windows.Forms.TextBox
    Friend WithEvents TXT_ZTo As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents TXT_ZFrom As System.Windows.Forms.TextBox
    Friend WithEvents TXT_YTo As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents TXT_YFrom As System.Windows.Forms.TextBox
    Friend WithEvents TXT_XTo As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents TXT_XFrom As System.Windows.Forms.TextBox
    Friend WithEvents CMD_AsciiInOut_FormatSave As System.Windows.Forms.Button
    Friend WithEvents TXT_AsciiInOut_FormatName As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents CMD_AsciiFile_Import As System.Windows.Forms.Button
    Friend WithEvents TXT_AsciiInOut_DecPlacesHeight As System.Windows.Forms.TextBox
    Friend WithEvents TXT_AsciiInOut_DecPlacesCoordiantes As System.Windows.Forms.TextBox
    Friend WithEvents Label18 As Windows.Forms.Label
    Friend WithEvents Label17 As Windows.Forms.Label
    Friend WithEvents CMD_AsciiFile_Export As System.Windows.Forms.Button
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents TXT_AsciiImport_DefaultSymbolName As System.Windows.Forms.TextBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents TXT_AsciiImport_DefaultLayerName As System.Windows.Forms.TextBox
    Friend WithEvents CHK_AsciiImport_ToCombinedLayer As System.Windows.Forms.CheckBox
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents COMB_AsciiImport_LayerFieldName As System.Windows.Forms.ComboBox
    Friend WithEvents CHK_AsciiOut_ExcludeNoPNR As System.Windows.Forms.CheckBox
    Friend WithEvents CHK_AsciiIn_ExcludeNoPNR As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' The per-axis multipliers are also plain strings, so a blank or non-numeric entry has to be
    ''' handled before it is used in arithmetic.
    ''' </summary>
    Friend WithEvents TXT_AsciiInOut_MultiplikatorZ As System.Windows.Forms.TextBox
    Friend WithEvents TXT_AsciiInOut_MultiplikatorY As System.Windows.Forms.TextBox
    Friend WithEvents TXT_AsciiInOut_MultiplikatorX As System.Windows.Forms.TextBox
    Friend WithEvents TXT_AsciiInOut_RemovableLeadingChars As System.Windows.Forms.TextBox
    Friend WithEvents PAN_AsciiImport_UseBlockNameFromList As System.Windows.Forms.Panel
    Friend WithEvents COMB_AsciiImport_UseBlockNameFromList As System.Windows.Forms.ComboBox
    Friend WithEvents CHK_AsciiImport_UseBlockNameFromList As System.Windows.Forms.CheckBox
    Friend WithEvents CMD_Filter As Windows.Forms.Button
    Friend WithEvents CHK_AsciiOut_WriteZ0as0 As Windows.Forms.CheckBox
    Friend WithEvents Label20 As Windows.Forms.Label
    Friend WithEvents TXT_AsciiPntLayerNameFrom As Windows.Forms.TextBox
    Friend WithEvents TXT_AsciiPntLayerNameTo As Windows.Forms.TextBox
    Friend WithEvents Panel3 As Windows.Forms.Panel
    Friend WithEvents COMB_LayerSourceToUseForImport As Windows.Forms.ComboBox
    Friend WithEvents CMD_AcadPnts_to_HMapSymb As Windows.Forms.Button
    Friend WithEvents TXT_AsciiPntImport_CsvSeparator As Windows.Forms.TextBox
    Friend WithEvents CHK_AsciiPntImport_IsCSV As Windows.Forms.CheckBox
    Friend WithEvents TXT_AsciiPntDatumTo As Windows.Forms.TextBox
    Friend WithEvents Label21 As Windows.Forms.Label
    Friend WithEvents TXT_AsciiPntDatumFrom As Windows.Forms.TextBox

    ''' <summary>
    ''' Starts as an empty string, so code that reads it before it is set gets an empty path rather
    ''' than Nothing.
    ''' </summary>
    Private pFormatConfFile As String = ""      ' build dynamically and register by the HMapConfig manager, commit on Store
    ''' <summary>
    ''' As a Const this is fixed at compile time. It uses forward slashes, which .NET file APIs
    ''' accept as separators on Windows when the value is combined with a base directory.
    ''' </summary>
    Private Const CodeListSubDir As String = "HMapNET/HMapCodeLists" ' sub-dire of eData dir

    ''' <summary>
    ''' Initialized to an empty string rather than Nothing, so comparisons and concatenations on it
    ''' need no null check.
    ''' </summary>
    Private CodeImportType As String = ""

    ''' <summary>
    ''' Together with pFilteredFileContent, this starts in the unfiltered state: False here and an
    ''' empty string below.
    ''' </summary>
    Private pFilteredImport As Boolean = False  ' used to recognize if export was filtered(only subset) so select only new code for import; also decides about message 'complete import'
    Private pFilteredFileContent As String = "" ' only the filtered code section

    ''' <summary>
    ''' Because the control fields have no initializers, InitializeComponent must run first. Any
    ''' setup added to this constructor belongs after that call, or it will meet Nothing references.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' components may be Nothing, hence the check. When disposing is False, as on the finalizer
        ' path, managed objects such as this container must not be touched.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base call runs whether disposing is True or False, so the UserControl always gets to
        ' release its own resources. Calling it last lets the component container be disposed
        ' first.
        MyBase.Dispose(disposing)
    End Sub
End Class
