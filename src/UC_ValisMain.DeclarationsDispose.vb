' Partial user control class that builds its controls in the constructor and releases its
' component container on disposal, always passing disposal on to the base control. It also
' declares shared and per-instance state fields, including a fixed list of six menu labels.
Imports System.Data.OracleClient
Imports HMapDGM
Imports TORTERIOGisConn.TORTERIOGisConn
Imports HMapVerkDB2
Imports System.ComponentModel
Imports Autodesk.AutoCAD.Interop
Imports System.Runtime.InteropServices
Imports TORTERIODkmTools.Utilities

Partial Public Class UC_ValisMain
    Inherits System.Windows.Forms.UserControl

    Public Sub New()
        InitializeComponent()
    End Sub

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' The container is released only on the explicit dispose path, not when the finalizer
            ' calls with disposing false.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Kept in Finally so the base control is disposed even if releasing the components
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer

#Region " Properties "

    Dim pVID As Integer = -1
    Dim pProjName As String = ""

    Friend fTemplateIsLoading As Boolean = False


    Dim tScalePrev As String = ""

#End Region

#Region " Shared Singleton Instance - access from other parts "

    '''<summary>
    ''' Gibt die Singleton Instanz des betreffenden Steuerelements zurück
    ''' </summary>
    Private Shared pSharedInstance As UC_ValisMain = Nothing


#End Region

#Region " Menu Methods "

    ''' <summary>
    ''' Shared by every instance: five entries start with "Qry:" and the last is "PlotView".
    ''' </summary>
    Private Shared pQryFunctions() As String = {"Qry:DB gesamt (mit Filter)", "Qry:Fenster (ohne Filter)", "Qry:Fenster (mit Filter)", "Qry:Punkt/Abstand (ohne Filter)", "Qry:Punkt/Abstand (mit Filter)", "PlotView"}


#End Region

#Region " Form EventProcedures "

    ''' <summary>
    ''' Shared, so one flag covers all instances, and it starts as True until code elsewhere resets
    ''' it.
    ''' </summary>
    Friend Shared pIsInitializing As Boolean = True


#End Region


End Class


#Region " SharedTypes "


#End Region

#Region " Pub-UserControl-Manager "

#End Region
