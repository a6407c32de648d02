' Creates line map objects from curves the user picks in model space and builds their display
' geometry. createObj and createObjMultiple build one object per curve and set its type through
' getDefaults, which reads a combo box in the main UI. They store the curve as pLineObjID and call
' saveCacheData, which runs createDispElements to draw the entities through createLineObjs and
' tags them with XData. The Type setter takes only IDs found in the type table.
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcConn
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools
Imports TORTERIO.TORTERIOTools

Partial Public Class HMapObjects
    Partial Public Class HMapVerkLinie
        Inherits HMapVerkBase

        Public Overloads Sub myFinalize()

            MyBase.myFinalize()

        End Sub

        ''' <summary>
        ''' Returns the new object only when a curve is picked, lies directly in model space, a type
        ''' is selected and saveCacheData returns True. Otherwise, or on any exception, it returns
        ''' Nothing. The key combines "HMapVerkehrLinie" with the curve handle in upper-case hex;
        ''' for example, handle 677 gives "2A5".
        ''' </summary>
        Public Overloads Shared Function createObj(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As HMapVerkLinie

            Dim retObj As HMapObjects.HMapVerkLinie = Nothing
            Dim polyLine As Curve

            Try

                ' create CB structure for correct entity creation and copying
                Dim Label1 As BlockTableRecord = getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForRead)

                polyLine = selectSingleCurve(TrAct, AcadDoc, vbCr & "Polylinie wählen: ", OpenMode.ForRead, False)

                ' Comparing OwnerId with the model space ObjectId rejects curves in paper space or
                ' inside block definitions.
                If polyLine IsNot Nothing AndAlso polyLine.OwnerId = Label1.ObjectId Then

                    ' Baseobject is ok
                    ' now creating the signature

                    Dim VerkLinienObj As New HMapObjects.HMapVerkLinie(polyLine.ObjectId, HMapSigBase.CreateSigKey("HMapVerkehrLinie", Hex(polyLine.Handle.Value)))

                    If VerkLinienObj IsNot Nothing AndAlso VerkLinienObj.getDefaults Then

                        ' parameter from the ini-file are used for the create process

                        VerkLinienObj.pLineObjID = polyLine.ObjectId

                        If VerkLinienObj.saveCacheData(TrAct, AcadDoc) Then

                            ' create Cache data write access to cache is denied !!!

                            retObj = VerkLinienObj

                        End If

                    Else
                        TORTERIOMessaging.MessageAdd("Kein Verkehrslinientyp ausgewählt", "TORTERIO.HMap.HMapObjects.HMapVerkLinie.createObj", Nothing, TORTERIOMessaging.MsgTypes.Warning, False, Nothing)
                    End If

                Else

                    TORTERIOMessaging.MessageAdd("Kein Element gezeigt oder Element nicht im Modellbereich", "TORTERIO.HMap.HMapObjects.HMapVerkLinie.createObj", Nothing, TORTERIOMessaging.MsgTypes.Warning, False, Nothing)

                End If

            Catch ex2 As System.Exception
                ' nothing; retObj = nothing
            End Try

            Return retObj

        End Function


        ''' <summary>
        ''' Handles the selected curves in order and stops at the first whose saveCacheData returns
        ''' False. Objects made before that keep their entities and XData. Only success is returned,
        ''' not the objects. An empty or cancelled selection returns False. A missing type selection
        ''' only logs a warning and goes on; since getDefaults reads the same combo text each time,
        ''' it then fails for every curve alike.
        ''' </summary>
        Public Overloads Shared Function createObjMultiple(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As Boolean

            Dim retVal As Boolean = True
            Try

                ' create CB structure for correct entity creation and copying
                Dim Label1 As BlockTableRecord = getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForRead)
                Dim AuswahlCurves As ObjectIdCollection
                AuswahlCurves = selectMultipleCurves(TrAct, AcadDoc, "", "*", True, OpenMode.ForRead, False, True, True, False)

                If AuswahlCurves IsNot Nothing AndAlso AuswahlCurves.Count > 0 Then

                    Dim myVerkLinienObj As HMapObjects.HMapVerkLinie

                    For Each sCurveID As ObjectId In AuswahlCurves

                        ' create the curve object
                        Dim pLineObject As Curve = getObjectByObjectID(TrAct, sCurveID, OpenMode.ForRead)
                        Dim curveID As ObjectId = pLineObject.ObjectId
                        myVerkLinienObj = New HMapObjects.HMapVerkLinie(curveID, HMapSigBase.CreateSigKey("HMapVerkehrLinie", Hex(pLineObject.Handle.Value)))

                        If myVerkLinienObj IsNot Nothing AndAlso myVerkLinienObj.getDefaults Then

                            ' parameter from the ini-file are used for the create process

                            ' set the Object to the Value
                            myVerkLinienObj.pLineObjID = pLineObject.ObjectId

                            If myVerkLinienObj.saveCacheData(TrAct, AcadDoc) Then
                                ' create Cache data write access to cache is denied !!!
                            Else
                                TORTERIOMessaging.MessageAdd(String.Concat("Fehler bei Umwandlung zu Verkehrsobjekt, Handle &h", Hex(pLineObject.Handle.Value), "." & vbNewLine & "Gesamter Vorgang abgebrochen."), "TORTERIO.HMap.HMapObjects.HMapVerkLinie.createObj", Nothing, TORTERIOMessaging.MsgTypes.Warning, False, Nothing)
                                retVal = False
                            End If

                        Else
                            TORTERIOMessaging.MessageAdd("Kein Verkehrslinientyp ausgewählt", "TORTERIO.HMap.HMapObjects.HMapVerkLinie.createObj", Nothing, TORTERIOMessaging.MsgTypes.Warning, False, Nothing)
                        End If

                        ' as soon as a function fails, no more objects are created
                        If retVal = False Then
                            Exit For
                        End If

                    Next

                Else
                    retVal = False
                End If

            Catch ex2 As System.Exception
                TORTERIOMessaging.MessageAdd("Feher ", "TORTERIO.HMap.HMapObjects.HMapVerkLinie.createObj", ex2, TORTERIOMessaging.MsgTypes.All, False, Nothing)
                retVal = False
            End Try
            Return retVal
        End Function

        ''' <summary>
        ''' Matches the combo text exactly, case-sensitive, against pVerkTypeDefNamesL and assigns
        ''' the ID at the same index of pVerkTypeDefIDsL through the Type setter, so the two arrays
        ''' must be parallel. It returns True on a name match even if the setter rejects the ID, and
        ''' False with the type unchanged when no name matches.
        ''' </summary>
        Public Overloads Overrides Function getDefaults() As Boolean

            getDefaults = False

            Dim sBez As String = AppGlobal.HMapMainUI.COMB_Verkehr_BodenMarkierungen_Linien_Typ.Text
            For i As Integer = 0 To HMapVerkTypes.pVerkTypeDefNamesL.GetUpperBound(0)
                If HMapVerkTypes.pVerkTypeDefNamesL(i) = sBez Then
                    Me.Type = HMapVerkTypes.pVerkTypeDefIDsL(i)
                    getDefaults = True
                    Exit For
                End If
            Next

        End Function

        ''' <summary>
        ''' Clears the old display entities first and stops if that fails. It then builds a fresh
        ''' pDispLines that createLineObjs fills from the base curve and the type definition. It
        ''' succeeds only when at least one entity was created and returns False when no type
        ''' definition is found.
        ''' </summary>
        Public Overloads Overrides Function createDispElements(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As Boolean

            createDispElements = False
            If pLineObjID.IsValid AndAlso deleteDispLines(TrAct, AcadDoc) Then

                Dim TypDef As HMapVerkBase.HMapVerkTypeDef = getTypeDef(-1)
                If TypDef IsNot Nothing Then
                    If My.Settings.HMapDebugOutput Then AcSendMessage(vbCr & "Regen HMapObj: " & Me.Key, False, False, True)

                    If pDispLines IsNot Nothing Then
                        pDispLines.Dispose()
                        pDispLines = Nothing
                    End If
                    pDispLines = New ObjectIdCollection

                    createLineObjs(AcadDoc, TrAct, pLineObjID, TypDef, pDispLines)

                    createDispElements = pDispLines IsNot Nothing AndAlso pDispLines.Count > 0
                End If
                ' Debug text is sent only when the HMapDebugOutput setting is on, and this closing
                ' part is sent even when no type definition was found.
                If My.Settings.HMapDebugOutput Then AcSendMessage(" finished", True, False, True)

            End If

        End Function

        ''' <summary>
        ''' The setter clears the cached definition and looks up value. pVerkTypeID changes only on
        ''' a hit, so an unknown ID keeps the old ID and leaves pVerkTypeDef Nothing until the next
        ''' getTypeDef call reloads it from pVerkTypeID.
        ''' </summary>
        <System.ComponentModel.Browsable(True), _
            System.ComponentModel.DefaultValue(0), _
            System.ComponentModel.DisplayName("Markierungstyp"), _
            System.ComponentModel.Description("Typ der Bodenmarkierung"), _
            System.ComponentModel.Category("HMapSig-Verkehr")> _
        Public Overloads Property Type As Integer
            Get
                Return pVerkTypeID
            End Get
            Set(value As Integer)
                pVerkTypeDef = Nothing
                Me.getTypeDef(value)
                If pVerkTypeDef IsNot Nothing Then
                    pVerkTypeID = value
                End If

            End Set
        End Property


    End Class
End Class
