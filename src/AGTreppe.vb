' Starts the command "createSigTreppe" after storing the HMapSigTreppe object's defaults, plus its
' Dist and CalcType, in the application settings. The two values pass through shared fields:
' startCommand copies them from the object, and saveAsDefaults compares those fields with the
' settings and writes only what changed. The copy must come before the save, or the fields would
' still hold the previously stored values.
Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging

Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput

Imports IISHMessaging = TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports TORTERIO.HMap.HMapObjects
Imports System.Runtime.InteropServices
Imports System.Drawing.Design

Partial Public Class HMapClassesAG

    Partial Public Class AGTreppe
        Inherits HMapClassesAG.HMapClassBaseAG

        Partial Public Class AGTreppeDetail 
            Inherits HMapObjects.HMapSigTreppe

#Region "Member Declarations"

            ''' <summary>
            ''' Start values come from the settings, so before any startCommand the fields equal the
            ''' stored values and a save writes nothing.
            ''' </summary>
            Private Shared pDist As Double = My.Settings.HMapSig_TreppeDist
            Private Shared pType As Integer = My.Settings.HMapSig_TreppeType

#End Region

            ''' <summary>Start-Methode einer Commandoklasse</summary>
            Public Overloads Shared Function startCommand(ByRef HMapObj As HMapObjects.HMapSigTreppe) As Boolean
                pDist = HMapObj.Dist
                pType = HMapObj.CalcType

                saveAsDefaults(HMapObj)
                AppGlobal.HMapCommandStartFromInternal("createSigTreppe")
            End Function

            ''' <summary>Standard-Parameter speichern</summary>
            Overloads Shared Function saveAsDefaults(ByRef HMapObj As HMapObjects.HMapSigTreppe) As Boolean

                Dim bRet As Boolean = True
                Try
                    HMapObjects.HMapSigTreppe.savePropertiesAsDefaults(HMapObj)

                    ' meine Erweiterungen die in den Settings gespeichert werden
                    '--------------------------------------------------------------------------------------------------
                    If pDist > 0 Then
                        ' Only positive distances reach this check, so a Dist of 0 is never
                        ' stored; for example, 0.17 against a stored 0.15 is written and saved.
                        If pDist <> My.Settings.HMapSig_TreppeDist Then
                            My.Settings.HMapSig_TreppeDist = pDist : My.Settings.Save()
                        End If
                    End If
                    ' The type has no range check, so any integer CalcType is stored.
                    If pType <> My.Settings.HMapSig_TreppeType Then
                        My.Settings.HMapSig_TreppeType = pType : My.Settings.Save()
                    End If
                    '--------------------------------------------------------------------------------------------------

                Catch ex As System.Exception
                    ' A failure is logged and returned as False, which startCommand ignores.
                    TORTERIOMessaging.MessageAdd2("Fehler bei Treppe Vorgaben speichern", ex)
                    bRet = False
                End Try

                Return bRet
            End Function


        End Class

    End Class

End Class
    
