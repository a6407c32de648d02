' Persists the HMapSigBoesch object's current properties as defaults, then starts the internal
' command "createSigBoesch" by name. startCommand calls saveAsDefaults first, so the settings are
' written before the command runs. saveAsDefaults stores the properties through the shared
' savePropertiesAsDefaults, saves the application settings, and logs any exception instead of
' raising it.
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

    Partial Public Class AGBoesch : Inherits HMapClassesAG.HMapClassBaseAG

        Partial Public Class AGBoeschDetail : Inherits HMapObjects.HMapSigBoesch

            ''' <summary>Start-Methode einer Commandoklasse</summary>
            Public Overloads Shared Function startCommand(ByRef HMapObj As HMapObjects.HMapSigBoesch) As Boolean

                ' The result of saveAsDefaults is not checked, so the command starts even when
                ' saving failed; only the logged message records the failure.
                saveAsDefaults(HMapObj)
                AppGlobal.HMapCommandStartFromInternal("createSigBoesch")
            End Function

            ''' <summary>Standard-Parameter speichern</summary>
            Overloads Shared Function saveAsDefaults(ByRef HMapObj As HMapObjects.HMapSigBoesch) As Boolean

                Dim bRet As Boolean = True
                Try
                    HMapObjects.HMapSigBoesch.savePropertiesAsDefaults(HMapObj)

                    ' Achtung
                    ' Das Speichern 
                    ' MySettingsProperty.Settings.CalcDefaults(xData)
                    '
                    ' muss an letzte Stelle kommen !!!!
                    ' wird eine Methode weiß nachfolgend verwendet und zeitabhängig sein
                    ' macht sie nachfolgend 'wahnsinn' (Dezimalpunkt-Probleme)
                    My.Settings.Save()

                Catch ex As System.Exception
                    ' Failures from either the property save or My.Settings.Save end here and are
                    ' recorded with the exception, so the caller gets False instead of an
                    ' exception.
                    TORTERIOMessaging.MessageAdd2("Fehler bei Böschung Vorgaben speichern", ex)
                    bRet = False
                End Try

                Return bRet
            End Function


        End Class

    End Class

End Class
    
