Partial Public Class HMapClassesAG

    Partial Public Class AGBoesch
        Partial Public Class AGBoeschDetail
            ''' <summary>Settings of a new slope signature, shown in the Autograf palette's grid.</summary>
            Public Sub New(ByRef PG As PropertyGrid)
                ' The base constructor receives this detail class's own type instead of the grid,
                ' and getDefaults runs right after it, so it acts on an instance whose base part
                ' is already built.
                MyBase.New(GetType(AGBoeschDetail))
                getDefaults()
            End Sub
        End Class
    End Class

    Partial Public Class AGMauer
        Partial Public Class AGMauerDetail
            Public Sub New(ByRef PG As PropertyGrid)
                MyBase.New(GetType(AGMauerDetail))
                getDefaults()
            End Sub
        End Class
    End Class

    Partial Public Class AGTreppe
        Partial Public Class AGTreppeDetail
            Public Sub New(ByRef PG As PropertyGrid)
                MyBase.New(GetType(AGTreppeDetail))
                getDefaults()
            End Sub
        End Class
    End Class

    Partial Public Class AGZaun
        Partial Public Class AGZaunDetail
            ''' <summary>
            ''' This follows the same pattern as the slope, wall and stair details: the class's own
            ''' type goes to the base constructor, then getDefaults runs, and the PropertyGrid
            ''' argument is not passed on.
            ''' </summary>
            Public Sub New(ByRef PG As PropertyGrid)
                MyBase.New(GetType(AGZaunDetail))
                getDefaults()
            End Sub
        End Class
    End Class

End Class
