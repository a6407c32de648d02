Partial Public Class HMapClassesAG

    Partial Public Class AGProfileCreate
        Private pObjSettings_calledFromMenu As AGProfileDetail = Nothing
        Private pObjSettings_calledFromSelectedObject As AGProfileDetail = Nothing

        Partial Public Class AGProfileDetail
            ''' <summary>Settings of a new profile, shown in the Autograf palette's grid.</summary>
            Public Sub New(ByRef PG As PropertyGrid)
                MyBase.New(PG)
            End Sub
        End Class
    End Class

    Partial Public Class AGDgmCreate01
        Private pObjSettings_calledFromMenu As AGDgmDetail = Nothing
        Private pObjSettings_calledFromSelectedObject As AGDgmDetail = Nothing

        Partial Public Class AGDgmDetail
            ''' <summary>Settings of a new DGM (its name), shown in the Autograf palette's grid.</summary>
            Public Sub New(ByRef PG As PropertyGrid)
                MyBase.New(PG)
            End Sub
        End Class
    End Class

End Class
