Imports TORTERIO.HMap.HMapValisDbConnector
Imports Autodesk.AutoCAD.ApplicationServices

Namespace HMapValis
Partial Public Class VDocument

#Region "Accesoire Felder"

    ''' <summary>
    ''' WithEvents lets handlers in this partial class subscribe to this document's events.
    ''' </summary>
    Private WithEvents pAcadDoc As Document = Nothing
    Private pKey As String = ""
    Private pIsValid As Boolean = False
    Private pValisDbID As Integer = -1
    Private pAcadDocEED_isInitialized As Boolean = False
    ''' <summary>
    ''' Hält nach Aufruf von getGisPointBlock_AttDefIDs die Id des der zugehörigen BlockTableRecord {GisPoint} in der aktuellen Zeichnung
    ''' </summary>
    ''' <remarks></remarks>
    Private pGisPointBlock_AttDefIDs As Dictionary(Of String, Autodesk.AutoCAD.DatabaseServices.ObjectId) = Nothing
    Private Const saveTableNameAndRowID As Boolean = True
    ''' <summary>
    ''' Enthält die registrierten Namen der bereits gesetzten EEDs
    ''' </summary>
    ''' <remarks></remarks>
    Private pEEDAppNamesRegistered As New System.Collections.Generic.SortedList(Of String, String)
    ''' <summary>
    ''' Enthälte die Tabelle (DataTable) der bereits abgerufenen Tabellen
    ''' </summary>
    ''' <remarks></remarks>
    Private pCachedTables As New System.Collections.Generic.Dictionary(Of String, System.Data.DataTable)
    ''' <summary>
    ''' These caches belong to this drawing instance and are keyed by string; entries are never
    ''' removed by the code here.
    ''' </summary>
    Private pCachedWindowCoords As New System.Collections.Generic.Dictionary(Of String, System.Collections.Generic.List(Of VGeom.VGeomPoint))
    Private pCachedSqlWhere As New System.Collections.Generic.Dictionary(Of String, String)
    ''' <summary>
    ''' Lock for the three caches above while getDbContent runs in parallel; an object of its own,
    ''' since clearCachedTables replaces the dictionaries.
    ''' </summary>
    Private ReadOnly pCachedTablesLock As New Object
    Private Const DbFieldDelimiter As String = ","

    ''' <summary>
    ''' Liefert die Structur der DB2-Tabellen, die im Cache abgelegt sind
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared cachedTableStructList As New System.Collections.Generic.Dictionary(Of String, System.Data.DataTable)

#End Region

#Region "Konstruktor"

    ''' <summary>
    ''' Construction fails with an exception when the document or its Database is Nothing; no
    ''' half-initialised instance is ever returned.
    ''' </summary>
    Public Sub New(ByRef AcadDoc As Document)
        MyBase.New()
        If Not IsNothing(AcadDoc) AndAlso Not IsNothing(AcadDoc.Database) Then
            pAcadDoc = AcadDoc

            pKey = Me.getKeyFromAcadDoc(AcadDoc)

            ' An empty key is rejected by throwing, so every constructed instance has a non-empty
            ' Key and isValid is True.
            If Me.Key <> "" Then
                pIsValid = True
            Else
                ' This assignment is never observable from outside, because the constructor throws
                ' right after it.
                pIsValid = False
                Throw New Exception("DWG/Datenbank returniert ungültigen Key.")
            End If
        Else
            Throw New Exception("Keine DWG/Datenbank aktiviert/aktivierbar.")
        End If
    End Sub


#End Region

#Region "Properties"

    Public ReadOnly Property isValid() As Boolean
        Get
            Return pIsValid
        End Get
    End Property

    Public ReadOnly Property Key() As String
        Get
            Return pKey
        End Get
    End Property


#End Region

End Class


#Region "Parts"

#End Region

End Namespace
