' Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.Runtime base types): only what the plug-in calls, working in memory.
Namespace Autodesk.AutoCAD.Runtime

    ''' <summary>Base of every wrapped AutoCAD object: Dispose once, then IsDisposed.</summary>
    Public MustInherit Class DisposableWrapper
        Implements IDisposable

        Private m_disposed As Boolean

        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return m_disposed
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            If m_disposed Then Return
            Dispose(True)
            m_disposed = True
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Empty in this stub, because nothing unmanaged is held. AutoCAD's wrapper releases the
        ''' native object here, so disposing a stub object frees nothing.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        End Sub

    End Class

    Public MustInherit Class RXObject
        Inherits DisposableWrapper

        Public Overridable Function GetRXClass() As RXClass
            Return RXClass.GetClass(Me.GetType())
        End Function

    End Class

    ''' <summary>Runtime class of a .NET type: Name "AcDbLine", DxfName "LINE" (from the DxfClass attribute).</summary>
    Public NotInheritable Class RXClass
        Inherits RXObject

        Private Shared ReadOnly s_classes As New Dictionary(Of Type, RXClass)
        Private ReadOnly m_type As Type
        Private ReadOnly m_name As String
        Private ReadOnly m_dxfName As String

        Private Sub New(ByVal t As Type)
            m_type = t
            Dim a = CType(Attribute.GetCustomAttribute(t, GetType(Autodesk.AutoCAD.DatabaseServices.DxfClassAttribute), False), Autodesk.AutoCAD.DatabaseServices.DxfClassAttribute)
            If a IsNot Nothing Then
                m_dxfName = a.DxfName
                m_name = If(a.ClassName, "AcDb" & t.Name)
            Else
                m_dxfName = ""
                ' In this stub, Name and DxfName come from the .NET type and the DxfClass
                ' attribute. AutoCAD takes them from the native class registered for the wrapper.
                m_name = If(t.Namespace = "Autodesk.AutoCAD.DatabaseServices", "AcDb" & t.Name, t.Name)
            End If
        End Sub

        Public Shared Function GetClass(ByVal t As Type) As RXClass
            SyncLock s_classes
                Dim c As RXClass = Nothing
                If Not s_classes.TryGetValue(t, c) Then
                    c = New RXClass(t)
                    s_classes(t) = c
                End If
                Return c
            End SyncLock
        End Function

        Public ReadOnly Property Name As String
            Get
                Return m_name
            End Get
        End Property

        Public ReadOnly Property DxfName As String
            Get
                Return m_dxfName
            End Get
        End Property

        Friend ReadOnly Property ClrType As Type
            Get
                Return m_type
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return m_name
        End Function

    End Class

    ''' <summary>
    ''' In this stub the values just count up from OK and differ from AutoCAD's numeric codes; only
    ''' the names match.
    ''' </summary>
    Public Enum ErrorStatus
        OK = 0
        InvalidInput
        InvalidExtents
        KeyNotFound
        DuplicateKey
        DuplicateRecordName
        WasErased
        WasOpenedForWrite
        NotInDatabase
        AlreadyInDb
        NullObjectId
        InvalidKey
        RegappIdNotFound
        FileNotFound
        BadDxfFile
        NotApplicable
        NoActiveTransactions
        WrongObjectType
        InvalidIndex
        NoDatabase
        UndefinedLineType
    End Enum

    ''' <summary>AutoCAD's exception: carries an ErrorStatus; Message is the status name as AutoCAD reports it ("eKeyNotFound").</summary>
    Public Class Exception
        Inherits System.Exception

        Private ReadOnly m_status As ErrorStatus

        Public Sub New()
            Me.New(ErrorStatus.OK)
        End Sub

        Public Sub New(ByVal status As ErrorStatus)
            MyBase.New("e" & status.ToString())
            m_status = status
        End Sub

        Public Sub New(ByVal status As ErrorStatus, ByVal message As String)
            MyBase.New(message)
            m_status = status
        End Sub

        Public ReadOnly Property ErrorStatus As ErrorStatus
            Get
                Return m_status
            End Get
        End Property

    End Class

End Namespace
