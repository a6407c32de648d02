''' <summary>Constants shared by the HMap objects.</summary>
Public NotInheritable Class HMapConstants

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Kind of the entity that carries an HMap object's key (XData value 1071 after the key).
    ''' The numbers are those of HMapObjects.HMapProfile.ProfEntityType, which writes them.
    ''' </summary>
    Public Enum HMapObjectBase_ItemIdent
        HMapProfilAxe = 1
        HMapProfile = 2
        HMapProfileDgmPts = 3
        HMapProfilePint = 4
        HMapProfilePline = 5
        HMapProfilePntLine = 6
    End Enum

End Class
