' Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.DatabaseServices: HostApplicationServices, SymbolUtilityServices): only what the plug-in calls, working in memory.
Imports Autodesk.AutoCAD.Runtime

Namespace Autodesk.AutoCAD.DatabaseServices

    ''' <summary>The host's services; the stand-in host is plain "AutoCAD", or "AutoCAD Civil 3D" once the Civil 3D
    ''' stand-in (CivilStandIn, the vertical product's part) is loaded.</summary>
    Public Class HostApplicationServices
        Inherits RXObject

        Private Shared ReadOnly s_current As New HostApplicationServices()

        Protected Sub New()
        End Sub

        Public Shared ReadOnly Property Current As HostApplicationServices
            Get
                Return s_current
            End Get
        End Property

        ''' <summary>The database commands work on (the host sets it to the active document's).</summary>
        Public Shared Property WorkingDatabase As Database

        Public ReadOnly Property Product As String
            Get
                If AppDomain.CurrentDomain.GetAssemblies().Any(Function(a) a.GetName().Name = "CivilStandIn") Then Return "AutoCAD Civil 3D"
                Return "AutoCAD"
            End Get
        End Property

        ''' <summary>Registry key of the product under HKEY_LOCAL_MACHINE, as AutoCAD names it (release R24.3, English).</summary>
        Public ReadOnly Property MachineRegistryProductRootKey As String
            Get
                Return "SOFTWARE\Autodesk\AutoCAD\R24.3\ACAD-7101:409"
            End Get
        End Property

    End Class

    Public NotInheritable Class SymbolUtilityServices

        Private Sub New()
        End Sub

        Public Shared Function GetBlockModelSpaceId(ByVal db As Database) As ObjectId
            If db Is Nothing Then Throw New Exception(ErrorStatus.NullObjectId)
            Return db.BlockTableInternal.Find(BlockTableRecord.ModelSpace, False)
        End Function

        Friend Shared Function GetBlockModelSpaceIdOrNull(ByVal db As Database) As ObjectId
            If db.BlockTableId.IsNull Then Return ObjectId.Null
            Return db.BlockTableInternal.Find(BlockTableRecord.ModelSpace, False)
        End Function

        ''' <summary>AutoCAD's rule for symbol names: not empty, at most 255 characters, none of &lt;&gt;/\":;?*|,=` (| only when allowed).</summary>
        Friend Shared Sub ValidateSymbolName(ByVal name As String, ByVal allowVerticalBar As Boolean)
            If String.IsNullOrEmpty(name) OrElse name.Length > 255 Then Throw New Exception(ErrorStatus.InvalidInput)
            For Each c In name
                If "<>/\"":;?,=`".IndexOf(c) >= 0 OrElse (c = "|"c AndAlso Not allowVerticalBar) OrElse (c = "*"c AndAlso Not name.StartsWith("*")) Then
                    Throw New Exception(ErrorStatus.InvalidInput)
                End If
            Next
        End Sub

    End Class

End Namespace
