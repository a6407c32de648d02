Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Namespace HMapValis
''' <summary>
''' Spezielles Tool zum Arbeiten mit der DB. 
''' Hier spezielle KLassen die Sachverhalte abfackeln
''' Basisklasse fuer Row
''' 
''' </summary>
''' <remarks>
''' Bei DESTROY muss alles wieder in die DB
''' </remarks>
Public Class VDbDataRowWrapper : Inherits TORTERIO.TORTERIOTools.TORTERIOTypeDescriptor.TORTERIOTypeDesc


    'Merkt sich ob DB-RODATEN verändert wurden! => in DB wieder reinschreiben
    Protected pIsModified As Boolean = False

    '' für Punkt3D
    Public Shared pXYPlane As Plane


    ' ID-Wert in DB, der im Konstruktur dem Wert der DB zugewiesen wird
    ' Soll nur LESEND verarbeitet werden, kann nur durch schreiben auf Datenbank geändert werden
    protected pID As Int32 = -1

    Protected pRow As System.Data.DataRow
    ''' <summary>
    ''' Zugehöriges ObjectID if existing (because create is handled from CAD)
    ''' </summary>
    Protected pObjID As ObjectId

    ''' <summary>
    ''' ist nur leer, wenn SelectionObjekt beim Holen des VDbData null ist
    ''' </summary>
    ''' <param name="row"></param>
    ''' <param name="ObjID"></param>
    Public Sub New(row As System.Data.DataRow, ByRef ObjID As ObjectId, ByRef ParentClassType As Type)

        MyBase.New(ParentClassType)


        pRow = row
        pObjID = ObjID
    End Sub

    ''' <summary>
    ''' This constructor has no row, so pRow stays Nothing and ID stays -1.
    ''' </summary>
    Public Sub New(ByRef ParentClassType As Type)

        MyBase.New(ParentClassType)

    End Sub

    Public Sub updateProperty(ByVal PropName As String, ByVal NewVal As Object, ByVal OldVal As Object)

        'Wert hat sich geändert
        If NewVal.Equals(OldVal) = False Then


            ' IsSubclassOf is false for the class itself, so only derived wrapper types pass these
            ' checks.
            If Me.GetType.IsSubclassOf(GetType(VDbGisDataRowWrapper)) Then
                ' PropName must name a public property of the runtime type, and NewVal must fit
                ' its type. Otherwise GetProperty or SetValue throws.
                Me.GetType.GetProperty(PropName).SetValue(Me, NewVal)

                'Geändert merken
                Me.isModified = True

            ElseIf Me.GetType.IsSubclassOf(GetType(VDbObjectDataRowWrapper)) Then
                Me.GetType.GetProperty(PropName).SetValue(Me, NewVal)

                'Geändert merken
                Me.isModified = True

            Else
                ' Other wrapper types are reported and left unmodified.
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Updateimplementierung für '" & Me.GetType.Name & "' noch nicht erfolgt", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
                Return
            End If

        End If

    End Sub

    ''' <summary>
    ''' Schreibt Properties von Selection auf Datenbank zurück
    ''' aber nur mit denen, die auch wirklich was von VDbData abweichen!
    ''' </summary>
    Public Overridable Sub updateDbRowFromProperties()
        ' The base version only reports an error, so each wrapper that writes back must override
        ' this.
        TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler bei Rückschreiben von PropertyGrid to DbRow", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
    End Sub
    ''' <summary>
    ''' Updatet die Geometrie von den Properties => Geometrie wird also verändert!
    ''' </summary>
    ''' <param name="GisEntID"></param>
    Public Overridable Sub updateGeomFromProperties(ByRef VDoc As VDocument, ByVal GisEntID As ObjectId, ByRef TrAct As Transaction, ByRef ModSp As BlockTableRecord, ByVal DwgScale As Double)
        ' The base version only reports an error and leaves the geometry as it is.
        TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler bei Update Geom von Properties", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
    End Sub

    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property TableName() As String
        Get
            Dim x As String = ""
            ' A wrapper built without a row returns an empty name.
            If Not pRow Is Nothing Then x = pRow.Table.TableName
            Return x
        End Get
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property DbRow() As System.Data.DataRow
        Get
            Return pRow
        End Get
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property ObjectID() As ObjectId
        Get
            Return pObjID
        End Get
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property isModified() As Boolean
        Get
            Return pIsModified
        End Get
        Set(ByVal value As Boolean)
            pIsModified = value
        End Set
    End Property

    ''' <summary>
    ''' Rückgabe Wert aus Datenbank
    ''' </summary>
    <System.ComponentModel.Browsable(True), _
        System.ComponentModel.ReadOnly(True), _
        System.ComponentModel.DisplayName("ID"), _
        System.ComponentModel.Description("ID in der Datenbank (wenn negativ, dann neu in CAD, jedoch in der Datenbank noch nicht angelegt)"), _
        System.ComponentModel.Category("Db-Daten allgemein")> _
    Public Property ID() As Int32
        Get
            ' A negative value means the row exists in CAD but not yet in the database.
            Return pID
        End Get
        Set(ByVal value As Int32)
            pID = value
        End Set
    End Property

    Public Shared Function getPointFromRow3D(ByRef Row As System.Data.DataRow) As VGeom.VGeomPoint
        ' Val reads only the leading number with "." as the decimal sign. A non-numeric text gives
        ' 0, and "12,5" gives 12.
        Dim X As Double = Val(Row("X"))
        Dim Y As Double = Val(Row("Y"))
        Dim Z As Double = 0
        ' The Z column is optional, and a missing column or a NULL value gives Z = 0.
        If Row.Table.Columns.Contains("Z") AndAlso Not IsDBNull(Row("Z")) Then
            Z = Val(Row("Z"))
        End If
        Return New VGeom.VGeomPoint(X, Y, Z)
    End Function

    Public Shared Sub setPointToRow3D(ByRef DestRow As System.Data.DataRow, ByRef Pnt As VGeom.VGeomPoint)
        DestRow("X") = Pnt.X
        DestRow("Y") = Pnt.Y
        ' Without a Z column, the Z of the point is not stored.
        If DestRow.Table.Columns.Contains("Z") Then
            DestRow("Z") = Pnt.Z
        End If

    End Sub

    ''' <summary>
    ''' Z is always 0 here, even if the table has a Z column.
    ''' </summary>
    Public Shared Function getPointFromRow2D(ByRef Row As System.Data.DataRow) As VGeom.VGeomPoint
        Dim X As Double = Val(Row("X"))
        Dim Y As Double = Val(Row("Y"))
        Dim Z As Double = 0
        Return New VGeom.VGeomPoint(X, Y, Z)
    End Function

    Public Shared Function getXYPlane() As Plane
        ' The plane is created once and then shared by all callers.
        If pXYPlane Is Nothing Then
            pXYPlane = New Plane
        End If
        Return pXYPlane
    End Function

    ''' <summary>
    ''' Holt zu einem DB-Datensatz die passende VDbData-Klasse aus der Datenbank
    ''' Achtung! Bei Geometrischen Tabellen muss das SelectionObjekt auch noch übergeben werden, 
    ''' da Properties wie Fläche, Länge noch nicht in Datenbank gespeichert sind!
    ''' </summary>
    ''' <param name="Row"></param>
    ''' <param name="ObjID"></param>
    Public Shared Function getVDbData(ByRef Row As System.Data.DataRow, ByRef ObjID As ObjectId) As VDbDataRowWrapper
        Dim RetObj As VDbDataRowWrapper = Nothing
        Dim RowTabName As String = Row.Table.TableName
        ' Mid is 1-based, so this drops the first two characters. Example: "T_KR_PUNKT" becomes
        ' "KR_PUNKT".
        Dim TabName As String = Mid(RowTabName, 3)
        ' IndexOf is 0-based and Mid is 1-based, so +2 starts just after the first underscore:
        ' "KR_PUNKT" gives "PUNKT". Without an underscore IndexOf is -1, and the whole TabName is
        ' kept.
        Dim ShortTabName As String = Mid(TabName, TabName.IndexOf("_") + 2)
        ' A row that is neither a GIS table nor an object table gets Nothing back, so callers must
        ' check the result.
        If VDbTables.isGisTable(Row.Table) Then
            Select Case ShortTabName.ToUpper
                Case "PUNKT"
                    RetObj = New VDbGisDataRowWrapper.VDbDataPUNKT(Row, ObjID)
                Case "GRAFIK"
                    RetObj = New VDbGisDataRowWrapper.VDbDataGRAFIK(Row, ObjID)
                Case "SYMBOL"
                    RetObj = New VDbGisDataRowWrapper.VDbDataSYMBOL(Row, ObjID)
                Case "BESCH"
                    RetObj = New VDbGisDataRowWrapper.VDbDataBESCH(Row, ObjID)
                Case "HEKTAR"
                    RetObj = New VDbGisDataRowWrapper.VDbDataHEKTAR(Row, ObjID)
                Case "FLAECHE"
                    RetObj = New VDbGisDataRowWrapper.VDbDataFLAECHE(Row, ObjID)
                Case Else
                    ' Any other GIS table gets the general GIS wrapper with no table-specific
                    ' properties.
                    RetObj = New VDbGisDataRowWrapper(Row, ObjID, GetType(VDbGisDataRowWrapper))
            End Select
        ElseIf VDbTables.isObjectTable(Row.Table) Then
            RetObj = New VDbObjectDataRowWrapper(Row, ObjID)
        End If
        Return RetObj
    End Function

End Class

End Namespace
