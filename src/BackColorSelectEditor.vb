Imports System.ComponentModel
Imports System.Drawing.Design

'//
'//The designer editor of the colour sets (BackColorInfo and its siblings):
'//the "..." of the property opens a dialog that edits a copy of the set.
'//OK hands the copy back to the property, Cancel leaves the set as it was.
'//
Public Class BackColorSelectEditor
    Inherits UITypeEditor

    Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
        Return UITypeEditorEditStyle.Modal
    End Function

    Public Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As Object) As Object
        Dim infoCopy As New clsBackColorInfo
        infoCopy.CopyFrom(value)

        Using frmEdit As New Form
            Dim gridInfo As New PropertyGrid
            Dim btnOK As New Button
            Dim btnCancel As New Button

            frmEdit.Text = "BackColorInfo"
            frmEdit.ClientSize = New Size(300, 260)
            frmEdit.FormBorderStyle = FormBorderStyle.FixedDialog
            frmEdit.StartPosition = FormStartPosition.CenterParent

            gridInfo.SetBounds(5, 5, 290, 215)
            gridInfo.ToolbarVisible = False
            gridInfo.SelectedObject = infoCopy

            btnOK.Text = "OK"
            btnOK.DialogResult = DialogResult.OK
            btnOK.SetBounds(130, 228, 75, 25)
            btnCancel.Text = "Cancel"
            btnCancel.DialogResult = DialogResult.Cancel
            btnCancel.SetBounds(215, 228, 75, 25)

            frmEdit.Controls.AddRange(New Control() {gridInfo, btnOK, btnCancel})
            frmEdit.AcceptButton = btnOK
            frmEdit.CancelButton = btnCancel

            If frmEdit.ShowDialog() = DialogResult.OK Then Return infoCopy
        End Using
        Return value
    End Function

End Class
