' Holds two Mauer options in shared fields loaded from the application settings, exposes them as
' grid properties, and starts one of two Mauer commands. startCommand saves the HMapSigMauer
' defaults and both shared options to the settings, then picks "createSigMauer1K" or
' "createSigMauer2K" from MauerDefBy. Because the fields are Shared, every AGMauerDetail instance
' reads and writes the same values, so a change made in one grid shows in all of them.
Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging

Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput

Imports IISHMessaging = TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports TORTERIO.HMap.HMapObjects
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.Drawing.Design

Partial Public Class HMapClassesAG

    Partial Public Class AGMauer : Inherits HMapClassesAG.HMapClassBaseAG

        Partial Public Class AGMauerDetail : Inherits HMapObjects.HMapSigMauer

#Region "Member Declarations HMap"

            ''' <summary>
            ''' Read from the settings once, when the class is first used; later changes live only
            ''' in this field until saveAsDefaults writes them back.
            ''' </summary>
            Private Shared pMauerDefBy As String = My.Settings.HMapAG_Mauer_DefBy

            <System.ComponentModel.Browsable(True), System.ComponentModel.DisplayName("Definition durch"), _
            System.ComponentModel.Description("Definition Mauerbreite durch Angabe von Zahl/Breite oder durch 2 Kanten/Polylinien."), _
            System.ComponentModel.Category("Zusatz-Einstellungen")> _
            Public Property MauerDefBy() As String
                Get
                    Return pMauerDefBy
                End Get
                Set(ByVal Value As String)
                    ' There is no check here, so any string is accepted; a value other than the
                    ' two keys handled in startCommand makes it start nothing.
                    pMauerDefBy = Value
                End Set
            End Property

            ''' <summary>Versatz in Metern beim erstellen der Mauer</summary>
            Private Shared pMauerOffsetDist As Double = My.Settings.HMapSig_MauerOffsetDist

            <System.ComponentModel.Browsable(True), System.ComponentModel.DisplayName("Mauerbreite"), _
            System.ComponentModel.Description("Breite der Mauer (Abstand für Versetzen)."), _
            System.ComponentModel.Category("Zusatz-Einstellungen")> _
            Public Property MauerOffsetDist() As Double
                Get
                    Return pMauerOffsetDist
                End Get
                Set(ByVal Value As Double)
                    ' Rejects zero and negatives: with 0.3 stored, setting 0 or -0.5 shows the
                    ' message box and leaves 0.3 in place.
                    If Value > 0 Then
                        pMauerOffsetDist = Value
                    Else
                        MsgBox("Ungültiger Wert für Mauerbreite, Wert muss > 0 sein")
                    End If
                End Set
            End Property

#End Region


            ''' <summary>Start-Methode einer Commandoklasse</summary>
            Public Overloads Shared Function startCommand(ByRef HMapObj As HMapObjects.HMapSigMauer) As Boolean
                ' Defaults are saved before the switch, so they are written even when no command
                ' follows.
                saveAsDefaults(HMapObj)

                ' The match is on the exact key strings that MauerTypeConverter stores, not on its
                ' display texts.
                Select Case pMauerDefBy
                    Case "DefByWidth"
                        AppGlobal.HMapCommandStartFromInternal("createSigMauer1K")
                    Case "DefByBorders"
                        AppGlobal.HMapCommandStartFromInternal("createSigMauer2K")
                    ' Any other value starts no command and gives no message.
                    Case Else

                End Select
            End Function

            ''' <summary>Standard-Parameter speichern</summary>
            Overloads Shared Function saveAsDefaults(ByRef HMapObj As HMapObjects.HMapSigMauer) As Boolean

                Dim bRet As Boolean = True
                Try
                    HMapObjects.HMapSigMauer.savePropertiesAsDefaults(HMapObj)

                    ' meine Erweiterungen die in den Settings gespeichert werden
                    '--------------------------------------------------------------------------------------------------
                    If pMauerOffsetDist > 0 Then
                        ' Each setting is written and saved only when it differs, so an unchanged
                        ' call saves nothing here and a call that changes both values saves twice.
                        If My.Settings.HMapSig_MauerOffsetDist <> pMauerOffsetDist Then
                            My.Settings.HMapSig_MauerOffsetDist = pMauerOffsetDist : My.Settings.Save()
                        End If
                    End If
                    ' Unlike the width, this value has no validity check, so whatever string is in
                    ' the field is persisted.
                    If pMauerDefBy <> My.Settings.HMapAG_Mauer_DefBy Then
                        My.Settings.HMapAG_Mauer_DefBy = pMauerDefBy : My.Settings.Save()
                    End If
                    '--------------------------------------------------------------------------------------------------

                Catch ex As System.Exception
                    ' Any failure leaves bRet False, and startCommand does not look at it.
                    TORTERIOMessaging.MessageAdd2("Fehler bei Mauer Vorgaben speichern", ex)
                    bRet = False
                End Try

                Return bRet
            End Function

        End Class

    End Class

End Class
    
