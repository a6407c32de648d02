' Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.Runtime): only what the plug-in calls, working in memory.
Namespace Autodesk.AutoCAD.Runtime

    ''' <summary>Marks a method as an AutoCAD command; the host registers it under GlobalName (case-insensitive).</summary>
    <AttributeUsage(AttributeTargets.Method, AllowMultiple:=True)>
    Public NotInheritable Class CommandMethodAttribute : Inherits System.Attribute
        Private ReadOnly m_name As String
        Private ReadOnly m_flags As CommandFlags

        Public Sub New(ByVal globalName As String)
            Me.New(globalName, CommandFlags.Modal)
        End Sub

        Public Sub New(ByVal globalName As String, ByVal flags As CommandFlags)
            m_name = globalName : m_flags = flags
        End Sub

        Public ReadOnly Property GlobalName As String
            Get
                Return m_name
            End Get
        End Property

        Public ReadOnly Property Flags As CommandFlags
            Get
                Return m_flags
            End Get
        End Property
    End Class

    ''' <summary>Marks a function as a LISP function (called as "(Name args…)").</summary>
    <AttributeUsage(AttributeTargets.Method, AllowMultiple:=True)>
    Public NotInheritable Class LispFunctionAttribute : Inherits System.Attribute
        Private ReadOnly m_name As String

        Public Sub New(ByVal globalName As String)
            m_name = globalName
        End Sub

        Public ReadOnly Property GlobalName As String
            Get
                Return m_name
            End Get
        End Property
    End Class

    ''' <summary>Initialize is called when the host loads the assembly, Terminate when the host shuts down.</summary>
    Public Interface IExtensionApplication
        Sub Initialize()
        Sub Terminate()
    End Interface

    <Flags>
    Public Enum CommandFlags
        Modal = 0
        Transparent = 1
        UsePickSet = 2
        Redraw = 4
        NoPaperSpace = &H40
        NoOem = &H100
        Session = &H200000
        Interruptible = &H400000
        NoBlockEditor = &H2000000
    End Enum

    ''' <summary>Type codes of LISP values in a ResultBuffer.</summary>
    Public Enum LispDataType
        Nil = 5019
    End Enum

End Namespace
