''' <summary>
''' Lets the user set or clear the label of the active column on the main form's spreadsheet,
''' picking from dictionary fields that are not yet mapped. Load fills the drop-down from
''' tblDictionary rows whose MappedColumn is '0'. OK writes the chosen name, or an empty string, to
''' the column label, and Cancel closes with no change.
''' </summary>
Public Class frmMap

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If rbMap.Checked = True Then
            ' With no field chosen, the form stays open so the user can pick one.
            If Len(cUnmappedFields.Text) = 0 Then
                MsgBox("Select a field from the drop-down list.", MsgBoxStyle.Information, "Select a Field")
                Exit Sub
            End If

            frmMain.fpsheet.ActiveSheet.ActiveColumn.Label = cUnmappedFields.Text
            Me.Close()
        ElseIf rbClear.Checked Then
            frmMain.fpsheet.ActiveSheet.ActiveColumn.Label = ""
            Me.Close()
        End If
    End Sub

    Private Sub frmMap_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        rbMap.Checked = True
        cUnmappedFields.Items.Clear()
        ' The filter compares MappedColumn as the text '0'. Only current rows are kept, and they
        ' are unsorted.
        Dim dv As New DataView(tblDictionary, "MappedColumn = '0'", "", DataViewRowState.CurrentRows)
        If dv.Count > 0 Then
            For Each drv As DataRowView In dv
                cUnmappedFields.Items.Add(drv.Row.Item("FieldName").ToString)
            Next drv
        End If

    End Sub
End Class
