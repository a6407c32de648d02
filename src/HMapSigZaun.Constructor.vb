Imports Autodesk.AutoCAD.DatabaseServices

Partial Public Class HMapObjects

    Partial Public Class HMapSigZaun

        ''' <summary>
        ''' Passes HMapSigZaun as the concrete type to the base constructor, along with the object
        ''' id and key.
        ''' </summary>
        Public Sub New(ByVal ObjID As ObjectId, ByVal Key As String)
            MyBase.New(GetType(HMapSigZaun), ObjID, Key)
        End Sub

    End Class

End Class
