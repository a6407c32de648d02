' Wraps a DataRow together with a drawing ObjectId so that its values can be shown and edited in a
' property grid, and maps the row back to the drawing and the database. getVDbData picks the
' wrapper type from the row's table. Edits go through updateProperty, which sets the named
' property by reflection and marks the record as modified. The base update methods only post a
' message and are meant to be overridden. Shared helpers turn the X/Y/Z columns into points and
' back.
Imports TORTERIO.TORTERIOTools.TORTERIOTypeDescriptor
Imports TORTERIO.TORTERIOTools
Imports Teigha.DatabaseServices
Imports System.ComponentModel
Imports TORTERIO.HMap.VGeom
Imports System.Dynamic
Imports CmnFunc

Namespace HMapValis
Partial Public Class VDbDataRowWrapper
    Inherits TORTERIOTypeDesc


#Region "Konstruktoren"
    Sub New(ByRef ParentClassType As Type)
        MyBase.New(ParentClassType)
    End Sub
    Sub New(row As DataRow, ByRef ObjID As Teigha.DatabaseServices.ObjectId, ByRef ParentClassType As Type)
        MyBase.New(ParentClassType)
        pRow = row
        pObjID = ObjID
    End Sub

#End Region

#Region "Updates an verändertem Datensatz durchführen..."

    ''' <summary>
    ''' Vergleicht NewVal und OldVal vor der Zuweisung
    ''' wenn identisch, kein update notwendig, deshalb direkt return
    ''' </summary>
    ''' <param name="PropName">Name des geänderten Items</param>
    ''' <param name="NewVal">Neuer Wert</param>
    ''' <param name="OldVal">Alter Wert</param>
    ''' 
    Sub updateProperty(PropName As String, NewVal As Object, OldVal As Object)

        ' Equals compares boxed values by value, so an unchanged value skips the setter and leaves
        ' isModified as it was.
        If Not NewVal.Equals(OldVal) Then
            If Me.GetType.IsSubclassOf(GetType(VDbGisDataRowWrapper)) Then
                ' The property is looked up by name on the runtime type, so PropName must name a
                ' public property with a setter; an unknown name makes GetProperty return Nothing
                ' and SetValue throw.
                Me.GetType.GetProperty(PropName).SetValue(Me, NewVal)
                Me.isModified = True                        ' diesen Datensatz als modifiziert kennzeichnen
            ElseIf Me.GetType.IsSubclassOf(GetType(VDbObjectDataRowWrapper)) Then
                Me.GetType.GetProperty(PropName).SetValue(Me, NewVal)
                Me.isModified = True                        ' diesen Datensatz als modifiziert kennzeichnen
            Else
                ' For any other type only a message is posted, and neither the value nor
                ' isModified changes.
                TORTERIOMessaging.MessageAdd2("Updateimplementierung für '" + Me.GetType.Name + "' noch nicht erfolgt", Nothing, TORTERIOMessaging.MsgTypes.Standard, False, Nothing)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Schreibt den vorhandenen Wert bei Bedarf in den dazugehörigen Eintrag in der Datenbank
    ''' Weitergehende Update sind in abgeleitete Klassen zu implementieren, Aufruf immer mit call MyBase.updateDbRowFromProperties
    ''' </summary>
    Overridable Sub updateDbRowFromProperties()
        ' The base version only reports a message; derived classes override it and call this
        ' through MyBase.
        TORTERIOMessaging.MessageAdd2("Fehler bei Rückschreiben von PropertyGrid to DbRow", Nothing, TORTERIOMessaging.MsgTypes.Standard, False, Nothing)
    End Sub

    ''' <summary>
    ''' Schreibt den vorhandenen Wert bei Bedarf in den dazugehörigen Eintrag in der Datenbank
    ''' Schreibt Wert in die Zeichnung: Wird von den abgeleiteten Klassen überschrieben
    ''' </summary>
    Overridable Sub updateGeomFromProperties(ByRef VDoc As VDocument, GisEntID As Teigha.DatabaseServices.ObjectId, ByRef TrAct As Transaction, ByRef ModSp As BlockTableRecord, DwgScale As Double)
        ' Derived classes replace this with the real drawing update; reaching the base version
        ' only reports a message.
        TORTERIOMessaging.MessageAdd2("Fehler bei Update Geom von Properties", Nothing, TORTERIOMessaging.MsgTypes.Standard, False, Nothing)
    End Sub

    <Browsable(False)>
    Public ReadOnly Property TableName As String
        Get
            Dim l_Table As String = ""
            ' Without a row the name stays an empty string.
            If pRow IsNot Nothing Then l_Table = pRow.Table.TableName
            Return l_Table
        End Get
    End Property

#End Region

#Region "Properties"

    <Browsable(False)>
    Public ReadOnly Property DbRow As System.Data.DataRow
        Get
            Return pRow
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property ObjectID As Teigha.DatabaseServices.ObjectId
        Get
            Return pObjID
        End Get
    End Property

    <Browsable(False)>
    Public Property isModified As Boolean
        Get
            Return pIsModified
        End Get
        Set(value As Boolean)
            pIsModified = value
        End Set
    End Property

#End Region

    <Category("Db-Daten allgemein")>
    <Description("ID in der Datenbank (wenn negativ, dann neu in CAD, jedoch in der Datenbank noch nicht angelegt)")>
    <DisplayName("ID")>
    <[ReadOnly](True)>
    <Browsable(True)>
    Public Property ID As Integer
        Set(value As Integer)
            pID = value
        End Set
        Get
            Return pID
        End Get

    End Property


    Shared Function getPointFromRow3D(ByRef Row As DataRow) As VGeomPoint
        ' Val reads the leading numeric part of the value's text with a period as decimal
        ' separator, so "12.5abc" gives 12.5 and non-numeric text gives 0.
        Dim lX As Double = Val(Row.Item("X"))
        Dim lY As Double = Val(Row.Item("Y"))
        Dim lZ As Double = 0
        ' Z is optional; tables without a Z column give points at Z = 0.
        If Row.Table.Columns.Contains("Z") Then lZ = Val(Row.Item("Z"))
        Return New VGeomPoint(lX, lY, lZ)
    End Function

    Shared Sub setPointToRow3D(ByRef DestRow As DataRow, ByRef Pnt As VGeomPoint)
        DestRow.Item("X") = Pnt.X
        DestRow.Item("Y") = Pnt.Y
        ' Without a Z column the point's Z is dropped.
        If DestRow.Table.Columns.Contains("Z") Then DestRow.Item("Z") = Pnt.Z
    End Sub

    ''' <summary>
    ''' Any Z column is ignored here, so the point always lies at Z = 0.
    ''' </summary>
    Shared Function getPointFromRow2D(ByRef Row As DataRow) As VGeomPoint
        Dim lX As Double = Val(Row.Item("X"))
        Dim lY As Double = Val(Row.Item("Y"))
        Dim lZ As Double = 0
        Return New VGeomPoint(lX, lY, lZ)
    End Function

    Shared Function getXYPlane() As Teigha.Geometry.Plane
        ' Created on the first call and then reused by every caller.
        If pXYPlane Is Nothing Then pXYPlane = New Teigha.Geometry.Plane
        Return pXYPlane
    End Function


    Shared Function getVDbData(ByRef Row As DataRow, ByRef ObjID As Teigha.DatabaseServices.ObjectId) As VDbDataRowWrapper
        Dim lRet As VDbDataRowWrapper = Nothing
        Dim lFullName As String = Row.Table.TableName
        ' Mid is 1-based, so this drops the first two characters of the table name.
        Dim lNameNoPrefix As String = Mid(lFullName, 3)
        ' IndexOf is 0-based, so +2 starts just after the underscore; "ABXY_PUNKT" becomes
        ' "XY_PUNKT", IndexOf gives 2, and Mid(…, 4) yields "PUNKT". Without an underscore IndexOf
        ' is -1 and the whole string is kept.
        Dim lNameOhnePrefix As String = Mid(lNameNoPrefix, lNameNoPrefix.IndexOf("_") + 2)

        ' Gis tables are tested first; a table that is neither kind makes the function return
        ' Nothing.
        If VDbTables.isGisTable(Row.Table) Then
            ' ToUpper makes the match case-insensitive; unknown suffixes fall back to the generic
            ' gis wrapper.
            Select Case lNameOhnePrefix.ToUpper
                Case "PUNKT" : lRet = New VDbGisDataRowWrapper.VDbDataPUNKT(Row, ObjID)
                Case "GRAFIK" : lRet = New VDbGisDataRowWrapper.VDbDataGRAFIK(Row, ObjID)
                Case "SYMBOL" : lRet = New VDbGisDataRowWrapper.VDbDataSYMBOL(Row, ObjID)
                Case "BESCH" : lRet = New VDbGisDataRowWrapper.VDbDataBESCH(Row, ObjID)
                Case "HEKTAR" : lRet = New VDbGisDataRowWrapper.VDbDataHEKTAR(Row, ObjID)
                Case "FLAECHE" : lRet = New VDbGisDataRowWrapper.VDbDataFLAECHE(Row, ObjID)
                Case Else
                    lRet = New VDbGisDataRowWrapper(Row, ObjID, GetType(VDbGisDataRowWrapper))
            End Select
        ElseIf VDbTables.isObjectTable(Row.Table) Then
            lRet = New VDbObjectDataRowWrapper(Row, ObjID)
        End If

        Return lRet

    End Function
End Class
End Namespace
