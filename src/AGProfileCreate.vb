' Saves the HMapProfile object's properties as defaults, starts the internal command
' "createHMapProfile", then shows any messages that arose meanwhile. The message ID taken before
' the save is compared with the one after the command, so only messages from this run are
' displayed.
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

    ''' <summary>Erstellen eines Profils aus dem Gelände</summary>
    Partial Public Class AGProfileCreate : Inherits HMapClassesAG.HMapClassBaseAG

        Partial Public Class AGProfileDetail : Inherits HMapObjects.HMapProfile

            ''' <summary>Start-Methode einer Commandoklasse</summary>
            Public Overloads Shared Function startCommand(ByRef HMapObj As HMapObjects.HMapProfile) As Boolean

                Dim lastIdx As Long = MessagesLastID()

                saveAsDefaults(HMapObj)
                AppGlobal.HMapCommandStartFromInternal("createHMapProfile")

                ' Example: with ID 12 before and 14 after, MessagesShow receives 12; if nothing
                ' new was logged, nothing is shown.
                If lastIdx < MessagesLastID() Then MessagesShow(lastIdx)
            End Function

            ''' <summary>Standard-Parameter speichern</summary>
            Overloads Shared Function saveAsDefaults(ByRef HMapObj As HMapObjects.HMapProfile) As Boolean

                Dim bRet As Boolean = True
                Try
                    HMapObj.savePropertiesAsDefaults()

                    My.Settings.Save()

                Catch ex As System.Exception
                    ' Errors are logged rather than thrown, so startCommand still starts the
                    ' command after a failed save.
                    TORTERIOMessaging.MessageAdd2("Fehler bei Böschung Vorgaben speichern", ex)
                    bRet = False
                End Try

                Return bRet
            End Function

        End Class

    End Class

End Class
    
