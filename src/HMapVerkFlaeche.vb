' Adds a cleanup method that does nothing beyond calling the base class's myFinalize.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcConn
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools
Imports TORTERIO.TORTERIOTools

Partial Public Class HMapObjects
    Partial Public Class HMapVerkFlaeche
        Inherits HMapVerkBase

        Public Overloads Sub myFinalize()
            MyBase.myFinalize()
        End Sub


    End Class
End Class
