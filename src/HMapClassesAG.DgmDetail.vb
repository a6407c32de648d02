' Starts the command "createDGMbyPoints" only when ModuleEnabled_DGMV2 is set, after saving the
' HMapDGM object's properties as defaults; otherwise it logs a notice and starts nothing. In both
' cases the messages logged since the call began are shown, and the function returns the module
' flag.
#Region "Imports"

Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging

Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput

Imports IISHMessaging = TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports TORTERIO.HMap.HMapObjects

#End Region

Partial Public Class HMapClassesAG

    ''' <summary>Erstellen einer dreickstrianguliertes Gelände</summary>
    Partial Public Class AGDgmCreate01 : Inherits HMapClassesAG.HMapClassBaseAG

        Partial Public Class AGDgmDetail : Inherits HMapObjects.HMapDGM

            ''' <summary>Start-Methode einer Commandoklasse</summary>
            Public Overloads Shared Function startCommand(ByRef HMapObj As HMapObjects.HMapDGM) As Boolean

                ' Taken before any work, so the check at the end can show just this call's
                ' messages, such as the notice below or a save error.
                Dim lastIdx As Long = MessagesLastID()
                If ModuleEnabled_DGMV2 Then
                    saveAsDefaults(HMapObj)
                    AppGlobal.HMapCommandStartFromInternal("createDGMbyPoints")
                Else
                    ' Fehlermeldung da DTM-Funktionen fehlen!
                    MessageAdd2("Für die Verwendung von trianguliertem DGM ist Autodesk Civil 3D oder BriscCAD (ab Version 21) erforderlich")
                End If

                If lastIdx < MessagesLastID() Then MessagesShow(lastIdx)
                ' Reports whether the command was started, not whether saving succeeded, so a
                ' failed save still returns True.
                Return ModuleEnabled_DGMV2
            End Function

            ''' <summary>Standard-Parameter speichern</summary>
            Overloads Shared Function saveAsDefaults(ByRef HMapObj As HMapObjects.HMapDGM) As Boolean

                Dim bRet As Boolean = True
                Try
                    HMapObjects.HMapDGM.savePropertiesAsDefaults(HMapObj)

                    My.Settings.Save()

                Catch ex As System.Exception
                    TORTERIOMessaging.MessageAdd2("Fehler bei Böschung Vorgaben speichern", ex)
                    bRet = False
                End Try

                Return bRet
            End Function

        End Class

    End Class

End Class
    
