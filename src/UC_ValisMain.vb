' Declares the designer-side half of a Windows Forms user control that combines table filtering,
' record scrolling, CAD object selection and an Oracle connection panel. It also holds shared
' state for the logic half of the class: cached table-name lists, a table of object types and
' their fields, and fixed options. The WithEvents fields let event handlers elsewhere in the
' partial class attach to these controls through Handles clauses.
Imports TORTERIO.Classes
Imports TORTERIO.Forms
Imports Autodesk.AutoCAD.Interop
Imports System.ComponentModel
Imports TORTERIO.Interfaces
Imports TORTERIO.Interfaces.Wrappers
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.Interop.Common
Imports TORTERIO.Enums
Imports TORTERIO.Classes.ReBaseCollections
Imports TORTERIO.Structures
Imports TORTERIO.Tools
Imports Oracle.DataAccess.Client
Imports System.Collections.Generic


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class UC_ValisMain
    Inherits System.Windows.Forms.UserControl

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Each control declared WithEvents is rebound to its handlers whenever the field is
    ''' reassigned, so designer initialisation must assign these before any event can fire.
    ''' </summary>
    Friend WithEvents Panel18 As System.Windows.Forms.Panel
    Friend WithEvents COMB_02_QryFilterTablename As System.Windows.Forms.ComboBox
    Friend WithEvents Panel19 As System.Windows.Forms.Panel
    Friend WithEvents COMB_ValisMassStab As System.Windows.Forms.ComboBox
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents Panel_RandUnten As System.Windows.Forms.Panel
    Friend WithEvents Panel20 As System.Windows.Forms.Panel
    Friend WithEvents CMD_02_SelectObjects As System.Windows.Forms.Button
    Friend WithEvents SCROLL_02_RecordUpDown As System.Windows.Forms.HScrollBar
    Friend WithEvents Panel21 As System.Windows.Forms.Panel
    Friend WithEvents Panel22 As System.Windows.Forms.Panel
    Friend WithEvents CMD_03_ShowSqlForm As System.Windows.Forms.Button
    Friend WithEvents CMD_03_SelectItemInCAD As System.Windows.Forms.Button
    Friend WithEvents CMD_DisplayBackgroundBW As System.Windows.Forms.ToolStripButton

    ''' <summary>
    ''' Connection inputs for host, port, SID, user name and password, shown inside this details
    ''' panel.
    ''' </summary>
    Friend WithEvents PAN_03_DbConnectionDetails As System.Windows.Forms.Panel
    Friend WithEvents CHK_SidAsService As System.Windows.Forms.CheckBox
    Friend WithEvents CHK_03_PanVisible_DbConnectionDetails As System.Windows.Forms.CheckBox
    Friend WithEvents CMD_04_ConnectionCheck As System.Windows.Forms.Button
    Friend WithEvents TXT_IPSID As System.Windows.Forms.TextBox
    Friend WithEvents TXT_IPPort As System.Windows.Forms.TextBox
    Friend WithEvents TXT_UserPwd As System.Windows.Forms.TextBox
    Friend WithEvents TXT_UserName As System.Windows.Forms.TextBox
    Friend WithEvents TXT_IP As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents L_03_DbConnectionDetails As System.Windows.Forms.Label


#Region "declarations"

    ''' <summary>
    ''' These lists are Nothing until assigned, so code reading them must run after they are filled.
    ''' </summary>
    Private pTableNames_Gis As List(Of String)
    Private pTableNames_Objects As List(Of String)
    Private pTBObjectTypeAndFields As System.Data.DataTable

    ''' <summary>
    ''' A compile-time constant, so any branch testing it is fixed at build time.
    ''' </summary>
    Private Const createEEDfromRowData As Boolean = True

    ''' <summary>
    ''' Both colours are stored as 24-bit hex values in an Integer.
    ''' </summary>
    Private Const AcadBackgroundLight As Integer = &HFDFEFB
    Private Const AcadBackgroundDark As Integer = &H18191C

#End Region
End Class
