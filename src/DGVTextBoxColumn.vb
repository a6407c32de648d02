' Builds a DataGridView text column bound to a DataColumn, using the column name as both header
' and data property. It also gives the column a default cell style with a light gray background,
' cloned from the base style on first read and kept in pCellStyle.
Imports System.Drawing
Imports System.Windows.Forms

Public Class DGVTextBoxColumn
    Inherits System.Windows.Forms.DataGridViewTextBoxColumn
    Private pHasArr As Boolean = Nothing
    Private pCellStyle As DataGridViewCellStyle = Nothing

    Public Sub New(ByRef Col As System.Data.DataColumn)
        Me.HeaderText = Col.ColumnName
        Me.DataPropertyName = Col.ColumnName
        If (Col.DataType.IsArray) Then pHasArr = True
        ' Reading the overridden DefaultCellStyle here creates the gray clone and also hands it to
        ' the base column.
        MyBase.DefaultCellStyle = DefaultCellStyle
    End Sub

    Public Overrides Property CellTemplate() As System.Windows.Forms.DataGridViewCell
        Get
            Return MyBase.CellTemplate
        End Get

        Set(ByVal value As System.Windows.Forms.DataGridViewCell)
            MyBase.CellTemplate = value
        End Set
    End Property

    Public Overrides Property DefaultCellStyle() As System.Windows.Forms.DataGridViewCellStyle
        Get
            If (pCellStyle Is Nothing) Then
                pCellStyle = MyBase.DefaultCellStyle.Clone
                pCellStyle.BackColor = Color.LightGray
            End If

            Return pCellStyle

        End Get
        Set(ByVal value As System.Windows.Forms.DataGridViewCellStyle)
            pCellStyle = value
        End Set
    End Property

End Class
