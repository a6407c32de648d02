' Two dimensioning commands for the property-grid palette that share one set of stored defaults:
' both load the layer and dimension style from the same My.Settings keys when an instance is
' built. Their setters trim the input, accept an empty result without further checks and refuse
' names that contain a character from a fixed forbidden set. AGDimCreate01 writes the current
' values back to the settings before calling AppGlobal.createBemSperrmass, so the next instance of
' either class starts with them.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry


Partial Class HMapClassesAG

    ''' <summary>
    ''' Create dimensions for surveying
    ''' </summary>
    ''' <remarks></remarks>
    Public Class AGDimCreate01
        Inherits HMapClassBaseAG

        Private Const thisCommandName As String = "AG_BEMASSUNG_PKT"

        ''' <summary>
        ''' Loaded from My.Settings in both constructors and written back by saveAsDefaults before
        ''' the command runs.
        ''' </summary>
        Private pDimLayerName As String
        Private pDimStyleName As String

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)
            Call MyBase.New(PG, TxtBox, thisCommandName)
            Me.pDimLayerName = My.Settings.HMapDim_Layer
            Me.pDimStyleName = My.Settings.HMapDim_StyleNameSperrmass
        End Sub

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, ByVal calledFrom As ValueSource)
            Call MyBase.New(PG, TxtBox, thisCommandName, calledFrom)
            Me.pDimLayerName = My.Settings.HMapDim_Layer
            Me.pDimStyleName = My.Settings.HMapDim_StyleNameSperrmass
        End Sub

        <DisplayName("Bem-Stil")> _
        <Description("Bemaßungsstil (Leer wenn aktueller Bemassungsstil verwendet werden soll)")> _
        <Category("Bemaßungseinstellungn")> _
        Public Property DimStyle() As String
            Get
                Return Me.pDimStyleName
            End Get
            Set(ByVal value As String)
                ' Input is trimmed first, so "  Std  " is stored as "Std"; an empty result skips
                ' the character check and is stored as is.
                Dim style As String = value.Trim

                If String.IsNullOrEmpty(style) Then
                    GoTo done
                End If

                ' Any single listed character rejects the whole name: "A:B" fails on ':' and the
                ' previous style is kept.
                If style.IndexOfAny("\/|:;""'=*?<>".ToCharArray) >= 0 Then
                    MsgBox("Ungültige Zeichen in Bemaßungsstilname (ungültig: \/|:;""'=*?<>)")
                    Exit Property
                End If

done:
                If Me.pDimStyleName <> style Then
                    Me.pDimStyleName = style
                End If
            End Set
        End Property

        <DisplayName("Layer")> _
      <Description("Bemaßung - Layername (Leer wenn aktueller Layer verwendet werden soll)")> _
        <Category("Bemaßungseinstellungn")> _
        Public Property DimLayer() As String
            Get
                Return Me.pDimLayerName
            End Get
            Set(ByVal value As String)
                ' Same rules as DimStyle: trimmed, empty accepted, forbidden characters refused
                ' with the old layer kept.
                Dim layer As String = value.Trim

                If String.IsNullOrEmpty(layer) Then
                    GoTo done
                End If

                If layer.IndexOfAny("\/|:;""'=*?<>".ToCharArray) >= 0 Then
                    MsgBox("Ungültige Zeichen in Layername (ungültig: \/|:;""'=*?<>)")
                    Exit Property
                End If

done:
                If Me.pDimLayerName <> layer Then
                    Me.pDimLayerName = layer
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
            Dim bResult As Boolean = True
            Try
                ' save as defaults
                Call Me.saveAsDefaults()

                ' do the command
                Call AppGlobal.createBemSperrmass()

            Catch ex As System.Exception
                ' bResult becomes False only when an exception reaches this handler; a routine
                ' that returns normally leaves it True.
                bResult = False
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
            Return bResult


        End Function

        Public Function saveAsDefaults() As Boolean
            Dim bRet As Boolean = False

            Try
                My.Settings.HMapDim_StyleNameSperrmass = Me.pDimStyleName
                My.Settings.HMapDim_Layer = Me.pDimLayerName
                My.Settings.Save()
                ' bRet becomes True only after Save has returned without an exception.
                bRet = True
            Catch ex As System.Exception
                TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler beim Speichern der Vorgabewerte", ex)
            End Try
            Return bRet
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
    ''' Create AG bemassung pline
    ''' </summary>
    ''' <remarks></remarks>
    Partial Public Class AGDimCreate02
        Inherits HMapClassBaseAG

        Private Const thisCommandName As String = "AG_BEMASSUNG_PLINE"

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)
            Call MyBase.New(PG, TxtBox, thisCommandName)
            ' Reads the same settings keys as AGDimCreate01, so both commands share one stored
            ' layer and style.
            Me.pDimLayerName = My.Settings.HMapDim_Layer
            Me.pDimStyleName = My.Settings.HMapDim_StyleNameSperrmass
        End Sub

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, ByVal calledFrom As ValueSource)
            Call MyBase.New(PG, TxtBox, thisCommandName, calledFrom)
            Me.pDimLayerName = My.Settings.HMapDim_Layer
            Me.pDimStyleName = My.Settings.HMapDim_StyleNameSperrmass
        End Sub

        <DisplayName("Bem-Stil")> _
        <Description("Bemaßungsstil (Leer wenn aktueller Bemassungsstil verwendet werden soll)")> _
        <Category("Bemaßungseinstellungn")> _
        Public Property DimStyle() As String
            Get
                Return Me.pDimStyleName
            End Get
            Set(ByVal value As String)
                ' Same validation as AGDimCreate01.DimStyle: trimmed, empty allowed, forbidden
                ' characters refused and the old value kept.
                Dim style As String = value.Trim

                If String.IsNullOrEmpty(style) Then
                    GoTo done
                End If

                If style.IndexOfAny("\/|:;""'=*?<>".ToCharArray) >= 0 Then
                    MsgBox("Ungültige Zeichen in Bemaßungsstilname (ungültig: \/|:;""'=*?<>)")
                    Exit Property
                End If

done:
                If Me.pDimStyleName <> style Then
                    Me.pDimStyleName = style
                End If
            End Set
        End Property

        <DisplayName("Layer")> _
      <Description("Bemaßung - Layername (Leer wenn aktueller Layer verwendet werden soll)")> _
        <Category("Bemaßungseinstellungn")> _
        Public Property DimLayer() As String
            Get
                Return Me.pDimLayerName
            End Get
            Set(ByVal value As String)
                ' Trimmed layer name; an empty value goes straight to the assignment, while a name
                ' with a forbidden character is refused.
                Dim layer As String = value.Trim

                If String.IsNullOrEmpty(layer) Then
                    GoTo done
                End If

                If layer.IndexOfAny("\/|:;""'=*?<>".ToCharArray) >= 0 Then
                    MsgBox("Ungültige Zeichen in Layername (ungültig: \/|:;""'=*?<>)")
                    Exit Property
                End If

done:
                If Me.pDimLayerName <> layer Then
                    Me.pDimLayerName = layer
                End If
            End Set
        End Property
    End Class


End Class
