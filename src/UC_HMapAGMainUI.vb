Imports TORTERIO.HMap.HMapClassesAG

''' <summary>
''' Autograf palette: the Autograf actions (classes of HMapClassesAG derived from HMapClassBaseAG)
''' are listed in the combo; the chosen action shows its settings in PGMain and "Start / OK" runs it
''' through HMapClassBaseAG.startCommandGlobal. The grid also shows the selected HMap objects
''' (HMapSelection sets SelectedObject(s)); Start then runs the action of the object's type.
''' </summary>
Public Class UC_HMapAGMainUI

    ''' <summary>Tab name of this palette in the palette set.</summary>
    Public Shared ReadOnly PaletteName As String = "Autograf"

    Private pActions As New List(Of HMapClassBaseAG)
    ' True while the grid shows the drawing selection (set through SelectedObject(s)), so edits are
    ' written back to the drawing objects.
    Private pShowsSelection As Boolean = False

    Public Sub New()
        InitializeComponent()
        fillActions()
        ' The symbol library of the actions; the HMap palette reads it only when its tab is first shown.
        HMapSymbols.InitSymbols()
    End Sub

    ''' <summary>
    ''' One instance of every action class (top level classes of HMapClassesAG with a constructor
    ''' (PropertyGrid, TextBox, ValueSource)), called "from the menu", bound to this grid.
    ''' </summary>
    Private Sub fillActions()
        For Each t As Type In GetType(HMapClassesAG).GetNestedTypes().OrderBy(Function(x) x.Name)
            If t.IsAbstract OrElse Not t.IsSubclassOf(GetType(HMapClassBaseAG)) Then Continue For
            Dim ctor As Reflection.ConstructorInfo = t.GetConstructor({GetType(PropertyGrid).MakeByRefType, GetType(TextBox).MakeByRefType, GetType(ValueSource)})
            If ctor Is Nothing Then Continue For
            Try
                Dim act As HMapClassBaseAG = CType(ctor.Invoke(New Object() {PGMain, TXT_Command, ValueSource.FromMenu}), HMapClassBaseAG)
                pActions.Add(act)
                COMB_Actions.Items.Add(act.pCommandName & "  (" & t.Name & ")")
            Catch ex As System.Exception
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Autograf-Aktion " & t.Name & " nicht verfügbar", ex)
            End Try
        Next
        TXT_Command.Text = TXT_Command.Tag.ToString
    End Sub

    Private Sub COMB_Actions_SelectedIndexChanged(sender As Object, e As EventArgs) Handles COMB_Actions.SelectedIndexChanged
        If COMB_Actions.SelectedIndex < 0 Then Exit Sub
        pShowsSelection = False
        Try
            pActions(COMB_Actions.SelectedIndex).setPropertyGridContent(False)
        Catch ex As System.Exception
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler beim Anzeigen der Aktion", ex)
        End Try
    End Sub

    Private Sub CMD_Start_Click(sender As Object, e As EventArgs) Handles CMD_Start.Click
        Try
            HMapClassBaseAG.startCommandGlobal(PGMain, TXT_Command)
        Catch ex As System.Exception
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler beim Start der Aktion", ex, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Failure, True)
        End Try
    End Sub

    Private Sub PGMain_PropertyValueChanged(s As Object, e As PropertyValueChangedEventArgs) Handles PGMain.PropertyValueChanged
        ' Settings of an action save themselves in their setters; drawing objects are written back.
        If pShowsSelection Then HMapSelection.PGPropertyValueChanged(PGMain)
    End Sub

    Private Sub PGMain_SelectedObjectsChanged(sender As Object, e As EventArgs) Handles PGMain.SelectedObjectsChanged
        HMapSelection.PGSelectedObjectsChanged(PGMain)
    End Sub

    ''' <summary>The drawing selection to show; Nothing shows the chosen action's settings again.</summary>
    Public Property SelectedObject As Object
        Get
            Return PGMain.SelectedObject
        End Get
        Set(value As Object)
            If value Is Nothing Then
                showActionAgain()
            Else
                pShowsSelection = True
                PGMain.SelectedObject = value
            End If
        End Set
    End Property

    Public Property SelectedObjects As Object()
        Get
            Return PGMain.SelectedObjects
        End Get
        Set(value As Object())
            If value Is Nothing OrElse value.Length = 0 Then
                showActionAgain()
            Else
                pShowsSelection = True
                PGMain.SelectedObjects = value
            End If
        End Set
    End Property

    Private Sub showActionAgain()
        pShowsSelection = False
        If COMB_Actions.SelectedIndex >= 0 Then
            COMB_Actions_SelectedIndexChanged(COMB_Actions, EventArgs.Empty)
        Else
            PGMain.SelectedObject = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Disposes the control. It must not be used afterwards.
    ''' </summary>
    Public Sub myFinalize()
        MyBase.Dispose()
    End Sub

End Class
