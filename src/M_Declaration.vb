Module M_Declaration
    Public Const CKP As String = "TORTERIOKey_"

    'Fuer dieses Label den Modul-Ein/Ausschalter benutzen:
    Public Const ModuleEnabled_Verkehr As Boolean = True

    ''' <summary>Name unter dem HMapDGM projektspezifische Informationen
    ''' im Acad-Dokument oder im Projekt-File verwaltet. Z.B. Name des ORIGINALEN
    ''' Dwg-Files, von dem dieses Dwg hier abgeleitet wurde.</summary>
    Public Const HMapDWG_XDataAppName As String = "HMapDWG"

    Public Const HMapPoint_XDataAppName As String = "HMapPoint"

    Public Const HMapProfile_XDataAppName As String = "HMapProf"
    Public Const HMapProfSec_XDataAppName As String = "HMapProS"
    Public Const HMapProfVerw_XDataAppName As String = "HMapProV"

    Public Const HMapCrossSectionView_XDataAppName As String = "HMapCrossSV"

    ' Objektspezifische XDaten
    Public Const HMapSig_XDataAppName As String = "HMapSig"
    Public Const HMapSigBoesch_XDataAppName As String = "HMapBoesch"
    Public Const HMapSigMauer_XDataAppName As String = "HMapMauer"
    Public Const HMapSigZaun_XDataAppName As String = "HMapZaun"
    Public Const HMapSigTreppe_XDataAppName As String = "HMapTreppe"

    ' Verkehr: Xdata für Verkehrsflaechen, Verkehrslinien und Parkplaetze
    Public Const HMapVerkFlaeche_XDataAppName As String = "HMapVerkehrFlaeche"
    Public Const HMapVerkLinie_XDataAppName As String = "HMapVerkehrLinie"
    Public Const HMapVerkParkplatzFlaeche_XDataAppName As String = "HMapParkplatzFlaeche"

    ''' <summary>Trennzeichen in Moduleigenen String-Konvertierungen (ToString/Parse)
    ''' zur Darstellung von Gruppen ("Untertyp")</summary>
    Public Const HMapSig_Sep As String = "$"
    ''' <summary>
    ''' All group separators are the same "$".
    ''' </summary>
    Public Const HMapProf_Sep As String = "$"
    Public Const HMapCrossSectionView_Sep As String = "$"
    ''' <summary>
    ''' The block name prefix is the XData application name itself, so renaming one renames the
    ''' other.
    ''' </summary>
    Public Const HMapCrossSectionView_BlockNamePrefix As String = HMapCrossSectionView_XDataAppName
    Public Const HMapAchsStat_XDataAppName As String = "HMapAchsStat"

    Public Const HMapAsciiConfigFileName As String = "..\AsciiFormats.dat"
    Public Const HMapAsciiConfigFileNameBASE As String = "..\AsciiFormats_base.dat"

    ''' <summary>Characters that cause problems in names of HMap events like Objecttypes (visible for end user) types,
    ''' names of data (systemwide visible),
    ''' names of data modules (nesting), names of user generated processes (user or admin)
    ''' or "Properties" of those all.
    ''' Note: The BackSlash (\) may be a problem if used in folder names in the table PROCESSES
    ''' The Solidus (/) can be regarded as OK.</summary>
    Public Const DisallowedCharForNAMES As String = "\/|:;""'=*?<>"

    ''' <summary>List of rules which computers will have Valis enabled</summary>
    ''' <remarks>Rules are:
    ''' - List of "*" => Valis is always enabled
    ''' - List of computer names
    '''     => Valis is only enabled on Computers with these exact names (case-insenstitive)
    ''' - List of wildcard patterns => Valis is only enabled on computers
    ''' with this computername (case-insensitive). 
    ''' ? can be any character
    ''' * can be any string of characters, can be a single one too.
    ''' - Mixing of both unforbidden but should work as correctly expected.</remarks>
    Private Const enableValis_ComputerFilterName As String = "*"

    Public ProductDisplayNamesList As String() = {"HMap", "Autograf"}
    Public ModuleEnabled_DGM As Boolean = False
    Public ModuleEnabled_DGMV2 As Boolean = False
    Public ModuleEnabled_DGM_BC As Boolean = False
    Public ModuleEnabled_VerkehrDB As Boolean = True
    Public ModuleEnabled_SurveyCoding As Boolean = True '- Modul "Messkoder und Schemaverwaltung"
    ''' <summary>
    ''' These flags are read once, when the module is first used, so later changes to My.Settings
    ''' are not seen until restart.
    ''' </summary>
    Public ModuleEnable_Valis As Boolean = Valis_EnableVerify()

    Public ModuleEnable_AutoGraf As Boolean = Autograf_EnableVerify()

    Private Function Valis_EnableVerify() As Boolean
        Dim ret As Boolean = False

        ' A filter of "*" or blank lets the user setting alone decide; a real filter only
        ' restricts, since a matching machine still needs the setting turned on.
        If enableValis_ComputerFilterName = "*" OrElse String.IsNullOrWhiteSpace(enableValis_ComputerFilterName) Then
            ret = My.Settings.ModuleUse_Valis
        Else
            ' Only the machine name is upper-cased; the filter pattern is used exactly as written,
            ' with ? matching one character and * any run.
            If My.Computer.Name.ToUpper Like enableValis_ComputerFilterName Then
                ret = My.Settings.ModuleUse_Valis
            Else
                ret = False
            End If
        End If

        Return ret

    End Function
    Private Function Autograf_EnableVerify() As Boolean
        Dim ret As Boolean = False
        ret = My.Settings.ModuleUse_Autograf
        Return ret
    End Function

    ''' <summary>
    ''' Module fields are initialized in textual order, so this call runs before the two fields
    ''' below get their initial values.
    ''' </summary>
    Public ModuleEnable_CrossSectionView As Boolean = CrossSectionView_EnableVerify()

    Private pCrossSectionViewEnabled_Value As Boolean = My.Settings.HMapCrossSectionView_Enabled
    Private pCrossSectionViewEnabled_Verified As Boolean = False
    ''' <summary>
    ''' A machine name containing DEVHOST switches the view on even when the setting is off. The
    ''' Verified flag keeps the result from being computed more than once.
    ''' </summary>
    Private Function CrossSectionView_EnableVerify() As Boolean
        If Not pCrossSectionViewEnabled_Verified Then
            pCrossSectionViewEnabled_Value = My.Settings.HMapCrossSectionView_Enabled _
                        Or System.Environment.MachineName.ToUpper Like "*DEVHOST*"
            pCrossSectionViewEnabled_Verified = True
        End If
        Return pCrossSectionViewEnabled_Value
    End Function
End Module
