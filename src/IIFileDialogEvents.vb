''' <summary>
''' Forwards each native file-dialog and dialog-control callback to the matching DoOn method of the
''' IISaveFileDialog passed to the constructor. It holds no state besides that reference. The pfd
''' and pfdc arguments are never used; only control ids and check state are passed on.
''' </summary>
Friend Class IIFileDialogEvents
    Implements m_IFileDialog.IFileDialogEvents, m_IFileDialog.IFileDialogControlEvents

    ''' <summary>
    ''' HRESULT success code. Returned from OnFileOk it lets the dialog accept the choice, and from
    ''' OnFolderChanging it allows the folder change.
    ''' </summary>
    Private Const S_OK As UInteger = &H0
    Private _dialog As IISaveFileDialog

    Sub New(dialog As IISaveFileDialog)
        Me._dialog = dialog
    End Sub

    ' #####################################################################################################################
    ' IFileDialogEvents
    ' #####################################################################################################################

    Function OnFileOk(ByVal pfd As m_IFileDialog.IFileDialog) As UInteger Implements m_IFileDialog.IFileDialogEvents.OnFileOk

        ' Whatever DoOnFileOk does, the dialog is always told to proceed, because the return value
        ' is fixed.
        _dialog.DoOnFileOk()
        Return S_OK
    End Function

    Function OnFolderChanging(ByVal pfd As m_IFileDialog.IFileDialog, ByVal psiFolder As m_IFileDialog.IShellItem) As UInteger Implements m_IFileDialog.IFileDialogEvents.OnFolderChanging

        _dialog.DoOnFolderChanging()
        Return S_OK
    End Function

    Sub OnFolderChange(ByVal pfd As m_IFileDialog.IFileDialog) Implements m_IFileDialog.IFileDialogEvents.OnFolderChange

        _dialog.DoOnFolderChange()
    End Sub

    Sub OnSelectionChange(ByVal pfd As m_IFileDialog.IFileDialog) Implements m_IFileDialog.IFileDialogEvents.OnSelectionChange

        _dialog.DoOnSelectionChange()
    End Sub

    Sub OnShareViolation(ByVal pfd As m_IFileDialog.IFileDialog, ByVal psi As m_IFileDialog.IShellItem, <System.Runtime.InteropServices.Out()> ByRef pResponse As m_IFileDialog.FDE_SHAREVIOLATION_RESPONSE) Implements m_IFileDialog.IFileDialogEvents.OnShareViolation

        ' The out parameter is set before the wrapper runs, and the wrapper has no way to change
        ' it, so the dialog always uses its default share-violation handling.
        pResponse = m_IFileDialog.FDE_SHAREVIOLATION_RESPONSE.FDESVR_DEFAULT

        _dialog.DoOnShareViolation()
    End Sub

    Sub OnTypeChange(ByVal pfd As m_IFileDialog.IFileDialog) Implements m_IFileDialog.IFileDialogEvents.OnTypeChange

        _dialog.DoOnTypeChange()
    End Sub

    Sub OnOverwrite(ByVal pfd As m_IFileDialog.IFileDialog, ByVal psi As m_IFileDialog.IShellItem, <System.Runtime.InteropServices.Out()> ByRef pResponse As m_IFileDialog.FDE_OVERWRITE_RESPONSE) Implements m_IFileDialog.IFileDialogEvents.OnOverwrite

        ' As with share violations, the default overwrite response is fixed here. Any overwrite
        ' prompt therefore comes from the dialog's own options, not from the wrapper.
        pResponse = m_IFileDialog.FDE_OVERWRITE_RESPONSE.FDEOR_DEFAULT

        _dialog.DoOnOverwrite()
    End Sub

    ' #####################################################################################################################
    ' IFileDialogControlEvents
    ' #####################################################################################################################

    Public Sub OnItemSelected(pfdc As m_IFileDialog.IFileDialogCustomize, dwIDCtl As Integer, dwIDItem As Integer) Implements m_IFileDialog.IFileDialogControlEvents.OnItemSelected

        ' Control and item ids are passed through unchanged, so they must match the ids the
        ' wrapper used when it added its custom controls.
        _dialog.DoOnItemSelected(dwIDCtl, dwIDItem)
    End Sub

    Public Sub OnButtonClicked(pfdc As m_IFileDialog.IFileDialogCustomize, dwIDCtl As Integer) Implements m_IFileDialog.IFileDialogControlEvents.OnButtonClicked

        _dialog.DoOnButtonClicked(dwIDCtl)
    End Sub

    Public Sub OnCheckButtonToggled(pfdc As m_IFileDialog.IFileDialogCustomize, dwIDCtl As Integer, bChecked As Boolean) Implements m_IFileDialog.IFileDialogControlEvents.OnCheckButtonToggled

        _dialog.DoOnCheckButtonToggled(dwIDCtl, bChecked)
    End Sub

    Public Sub OnControlActivating(pfdc As m_IFileDialog.IFileDialogCustomize, dwIDCtl As Integer) Implements m_IFileDialog.IFileDialogControlEvents.OnControlActivating

        _dialog.DoOnControlActivating(dwIDCtl)
    End Sub

End Class
