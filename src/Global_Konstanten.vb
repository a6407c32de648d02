''' <summary>
''' Konstanten der Symbolbearbeitung.
''' </summary>
Public Module Global_Konstanten

    ' Drehtyp (ROTTYPE) einer Zeile der Symbol-Drehregeln (HMapConfigFile_SymbViewRotate, Zeile NAME;ROTTYPE;WINKEL):
    ' 0 = das Symbol wird nie gedreht
    ''' <summary>Symbol wird immer gedreht (zur Ansicht, zum BKS und zum WKS).</summary>
    Public Const Rotation_Allowed As Integer = 1
    ''' <summary>Symbol wird nur zur Ansicht gedreht (HMapBlRotToVIEW).</summary>
    Public Const ViewDependent As Integer = 2
    ''' <summary>Symbol wird nur zum BKS oder WKS gedreht (HMapBlRotToUCS, HMapBlRotToWCS).</summary>
    Public Const WCSorUCS As Integer = 3

    ''' <summary>
    ''' Drehart eines Symbols beim Einfügen (Type2Block.AutoRotate; Wert aus der cfg-Datei des Symbols oder der
    ''' AutoRotate-Datei HMapConfigFile_AutoRotate, Zeile BlockName;Drehart;Zusatzwinkel in Grad).
    ''' </summary>
    Public Enum AutoRotateTypes
        ''' <summary>Drehung bleibt wie eingefügt.</summary>
        none = 0
        ''' <summary>Drehung 0.</summary>
        autoMode = 1
        ''' <summary>parallel zur X-Achse der Ansicht.</summary>
        alignedDY = 2
        ''' <summary>in Richtung der Linie am Einfügepunkt.</summary>
        alignedLine = 3
        ''' <summary>in Richtung eines Blocks am Einfügepunkt.</summary>
        alignedLineOrthogonal = 4
    End Enum

End Module
