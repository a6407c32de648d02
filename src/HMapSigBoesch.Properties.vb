Imports System.ComponentModel
Imports Autodesk.AutoCAD.DatabaseServices

Partial Public Class HMapObjects

    Partial Public Class HMapSigBoesch

        ''' <summary>
        ''' Count of short lines between two long lines, changed only through SigStep. Zero is
        ''' accepted; a negative value is refused with a message box and the old count is kept.
        ''' </summary>
        Protected Friend pStep As Integer = 0
        Protected Friend pLenType As LenTypes = LenTypes.constant
        ''' <summary>
        ''' Long and short line lengths start at 0. Their unit depends on the length type: mm at
        ''' plot when it is constant, or a share of the edge distance when it is the distance type.
        ''' </summary>
        Protected Friend pSigLenLong As Double = 0.0
        Protected Friend pSigLenShort As Double = 0.0

        ''' <summary>
        ''' Passes the given type straight to the base constructor.
        ''' </summary>
        Public Sub New(ByRef ParentClassType As Type)
            MyBase.New(ParentClassType)
        End Sub

        ''' <summary>
        ''' Registers the object under its own type, together with its object id and key.
        ''' </summary>
        Public Sub New(ByVal ObjID As ObjectId, ByVal Key As String)
            MyBase.New(GetType(HMapSigBoesch), ObjID, Key)
        End Sub

#Region "Properties"
        <Browsable(True)>
        <DisplayName("Berechnungsart")>
        <Description("Senkrecht, Winkelausgleich oder Abstandsausgleich der Signaturlinien")>
        <Category("HMapSig-Böschung")>
        <TypeConverter(GetType(CalcTypeConverter))>
        Public Property CalcType As Integer
            Get
                ' Any integer is stored here without a check. Only the CalcTypeConverter turns the
                ' value into a readable choice in the property grid.
                Return pCalcType
            End Get
            Set(value As Integer)
                pCalcType = value
            End Set
        End Property

        <Browsable(True)>
        <DisplayName("Abstand SignaturLinien")>
        <Description("Abstand der Signaturlinien (mm am Plot)")>
        <Category("HMapSig-Böschung")>
        Public Property SigDist As Double
            Get
                Return pSigDist
            End Get
            Set(value As Double)
                ' The distance is stored only when isPositiveValue accepts it; otherwise the
                ' previous distance stays.
                If isPositiveValue(value) Then pSigDist = value
            End Set
        End Property

        <Browsable(True)>
        <DisplayName("Länge lange Linien")>
        <Description("Länge der langen Signaturlinien (mm am Plot, oder Anteil bei Längentyp 'Abstand')")>
        <Category("HMapSig-Böschung")>
        Public Property SigLenLong As Double
            Get
                Return pSigLenLong
            End Get
            Set(value As Double)
                ' The same guard as SigDist: a rejected value leaves the earlier length in place.
                If isPositiveValue(value) Then pSigLenLong = value
            End Set
        End Property

        <Browsable(True)>
        <DisplayName("Länge kurze Linien")>
        <Description("Länge der kurzen Signaturlinien (mm am Plot, oder Anteil bei Längentyp 'Abstand')")>
        <Category("HMapSig-Böschung")>
        Public Property SigLenShort As Double
            Get
                Return pSigLenShort
            End Get
            Set(value As Double)
                If isPositiveValue(value) Then pSigLenShort = value
            End Set
        End Property

        <Browsable(True)>
        <DisplayName("Schrittweite")>
        <Description("Anzahl kurzer Linien zwischen zwei langen Linien")>
        <Category("HMapSig-Böschung")>
        Public Property SigStep As Integer
            Get
                Return pStep
            End Get
            Set(value As Integer)
                ' Zero is allowed and means that no short lines sit between the long ones.
                If value < 0 Then
                    MsgBox("Wert unzulässig, muss >= 0 sein", vbOKOnly, "HMap-Hinweis")
                    Exit Property
                End If
                pStep = value
            End Set
        End Property

        <Browsable(True)>
        <DisplayName("Längentyp")>
        <Description("Länge der Signaturlinien konstant oder nach Abstand der Kanten")>
        <Category("HMapSig-Böschung")>
        <TypeConverter(GetType(LenTypeConverter))>
        Public Property SigLenType As Integer
            Get
                ' The enum field is handed out as its integer value for the LenTypeConverter.
                Return pLenType
            End Get
            Set(value As Integer)
                ' CType maps the integer from the grid back onto the LenTypes enum.
                pLenType = CType(value, LenTypes)
            End Set
        End Property
#End Region

    End Class

End Class
