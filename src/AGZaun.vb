' Saves the HMapSigZaun object's properties as defaults and starts one of five commands, chosen by
' its CalcType. saveAsDefaults stores the properties through the shared savePropertiesAsDefaults,
' saves the settings, and logs rather than raises any exception. startCommand runs it first and
' ignores its result.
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

    Partial Public Class AGZaun : Inherits HMapClassesAG.HMapClassBaseAG

        Partial Public Class AGZaunDetail : Inherits HMapObjects.HMapSigZaun

            ''' <summary>Start-Methode einer Commandoklasse</summary>
            Public Overloads Shared Function startCommand(ByRef HMapObj As HMapObjects.HMapSigZaun) As Boolean
                saveAsDefaults(HMapObj)

                ' CalcType maps directly to the command suffix: 0 gives "createSigZaun0" and 3
                ' gives "createSigZaun3".
                Select Case HMapObj.CalcType
                    Case 0
                        AppGlobal.HMapCommandStartFromInternal("createSigZaun0")
                    Case 1
                        AppGlobal.HMapCommandStartFromInternal("createSigZaun1")
                    Case 2
                        AppGlobal.HMapCommandStartFromInternal("createSigZaun2")
                    Case 3
                        AppGlobal.HMapCommandStartFromInternal("createSigZaun3")
                    Case 4
                        ' There is no Case Else, so a CalcType outside 0 to 4, such as 5 or -1,
                        ' starts nothing, although the defaults have already been saved.
                        AppGlobal.HMapCommandStartFromInternal("createSigZaun4")
                End Select
            End Function

            ''' <summary>Standard-Parameter speichern</summary>
            Overloads Shared Function saveAsDefaults(ByRef HMapObj As HMapObjects.HMapSigZaun) As Boolean

                Dim bRet As Boolean = True
                Try
                    HMapObjects.HMapSigZaun.savePropertiesAsDefaults(HMapObj)

                    ' Achtung
                    ' Das Speichern 
                    ' MySettingsProperty.Settings.CalcDefaults(xData)
                    '
                    ' muss an letzte Stelle kommen !!!!
                    ' wird eine Methode weiß nachfolgend verwendet und zeitabhängig sein
                    ' macht sie nachfolgend 'wahnsinn' (Dezimalpunkt-Probleme)
                    My.Settings.Save()

                Catch ex As System.Exception
                    ' Catches failures from both the property save and the settings save, so the
                    ' caller gets False instead of an exception.
                    TORTERIOMessaging.MessageAdd2("Fehler bei Zaun Vorgaben speichern", ex)
                    bRet = False
                End Try

                Return bRet
            End Function


        End Class

    End Class

End Class
    
