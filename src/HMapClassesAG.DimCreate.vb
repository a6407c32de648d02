Option Explicit On
Option Strict Off

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports System.Windows.Forms.VisualStyles
Imports TORTERIO.TORTERIOTools.TORTERIOStringTools
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports TORTERIO.TORTERIOTools.TORTERIOGeometryTools
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.Windows


Partial Public Class HMapClassesAG

    Partial Public Class AGDimCreate02
        Inherits HMapClassesAG.HMapClassBaseAG


        Private pDimLayerName As String
        Private pDimStyleName As String


        Public Function startCommand() As Boolean
            Dim errCount As Long = TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIOTools.TORTERIOMessaging.MsgTypes.Any)

            Dim acAddinDoc As Document = Nothing
            Dim acAddinDocLock As DocumentLock = Nothing
            Dim acCurTransaction As Transaction = Nothing

            Dim ReSetVarsAfterEdit As Boolean = True

            Try
                ' Defaults are stored first, and saveAsDefaults logs its own errors, so a failed
                ' save never stops the dimension from being created.
                saveAsDefaults()

                AppGlobal.createBemSperrmassOnCurve()

            Catch ex As System.Exception

                ' Exceptions are logged to the shared message log, not rethrown, so they never
                ' reach the add-in host.
                TORTERIOTools.TORTERIOMessaging.MessageAdd2("Unbekannter Fehler aufgetreten:", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Any, False, Nothing)

            Finally

                ' The transaction is disposed before the document lock so it ends while the
                ' document is still locked.
                If Not acCurTransaction Is Nothing Then acCurTransaction.Dispose() : acCurTransaction = Nothing
                If Not acAddinDocLock Is Nothing Then acAddinDocLock.Dispose() : acAddinDocLock = Nothing

            End Try

        End Function


        Public Function saveAsDefaults() As Boolean

            Dim erg As Boolean = False

            Try

                My.Settings.HMapDim_StyleNameSperrmass = pDimStyleName
                My.Settings.HMapDim_Layer = pDimLayerName

                ' Without Save the new values live only in memory and are lost when the session
                ' ends.
                My.Settings.Save()

            Catch ex As System.Exception

                Call TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler beim Speichern der Vorgabewerte", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Any, False, Nothing)

            End Try

        End Function


        Public Overrides Function setPropertyGridContent(updateCommandNameOnly As Boolean, Optional NewBlockName As String = "") As Boolean

            ' With updateCommandNameOnly True the grid keeps its current object and only the
            ' command name is refreshed.
            If Not updateCommandNameOnly Then pPG.SelectedObject = Me


            Call setCommandName()


        End Function


    End Class


    Public Enum ValueSource
        FromMenu = 0
        FromSelectedObject = 1
        unknown = -1
    End Enum


End Class
