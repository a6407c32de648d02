' Replaces the maker's library TORTERIO.TORTERIOAcadConn (not available): only what the plug-in calls.
' This file: TORTERIODwgQuery, the drawing-query dialog.
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

Namespace TORTERIO.TORTERIOAcadConn

    ''' <summary>Query dialog: object type, layer, block name and attribute (tag = value) filters; the matching objects
    ''' become the current selection (pickfirst) and are counted.</summary>
    Public Class TORTERIODwgQuery

        Private pForm As Form
        Private txtType, txtLayer, txtBlock, txtTag, txtValue As TextBox
        Private chkModel As CheckBox

        Private Function newRow(ByVal f As Form, ByVal caption As String, ByVal text As String, ByVal row As Integer) As TextBox
            f.Controls.Add(New Label With {.Text = caption, .Left = 10, .Top = 12 + row * 28, .Width = 130})
            Dim tb As New TextBox With {.Text = text, .Left = 145, .Top = 10 + row * 28, .Width = 200}
            f.Controls.Add(tb)
            Return tb
        End Function

        Private Sub buildForm(ByVal layerFilter As String, ByVal blockFilter As String, ByVal modelSpaceOnly As Boolean)
            pForm = New Form With {.Text = "Zeichnungsabfrage", .FormBorderStyle = FormBorderStyle.FixedDialog, .Width = 370, .Height = 270,
                                   .MaximizeBox = False, .MinimizeBox = False, .StartPosition = FormStartPosition.CenterScreen}
            txtType = newRow(pForm, "Objekttyp (DXF, *):", "*", 0)
            txtLayer = newRow(pForm, "Layer (*):", If(String.IsNullOrEmpty(layerFilter), "*", layerFilter), 1)
            txtBlock = newRow(pForm, "Blockname (*):", If(String.IsNullOrEmpty(blockFilter), "*", blockFilter), 2)
            txtTag = newRow(pForm, "Attribut:", "", 3)
            txtValue = newRow(pForm, "Attributwert (*):", "*", 4)
            chkModel = New CheckBox With {.Text = "nur Modellbereich", .Checked = modelSpaceOnly, .Left = 145, .Top = 150, .Width = 200}
            pForm.Controls.Add(chkModel)
            Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Left = 145, .Top = 185, .Width = 95}
            Dim cancel As New Button With {.Text = "Abbrechen", .DialogResult = DialogResult.Cancel, .Left = 250, .Top = 185, .Width = 95}
            pForm.Controls.AddRange({ok, cancel})
            pForm.AcceptButton = ok
            pForm.CancelButton = cancel
        End Sub

        ''' <summary>Shows the dialog (layer/block filter preset, modelSpaceOnly preset); returns the number of objects
        ''' found and selected, 0 on cancel. The two last flags are accepted as the caller passes them.</summary>
        Public Function showDialog(ByVal doc As Document, ByVal layerFilter As String, ByVal blockFilter As String, ByVal modelSpaceOnly As Boolean,
                                   Optional ByVal flag5 As Boolean = False, Optional ByVal flag6 As Boolean = False) As Integer
            If doc Is Nothing Then Return 0
            buildForm(layerFilter, blockFilter, modelSpaceOnly)
            If Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(pForm) <> DialogResult.OK Then Return 0
            Dim ed As Editor = doc.Editor
            Dim types As String = txtType.Text.Trim
            If txtBlock.Text.Trim <> "*" AndAlso txtBlock.Text.Trim <> "" Then types = "INSERT"
            Dim ss As SelectionSet
            If types = "INSERT" Then
                ss = TORTERIOAcTools.getSelectionSet_ByBlockNames(ed, If(txtBlock.Text.Trim = "", "*", txtBlock.Text.Trim), txtLayer.Text.Trim, chkModel.Checked, False, "")
            Else
                ss = TORTERIOAcTools.getSelectionSet_ByObjectType(ed, types, txtLayer.Text.Trim, chkModel.Checked, False, "")
            End If
            If ss Is Nothing Then Return 0
            Dim ids As New List(Of ObjectId)
            Dim tag As String = txtTag.Text.Trim
            Using tr As Transaction = doc.TransactionManager.StartTransaction()
                For Each id As ObjectId In ss.GetObjectIds
                    If tag <> "" Then
                        Dim br As BlockReference = TryCast(tr.GetObject(id, OpenMode.ForRead), BlockReference)
                        If br Is Nothing Then Continue For
                        Dim ar As AttributeReference = TORTERIOAcTools.BlockRefGetAttRefLike(tr, br.AttributeCollection, tag)
                        If ar Is Nothing OrElse Not ar.TextString.ToUpper Like txtValue.Text.Trim.ToUpper Then Continue For
                    End If
                    ids.Add(id)
                Next
                tr.Commit()
            End Using
            If ids.Count > 0 Then ed.SetImpliedSelection(ids.ToArray)
            Return ids.Count
        End Function

        Public Sub myFinalize()
            If pForm IsNot Nothing Then pForm.Dispose()
            pForm = Nothing
        End Sub

    End Class

End Namespace
