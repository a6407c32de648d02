' Command classes for a property-grid palette. Each class either places itself or a newly built
' detail object in the PropertyGrid and, when started, hands the actual work to an AppGlobal
' routine. Every startCommand here records the newest message ID before running. It turns
' exceptions into TORTERIOMessaging entries rather than letting them propagate, and afterwards
' shows only the messages added during the run. The 3D-from-2D command also persists its four
' settings in My.Settings, locks the active document and runs the projection inside a transaction
' that is committed only when the projection reports success. A nested type converter maps the
' stored layer choice to German labels for a dropdown in the grid.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Windows.Forms

Partial Public Class HMapClassesAG

    ''' <summary>
    ''' Create AG text 
    ''' </summary>
    ''' <remarks></remarks>
    Partial Public Class AGTextLesbar
        Inherits HMapClassBaseAG

        ''' <summary>
        ''' do the command
        ''' </summary>
        ''' <returns>true if successful</returns>
        ''' <remarks></remarks>
        Public Function startCommand() As Boolean
            ' Remember the newest message ID, so that after the run only messages produced by this
            ' command are shown.
            Dim lastMsgID As Long = TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIOTools.TORTERIOMessaging.MsgTypes.last)

            Dim doc As Autodesk.AutoCAD.ApplicationServices.Document = Nothing
            Dim docLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = Nothing
            Dim tmgr As Autodesk.AutoCAD.DatabaseServices.Transaction = Nothing
            Try
                doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
                ' AppGlobal.setTextLesbar does the actual work; UpdateScreen afterwards makes the
                ' editor redraw, so the result is visible at once.
                Call AppGlobal.setTextLesbar
                doc.Editor.UpdateScreen()
            Catch ex As System.Exception
                ' The exception is queued as a message instead of propagating, so the message
                ' check after the Try block still runs.
                TORTERIOTools.TORTERIOMessaging.MessageAdd2("Unbekannter Fehler aufgetreten:", ex)
            Finally
                If tmgr IsNot Nothing Then
                    tmgr.Dispose()
                    tmgr = Nothing
                End If
                If docLock IsNot Nothing Then
                    docLock.Dispose()
                    docLock = Nothing
                End If
            End Try

            ' display last messages
            If TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIOTools.TORTERIOMessaging.MsgTypes.last) > lastMsgID Then
                ' MessagesShow starts at the remembered ID, so earlier messages are not shown
                ' again; if the run added no message, nothing is displayed.
                TORTERIOTools.TORTERIOMessaging.MessagesShow(lastMsgID)
            End If

            Return Nothing
        End Function


        Public Function saveAsDefaults() As Boolean
            Dim bRet As Boolean = False

            Try

            Catch ex As System.Exception
                TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler beim Speichern der Vorgabewerte", ex)
            End Try
        End Function

        Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean, Optional ByVal NewBlockName As String = "") As Boolean

            ' set propertygrid content if necessary
            If updateCommandNameOnly = False Then
                ' Selecting Me lets the grid edit this object's public properties directly; with
                ' updateCommandNameOnly True the grid keeps its current object and only the
                ' command name is refreshed.
                Me.pPG.SelectedObject = Me
            End If

            ' update command name
            Call Me.setCommandName()

            Return Nothing
        End Function


    End Class

    ''' <summary>
    ''' Project containing polyline or polyline3d to 3D elevation
    ''' </summary>
    ''' <remarks></remarks>
    Public Class AGDraw3Dfrom2D
        Inherits HMapClassBaseAG

        ''' <summary>
        ''' Command name handed to the base class by both constructors.
        ''' </summary>
        Private Const thisCommandName As String = "AG_DRAW3DFROM2D"

        ''' <summary>
        ''' Backing fields for the four grid properties. Both constructors load them from
        ''' My.Settings and saveAsDefaults writes them back, so the last used values become the
        ''' defaults of the next instance.
        ''' </summary>
        Private pLayerToUse As String
        Private pEraseSource As Boolean
        Private pSegDist As Double
        Private pTolerance As Double

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)
            Call MyBase.New(PG, TxtBox, thisCommandName)
            Me.pLayerToUse = My.Settings.HMapAG_3Dfrom2D_Layer
            Me.pEraseSource = My.Settings.HMapAG_3Dfrom2D_EraseSource
            Me.pSegDist = My.Settings.ProjectTo3DSegmentionDist
            Me.pTolerance = My.Settings.ProjectTo3DTolerance
        End Sub

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, ByVal calledFrom As ValueSource)
            Call MyBase.New(PG, TxtBox, thisCommandName, calledFrom)
            Me.pLayerToUse = My.Settings.HMapAG_3Dfrom2D_Layer
            Me.pEraseSource = My.Settings.HMapAG_3Dfrom2D_EraseSource
            Me.pSegDist = My.Settings.ProjectTo3DSegmentionDist
            Me.pTolerance = My.Settings.ProjectTo3DTolerance
        End Sub

        ''' <summary>
        ''' The converter turns this cell into a two-entry dropdown: the field stores the key
        ''' "CurrentLayer" or "SourceLayer" while the grid shows the matching German label.
        ''' </summary>
        <DisplayName("Layer")> _
        <Description("Layer für 3D-Poly")> _
        <Category("3D von 2D")> _
        <TypeConverterAttribute(GetType(LayerToUseTypeConverter))> _
        Public Property LayerToUse() As String
            Get
                Return Me.pLayerToUse
            End Get
            Set(ByVal value As String)
                Me.pLayerToUse = value
            End Set
        End Property


        <DisplayName("Löschen Original")> _
        <Description("Quellelement löschen nach Erzeugung der 3D-Poly")> _
        <Category("3D von 2D")> _
        Public Property EraseSource() As Boolean
            Get
                Return Me.pEraseSource
            End Get
            Set(ByVal value As Boolean)
                Me.pEraseSource = value
            End Set
        End Property

        <DisplayName("Segmentierung")> _
        <Description("Distanz Segmentierung von Bögen (in Linienzug) für Punktverbindungen")> _
        <Category("3D von 2D")> _
        Public Property SegDist() As Double
            Get
                Return Me.pSegDist
            End Get
            Set(ByVal value As Double)
                ' Zero or negative values are refused with a message box and the previous value
                ' stays; for example, entering 0 after 0.5 leaves 0.5 in place.
                If value <= 0 Then
                    MsgBox("Wert für 'Segmentierung' muss > 0.00 sein")
                Else
                    Me.pSegDist = value
                End If
            End Set
        End Property

        <DisplayName("Toleranz")> _
        <Description("Toleranz für Abstand zwischen Linienzug und Vermessungpunkten für Höhenauswertung")> _
        <Category("3D von 2D")> _
        Public Property Tolerance() As Double
            Get
                Return Me.pTolerance
            End Get
            Set(ByVal value As Double)
                ' Unlike SegDist, zero is accepted here; only negative values are refused, and
                ' they leave the old tolerance unchanged.
                If value < 0 Then
                    MsgBox("Wert für 'Toleranz' muss >= 0.00 sein")
                Else
                    Me.pTolerance = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' do the command
        ''' </summary>
        ''' <returns>true if successful</returns>
        ''' <remarks></remarks>
        Public Function startCommand() As Boolean
            Dim lastMsgID As Long = TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIOTools.TORTERIOMessaging.MsgTypes.last)

            Dim doc As Autodesk.AutoCAD.ApplicationServices.Document = Nothing
            Dim docLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = Nothing
            Dim tmgr As Autodesk.AutoCAD.DatabaseServices.Transaction = Nothing
            Try
                ' Settings are stored before the work starts, so they persist even if the
                ' projection fails or throws.
                Me.saveAsDefaults()

                doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
                ' A palette runs outside AutoCAD's command context, so the document has to be
                ' locked before its database is changed.
                docLock = doc.LockDocument()
                ' start transaction
                tmgr = doc.Database.TransactionManager.StartTransaction

                ' Only the exact key "SourceLayer" selects the source element's layer; any other
                ' value means the current layer. projectPolyTo3D receives the open transaction,
                ' and only its True result leads to Commit; otherwise the transaction is disposed
                ' uncommitted in Finally, which discards its changes.
                Dim layerToUseSource As Boolean = (Me.pLayerToUse = "SourceLayer")

                ' do the command
                If Not AppGlobal.projectPolyTo3D(doc, tmgr, layerToUseSource, pEraseSource, pTolerance, pSegDist) Then
                ' nothing to do
                Else
                    ' commit
                    tmgr.Commit()
                End If

            Catch ex As System.Exception
                ' Queued instead of rethrown, so cleanup and the message check below still run.
                TORTERIOTools.TORTERIOMessaging.MessageAdd2("Unbekannter Fehler aufgetreten:", ex)
            Finally
                ' The transaction is disposed before the lock is released, so its changes are
                ' completed or rolled back while the document is still locked.
                If tmgr IsNot Nothing Then
                    tmgr.Dispose()
                    tmgr = Nothing
                End If
                If docLock IsNot Nothing Then
                    docLock.Dispose()
                    docLock = Nothing
                End If
            End Try

            ' display last messages
            If TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIOTools.TORTERIOMessaging.MsgTypes.last) > lastMsgID Then
                TORTERIOTools.TORTERIOMessaging.MessagesShow(lastMsgID)
            Else
                ' Defaults are written a second time only when the run produced no new message;
                ' otherwise the messages are shown instead.
                Call Me.saveAsDefaults()
            End If

        End Function

        Public Function saveAsDefaults() As Boolean
            Dim bRet As Boolean = False

            Try
                ' Writes the fields to the same settings the constructors read, and
                ' My.Settings.Save persists them for the next session; a failure is reported as a
                ' message and not rethrown.
                My.Settings.HMapAG_3Dfrom2D_Layer = Me.pLayerToUse
                My.Settings.HMapAG_3Dfrom2D_EraseSource = Me.pEraseSource
                My.Settings.ProjectTo3DSegmentionDist = Me.pSegDist
                My.Settings.ProjectTo3DTolerance = Me.pTolerance
                My.Settings.Save()
            Catch ex As System.Exception
                TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler beim Speichern der Vorgabewerte", ex)
            End Try
        End Function

        Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean, Optional ByVal NewBlockName As String = "") As Boolean

            ' set propertygrid content if necessary
            If updateCommandNameOnly = False Then
                Me.pPG.SelectedObject = Me
            End If

            ' update command name
            Call Me.setCommandName()

            Return Nothing
        End Function


        ''' <summary>
        ''' Dropdownlist
        ''' </summary>
        ''' <remarks>
        ''' see: http://www.vbforums.com/showthread.php?t=340048
        ''' </remarks>
        Public Class LayerToUseTypeConverter
            Inherits StringConverter

            ''' <summary>
            ''' Parallel arrays in which the index links key and label: index 0 pairs "CurrentLayer"
            ''' with "Aktueller Layer", and index 1 pairs "SourceLayer" with "Layer Quellelement".
            ''' Both arrays must keep the same length and order.
            ''' </summary>
            Dim pValuesToUse() As String = {"CurrentLayer", "SourceLayer"}
            Dim pValuesToShow() As String = {"Aktueller Layer", "Layer Quellelement"}

            Private pColl As Collection

            ''' <summary>
            ''' True makes the PropertyGrid offer the standard values as a dropdown.
            ''' </summary>
            Public Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
                Return True
            End Function

            ''' <summary>
            ''' Exclusive standard values limit the cell to the listed entries, so normal grid use
            ''' only passes known labels to ConvertFrom.
            ''' </summary>
            Public Overrides Function GetStandardValuesExclusive(ByVal context As ITypeDescriptorContext) As Boolean
                Return True   ' even if you add an IntelliSense control in the Grid's Editor event, the user 
                'still can type a value in the text box; if you don't want to allow this, return True
                'instead of  False
            End Function

            Public Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As StandardValuesCollection
                ' The list holds the internal keys; the grid shows each one through ConvertTo.
                Return New StandardValuesCollection(pValuesToUse)
            End Function

            Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object) As Object

                ' Label to key: the label is searched in pValuesToShow, and the key at the same
                ' index is returned. For example, "Layer Quellelement" is found at index 1, which
                ' gives "SourceLayer". Text that matches no label falls back to "CurrentLayer".
                Dim valToUse As String = "CurrentLayer"    ' return "CurrentLayer" by default
                Dim found As Boolean = False
                For ix As Integer = pValuesToUse.GetLowerBound(0) To pValuesToUse.GetUpperBound(0)
                    If pValuesToShow(ix) = CType(value, String) Then
                        valToUse = pValuesToUse(ix).ToString
                        found = True
                        Exit For
                    End If
                Next
                Return valToUse
            End Function

            Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
                ' Key to label, the reverse lookup: "CurrentLayer" yields "Aktueller Layer", and a
                ' value that matches no key yields an empty string. destinationType is not
                ' consulted, so a string is returned whatever type was requested.
                Dim valToShow As String = ""
                Dim found As Boolean = False
                For ix As Integer = pValuesToUse.GetLowerBound(0) To pValuesToUse.GetUpperBound(0)
                    If pValuesToUse(ix) = value Then
                        valToShow = pValuesToShow(ix)
                        found = True
                        Exit For
                    End If
                Next

                Return valToShow

            End Function

        End Class ' TypeConverter





    End Class


    ''' <summary>
    ''' Create Dgm
    ''' </summary>
    ''' <remarks></remarks>
    Partial Public Class AGDgmCreate01
        Inherits HMapClassBaseAG

        Private Const thisCommandName As String = "AG_DGM"

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)
            Call MyBase.New(PG, TxtBox, thisCommandName)
            ' Both constructors clear the two object-settings references after the base
            ' constructor has run.
            Me.pObjSettings_calledFromMenu = Nothing
            Me.pObjSettings_calledFromSelectedObject = Nothing
        End Sub

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, ByVal calledFrom As ValueSource)
            Call MyBase.New(PG, TxtBox, thisCommandName, calledFrom)
            Me.pObjSettings_calledFromMenu = Nothing
            Me.pObjSettings_calledFromSelectedObject = Nothing
        End Sub

        Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean, Optional ByVal NewBlockName As String = "") As Boolean

            ' set "top level"-propertygrid
            If Me.pCalledFromMenu Then
                ' fill propertygrid if desired
                If Not updateCommandNameOnly Then
                    ' Called from the menu, a new AGDgmDetail bound to the same grid becomes the
                    ' edited object, so the grid shows its settings and not this command object.
                    Me.pPG.SelectedObject = New AGDgmDetail(Me.pPG)
                End If

            ElseIf Me.pCalledFromSelectedObject Then
                ' nothing to do: Propertygrid is set to one entity

            Else
                ' With neither call origin set, the exception leaves before setCommandName, so the
                ' command name is not updated.
                Throw New Exception("Not supported yet (not fromMenu as well as not fromSelectedObject)")
            End If

            ' update command name
            Call Me.setCommandName()

        End Function

    End Class

    ''' <summary>
    ''' Update Dgm breaklines
    ''' </summary>
    ''' <remarks></remarks>
    Public Class AGDgmBreaklineUpdate
        Inherits HMapClassBaseAG

        Private Const thisCommandName As String = "AG_DGMBREAKLINEUPDATE"

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)
            Call MyBase.New(PG, TxtBox, thisCommandName)
        End Sub

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, ByVal calledFrom As ValueSource)
            Call MyBase.New(PG, TxtBox, thisCommandName, calledFrom)
        End Sub

        <DisplayName("Info")> _
        <Description("Keine Eigenschaften / Klick auf 'Start / OK' um zu Import-/Export-Palette zu wechseln")> _
        <Category("Info")> _
        Public ReadOnly Property Info() As String
            Get
                ' Returns the same text as the Description, so the grid shows at least one row for
                ' a command that has no settings.
                Return "Keine Eigenschaften / Klick auf 'Start / OK' um zu Import-/Export-Palette zu wechseln"
            End Get
        End Property

        ''' <summary>
        ''' do the command
        ''' </summary>
        ''' <returns>true if successful</returns>
        ''' <remarks></remarks>
        Public Function startCommand() As Boolean
            Dim lastMsgID As Long = TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIOTools.TORTERIOMessaging.MsgTypes.last)

            Try
                AppGlobal.setDGMBreakLines()

            Catch ex As System.Exception
                ' The exception only becomes a message, so the prompt restore that follows runs
                ' whether or not setDGMBreakLines failed, and it runs before any message is shown.
                TORTERIOTools.TORTERIOMessaging.MessageAdd2("unbekannter Fehler", ex)
            End Try

            ' restore Autocad prompts
            Call TORTERIOAcadConn.TORTERIOAcConn.AcSendCommandPrompt()

            ' display last messages
            If lastMsgID < TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIOTools.TORTERIOMessaging.MsgTypes.last) Then
                ' The message window opens only if the ID grew during the run.
                TORTERIOTools.TORTERIOMessaging.MessagesShow(lastMsgID)
            End If
        End Function


        Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean, Optional ByVal NewBlockName As String = "") As Boolean

            ' set propertygrid content if necessary
            If updateCommandNameOnly = False Then
                Me.pPG.SelectedObject = Me
            End If

            ' update command name
            Call Me.setCommandName()

        End Function

    End Class

    ''' <summary>
    ''' Create object Profile (HMAP-24756, HMAP-24768)
    ''' </summary>
    Partial Public Class AGProfileCreate
        Inherits HMapClassBaseAG

        Private Const thisCommandName As String = "AG_PROFILECREATE"

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)
            Call MyBase.New(PG, TxtBox, thisCommandName)
            ' Same as the DGM command: both constructors clear the two object-settings references.
            Me.pObjSettings_calledFromMenu = Nothing
            Me.pObjSettings_calledFromSelectedObject = Nothing
        End Sub

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, ByVal calledFrom As ValueSource)
            Call MyBase.New(PG, TxtBox, thisCommandName, calledFrom)
            Me.pObjSettings_calledFromMenu = Nothing
            Me.pObjSettings_calledFromSelectedObject = Nothing
        End Sub

        Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean, Optional ByVal NewBlockName As String = "") As Boolean

            ' set "top level"-propertygrid
            If Me.pCalledFromMenu Then
                ' fill propertygrid if desired
                If Not updateCommandNameOnly Then
                    ' From the menu, a new AGProfileDetail bound to this grid becomes the edited
                    ' object.
                    Me.pPG.SelectedObject = New AGProfileDetail(Me.pPG)
                End If

            ElseIf Me.pCalledFromSelectedObject Then
                ' nothing to do: Propertygrid is set to one entity

            Else
                ' An unknown call origin throws here, so setCommandName is skipped.
                Throw New Exception("Not supported yet (not fromMenu as well as not fromSelectedObject)")
            End If

            ' update command name
            Call Me.setCommandName()

        End Function

    End Class

    ''' <summary>
    ''' Move profile partial (HMAP-24778)
    ''' </summary>
    Public Class AGProfileMove
        Inherits HMapClassBaseAG

        Private Const thisCommandName As String = "AG_PROFILEMOVE"

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)
            Call MyBase.New(PG, TxtBox, thisCommandName)
        End Sub

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, ByVal calledFrom As ValueSource)
            Call MyBase.New(PG, TxtBox, thisCommandName, calledFrom)
        End Sub

        <DisplayName("Info")> _
        <Description("Keine Eigenschaften / Klick auf 'Start / OK' um zu Import-/Export-Palette zu wechseln")> _
        <Category("Info")> _
        Public ReadOnly Property Info() As String
            Get
                Return "Keine Eigenschaften / Klick auf 'Start / OK' um zu Import-/Export-Palette zu wechseln"
            End Get
        End Property

        ''' <summary>
        ''' do the command
        ''' </summary>
        ''' <returns>true if successful</returns>
        ''' <remarks></remarks>
        Public Function startCommand() As Boolean
            Dim lastMsgID As Long = TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIOTools.TORTERIOMessaging.MsgTypes.last)

            Try
                ' The move itself happens in AppGlobal.moveProfile; this class only wraps it in
                ' message capture and display.
                AppGlobal.moveProfile()

            Catch ex As System.Exception
                TORTERIOTools.TORTERIOMessaging.MessageAdd2("unbekannter Fehler", ex)
            End Try

            ' display last messages
            If lastMsgID < TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIOTools.TORTERIOMessaging.MsgTypes.last) Then
                TORTERIOTools.TORTERIOMessaging.MessagesShow(lastMsgID)
            End If
        End Function


        Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean, Optional ByVal NewBlockName As String = "") As Boolean

            ' set propertygrid content if necessary
            If updateCommandNameOnly = False Then
                ' The grid shows this object, whose only property is the read-only Info text.
                Me.pPG.SelectedObject = Me
            End If

            ' update command name
            Call Me.setCommandName()

        End Function

    End Class

    ''' <summary>
    ''' Update profile (HMAP-24767)
    ''' </summary>
    Public Class AGProfileUpdate
        Inherits HMapClassBaseAG

        Private Const thisCommandName As String = "AG_PROFILEUPDATE"

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)
            Call MyBase.New(PG, TxtBox, thisCommandName)
        End Sub

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, ByVal calledFrom As ValueSource)
            Call MyBase.New(PG, TxtBox, thisCommandName, calledFrom)
        End Sub

        <DisplayName("Info")> _
        <Description("Keine Eigenschaften / Klick auf 'Start / OK' um zu Import-/Export-Palette zu wechseln")> _
        <Category("Info")> _
        Public ReadOnly Property Info() As String
            Get
                Return "Keine Eigenschaften / Klick auf 'Start / OK' um zu Import-/Export-Palette zu wechseln"
            End Get
        End Property

        ''' <summary>
        ''' do the command
        ''' </summary>
        Public Function startCommand() As Boolean
            Dim lastMsgID As Long = TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIOTools.TORTERIOMessaging.MsgTypes.last)

            Try
                ' AppGlobal.updateProfile does the update; any exception it throws becomes a
                ' message and is shown through the check below.
                AppGlobal.updateProfile()

            Catch ex As System.Exception
                TORTERIOTools.TORTERIOMessaging.MessageAdd2("unbekannter Fehler", ex)
            End Try

            ' display last messages
            If lastMsgID < TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIOTools.TORTERIOMessaging.MsgTypes.last) Then
                TORTERIOTools.TORTERIOMessaging.MessagesShow(lastMsgID)
            End If
        End Function


        Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean, Optional ByVal NewBlockName As String = "") As Boolean

            ' set propertygrid content if necessary
            If updateCommandNameOnly = False Then
                ' Same grid handling as the move command: only the Info row is displayed.
                Me.pPG.SelectedObject = Me
            End If

            ' update command name
            Call Me.setCommandName()

        End Function

    End Class

End Class
