' Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.Windows): only what the plug-in calls, working in memory.
' A PaletteSet is a real WinForms window: a tool window with a TabControl, one tab per added palette.
Imports System.Drawing
Imports System.Windows.Forms

Namespace Autodesk.AutoCAD.Windows

    <Flags>
    Public Enum DockSides
        None = 0
        Left = &H1000
        Right = &H2000
    End Enum

    ''' <summary>The host's main window. The stand-in's host is a console: there is no window to give the focus to.</summary>
    Public Class Window
        Friend Sub New()
        End Sub

        Public Sub Focus()
        End Sub
    End Class

    ''' <summary>One tab of a palette set.</summary>
    Public Class Palette
        Friend ReadOnly Page As TabPage

        Friend Sub New(ByVal page As TabPage)
            Me.Page = page
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return Page.Text
            End Get
        End Property
    End Class

    Public Class PaletteActivatedEventArgs : Inherits EventArgs
        Private ReadOnly m_activated As Palette

        Public Sub New(ByVal activated As Palette)
            m_activated = activated
        End Sub

        Public ReadOnly Property Activated As Palette
            Get
                Return m_activated
            End Get
        End Property
    End Class

    Public Delegate Sub PaletteActivatedEventHandler(ByVal sender As Object, ByVal e As PaletteActivatedEventArgs)

    Public Class PaletteSet
        Implements IDisposable

        Private ReadOnly m_form As Form
        Private ReadOnly m_tabs As TabControl
        Private ReadOnly m_palettes As New List(Of Palette)
        Private m_dock As DockSides = DockSides.None
        Private m_dockEnabled As DockSides = DockSides.Left Or DockSides.Right
        Private m_floatLocation As Point = New Point(100, 100)
        Private m_floatSize As Size = New Size(300, 600)
        Private m_current As Palette
        Private m_disposed As Boolean

        Public Event PaletteActivated As PaletteActivatedEventHandler

        Public Sub New(ByVal name As String, ByVal toolId As Guid)
            m_form = New Form With {.Text = name, .FormBorderStyle = FormBorderStyle.SizableToolWindow, .ShowInTaskbar = False,
                                    .StartPosition = FormStartPosition.Manual, .Location = m_floatLocation, .Size = m_floatSize}
            m_tabs = New TabControl With {.Dock = System.Windows.Forms.DockStyle.Fill}
            m_form.Controls.Add(m_tabs)
            AddHandler m_tabs.SelectedIndexChanged, AddressOf TabChanged
            ' Closing the window hides it, as AutoCAD's close button on a palette set does.
            AddHandler m_form.FormClosing, Sub(s As Object, e As FormClosingEventArgs)
                                               If e.CloseReason = CloseReason.UserClosing AndAlso Not m_disposed Then e.Cancel = True : m_form.Hide()
                                           End Sub
        End Sub

        ''' <summary>Adds the control as a new tab.</summary>
        Public Function Add(ByVal name As String, ByVal control As Control) As Palette
            Dim page As New TabPage(name)
            control.Dock = System.Windows.Forms.DockStyle.Fill
            page.Controls.Add(control)
            Dim p As New Palette(page)
            m_palettes.Add(p)
            m_tabs.TabPages.Add(page)
            If m_current Is Nothing Then m_current = p
            Return p
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return m_palettes.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As Palette
            Get
                Return m_palettes(index)
            End Get
        End Property

        ''' <summary>Brings the palette with this index to the front.</summary>
        Public Sub Activate(ByVal index As Integer)
            If index < 0 OrElse index >= m_palettes.Count Then Throw New ArgumentOutOfRangeException(NameOf(index))
            m_activating = True
            Try
                m_tabs.SelectedIndex = index
            Finally
                m_activating = False
            End Try
            RaiseActivated(m_palettes(index))
        End Sub
        Private m_activating As Boolean

        ' A click on a tab activates its palette.
        Private Sub TabChanged(ByVal sender As Object, ByVal e As EventArgs)
            If Not m_activating AndAlso m_tabs.SelectedIndex >= 0 Then RaiseActivated(m_palettes(m_tabs.SelectedIndex))
        End Sub

        ' PaletteActivated is raised when another palette comes to the front.
        Private Sub RaiseActivated(ByVal p As Palette)
            If p Is m_current Then Return
            m_current = p
            RaiseEvent PaletteActivated(Me, New PaletteActivatedEventArgs(p))
        End Sub

        Public Property Visible As Boolean
            Get
                Return m_form.Visible
            End Get
            Set(ByVal value As Boolean)
                If value Then
                    Place()
                    m_form.Show()
                Else
                    m_form.Hide()
                End If
            End Set
        End Property

        ''' <summary>Side the window is docked to (None = floating).</summary>
        Public Property Dock As DockSides
            Get
                Return m_dock
            End Get
            Set(ByVal value As DockSides)
                If value <> DockSides.None AndAlso (value And m_dockEnabled) = 0 Then Return
                If m_dock = DockSides.None AndAlso value <> DockSides.None Then
                    m_floatLocation = m_form.Location : m_floatSize = m_form.Size
                End If
                m_dock = value
                Place()
            End Set
        End Property

        ''' <summary>Sides the window may be docked to.</summary>
        Public Property DockEnabled As DockSides
            Get
                Return m_dockEnabled
            End Get
            Set(ByVal value As DockSides)
                m_dockEnabled = value
                If m_dock <> DockSides.None AndAlso (m_dock And value) = 0 Then Dock = DockSides.None
            End Set
        End Property

        ' A docked set fills the screen's height at its side; a floating one keeps its own place and size.
        Private Sub Place()
            If m_dock = DockSides.None Then
                m_form.Location = m_floatLocation
                m_form.Size = m_floatSize
                Return
            End If
            Dim area As Rectangle = Screen.PrimaryScreen.WorkingArea
            Dim w As Integer = m_form.Width
            m_form.Bounds = New Rectangle(If(m_dock = DockSides.Left, area.Left, area.Right - w), area.Top, w, area.Height)
        End Sub

        Public Property Size As Size
            Get
                Return m_form.Size
            End Get
            Set(ByVal value As Size)
                If m_dock = DockSides.None Then m_floatSize = value
                m_form.Size = value
                If m_dock <> DockSides.None Then Place()
            End Set
        End Property

        Public Property MinimumSize As Size
            Get
                Return m_form.MinimumSize
            End Get
            Set(ByVal value As Size)
                m_form.MinimumSize = value
            End Set
        End Property

        Public Property Location As Point
            Get
                Return m_form.Location
            End Get
            Set(ByVal value As Point)
                m_floatLocation = value
                If m_dock = DockSides.None Then m_form.Location = value
            End Set
        End Property

        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return m_disposed
            End Get
        End Property

        Public Sub Close()
            m_form.Hide()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If m_disposed Then Return
            m_disposed = True
            ' The palettes' controls belong to the plug-in (it finalises them after disposing the set): they are
            ' taken out of the window first, so closing it does not dispose them.
            For Each page As TabPage In m_tabs.TabPages
                page.Controls.Clear()
            Next
            m_form.Close()
            m_form.Dispose()
        End Sub
    End Class

    ''' <summary>AutoCAD's colour picker; here the WinForms colour dialog picks a true colour.</summary>
    Public Class ColorDialog
        <Flags>
        Public Enum ColorTabs
            ACITab = 1
            TrueColorTab = 2
        End Enum

        Private m_tabs As ColorTabs = ColorTabs.ACITab Or ColorTabs.TrueColorTab

        Public Property Color As Colors.Color = Colors.Color.FromColorIndex(Colors.ColorMethod.ByLayer, 256)
        Public Property IncludeByBlockByLayer As Boolean

        Public Sub SetDialogTabs(ByVal value As ColorTabs)
            m_tabs = value
        End Sub

        ''' <summary>True when the user chose a colour (it is then in Color).</summary>
        Public Function ShowModal() As Boolean
            Using dlg As New System.Windows.Forms.ColorDialog With {.FullOpen = (m_tabs And ColorTabs.TrueColorTab) <> 0}
                If Color IsNot Nothing AndAlso Not Color.IsByLayer AndAlso Not Color.IsByBlock Then dlg.Color = Color.ColorValue
                If dlg.ShowDialog() <> DialogResult.OK Then Return False
                Color = Colors.Color.FromRgb(dlg.Color.R, dlg.Color.G, dlg.Color.B)
                Return True
            End Using
        End Function
    End Class

    ''' <summary>Receives what is dropped onto the drawing (see ApplicationServices.Application.DoDragDrop).</summary>
    Public MustInherit Class DropTarget
        Public Overridable Sub OnDrop(ByVal e As DragEventArgs)
        End Sub
    End Class

End Namespace
