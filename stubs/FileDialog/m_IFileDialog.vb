Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' Stands in for the Windows shell's file dialog COM objects (IFileDialog, IFileDialogCustomize,
''' IShellItem, the FileSaveDialog and FileOpenDialog classes and their events) that
''' IISaveFileDialog, IIFileDialogEvents and ISelectFolderDialog use. Show opens a plain Windows
''' Forms save dialog with the file name, file types, title and custom controls it was given.
''' Results are HRESULTs: S_OK (0) or a failure code.
''' </summary>
Public Module m_IFileDialog

    Private Const S_OK As UInteger = 0
    Private Const E_NOTIMPL As UInteger = &H80004001UI
    Private Const E_UNEXPECTED As UInteger = &H8000FFFFUI
    ''' <summary>
    ''' HRESULT_FROM_WIN32(ERROR_CANCELLED), what Show returns when the user cancels.
    ''' </summary>
    Private Const E_CANCELLED As UInteger = &H800704C7UI

    Public Enum FOS As UInteger
        FOS_OVERWRITEPROMPT = &H2
        FOS_NOCHANGEDIR = &H8
        FOS_PICKFOLDERS = &H20
        FOS_FORCEFILESYSTEM = &H40
        FOS_NOVALIDATE = &H100
        FOS_PATHMUSTEXIST = &H800
        FOS_NOTESTFILECREATE = &H10000
        FOS_DONTADDTORECENT = &H2000000
    End Enum

    Public Enum SIGDN As UInteger
        SIGDN_FILESYSPATH = &H80058000UI
    End Enum

    Public Enum FDE_OVERWRITE_RESPONSE
        FDEOR_DEFAULT = 0
    End Enum

    Public Enum FDE_SHAREVIOLATION_RESPONSE
        FDESVR_DEFAULT = 0
    End Enum

    ''' <summary>
    ''' One entry of the file type list: display name and pattern, e.g. "GIF Files" and "*.gif".
    ''' </summary>
    Public Structure COMDLG_FILTERSPEC
        Public pszName As String
        Public pszSpec As String
    End Structure

    Public Interface IShellItem
        Function GetDisplayName(ByVal sigdnName As UInteger, ByRef ppszName As IntPtr) As UInteger
    End Interface

    Public Interface IFileDialog
        Function Show(ByVal parent As IntPtr) As UInteger
        Function SetFileTypes(ByVal cFileTypes As UInteger, ByVal rgFilterSpec() As COMDLG_FILTERSPEC) As UInteger
        Function SetFileTypeIndex(ByVal iFileType As UInteger) As UInteger
        Function Advise(ByVal pfde As IFileDialogEvents, ByRef pdwCookie As UInteger) As UInteger
        Function Unadvise(ByVal dwCookie As UInteger) As UInteger
        Function SetOptions(ByVal fos As UInteger) As UInteger
        Function GetOptions(ByRef pfos As UInteger) As UInteger
        Function SetDefaultFolder(ByVal psi As IShellItem) As UInteger
        Function SetFolder(ByVal psi As IShellItem) As UInteger
        Function SetFileName(ByVal pszName As String) As UInteger
        Function SetTitle(ByVal pszTitle As String) As UInteger
        Function GetResult(ByRef ppsi As IShellItem) As UInteger
        Function SetDefaultExtension(ByVal pszDefaultExtension As String) As UInteger
    End Interface

    Public Interface IFileDialogCustomize
        Function EnableOpenDropDown(ByVal dwIDCtl As Integer) As UInteger
        Function AddMenu(ByVal dwIDCtl As Integer, ByVal pszLabel As String) As UInteger
        Function AddPushButton(ByVal dwIDCtl As Integer, ByVal pszLabel As String) As UInteger
        Function AddComboBox(ByVal dwIDCtl As Integer) As UInteger
        Function AddRadioButtonList(ByVal dwIDCtl As Integer) As UInteger
        Function AddCheckButton(ByVal dwIDCtl As Integer, ByVal pszLabel As String, ByVal bChecked As Boolean) As UInteger
        Function AddEditBox(ByVal dwIDCtl As Integer, ByVal pszText As String) As UInteger
        Function AddSeparator(ByVal dwIDCtl As Integer) As UInteger
        Function AddText(ByVal dwIDCtl As Integer, ByVal pszText As String) As UInteger
        Function SetControlLabel(ByVal dwIDCtl As Integer, ByVal pszLabel As String) As UInteger
        Function GetControlState(ByVal dwIDCtl As Integer, ByRef pdwState As Integer) As UInteger
        Function SetControlState(ByVal dwIDCtl As Integer, ByVal dwState As Integer) As UInteger
        Function GetEditBoxText(ByVal dwIDCtl As Integer, ByRef ppszText As IntPtr) As UInteger
        Function SetEditBoxText(ByVal dwIDCtl As Integer, ByVal pszText As String) As UInteger
        Function GetCheckButtonState(ByVal dwIDCtl As Integer, ByRef pbChecked As Boolean) As UInteger
        Function SetCheckButtonState(ByVal dwIDCtl As Integer, ByVal bChecked As Boolean) As UInteger
        Function AddControlItem(ByVal dwIDCtl As Integer, ByVal dwIDItem As Integer, ByVal pszLabel As String) As UInteger
        Function RemoveControlItem(ByVal dwIDCtl As Integer, ByVal dwIDItem As Integer) As UInteger
        Function RemoveAllControlItems(ByVal dwIDCtl As Integer) As UInteger
        Function GetControlItemState(ByVal dwIDCtl As Integer, ByVal dwIDItem As Integer, ByRef pdwState As Integer) As UInteger
        Function SetControlItemState(ByVal dwIDCtl As Integer, ByVal dwIDItem As Integer, ByVal dwState As Integer) As UInteger
        Function GetSelectedControlItem(ByVal dwIDCtl As Integer, ByRef pdwIDItem As Integer) As UInteger
        Function SetSelectedControlItem(ByVal dwIDCtl As Integer, ByVal dwIDItem As Integer) As UInteger
        Function StartVisualGroup(ByVal dwIDCtl As Integer, ByVal pszLabel As String) As UInteger
        Function EndVisualGroup() As UInteger
        Function MakeProminent(ByVal dwIDCtl As Integer) As UInteger
    End Interface

    Public Interface IFileDialogEvents
        Function OnFileOk(ByVal pfd As IFileDialog) As UInteger
        Function OnFolderChanging(ByVal pfd As IFileDialog, ByVal psiFolder As IShellItem) As UInteger
        Sub OnFolderChange(ByVal pfd As IFileDialog)
        Sub OnSelectionChange(ByVal pfd As IFileDialog)
        Sub OnShareViolation(ByVal pfd As IFileDialog, ByVal psi As IShellItem, <Out()> ByRef pResponse As FDE_SHAREVIOLATION_RESPONSE)
        Sub OnTypeChange(ByVal pfd As IFileDialog)
        Sub OnOverwrite(ByVal pfd As IFileDialog, ByVal psi As IShellItem, <Out()> ByRef pResponse As FDE_OVERWRITE_RESPONSE)
    End Interface

    Public Interface IFileDialogControlEvents
        Sub OnItemSelected(ByVal pfdc As IFileDialogCustomize, ByVal dwIDCtl As Integer, ByVal dwIDItem As Integer)
        Sub OnButtonClicked(ByVal pfdc As IFileDialogCustomize, ByVal dwIDCtl As Integer)
        Sub OnCheckButtonToggled(ByVal pfdc As IFileDialogCustomize, ByVal dwIDCtl As Integer, ByVal bChecked As Boolean)
        Sub OnControlActivating(ByVal pfdc As IFileDialogCustomize, ByVal dwIDCtl As Integer)
    End Interface

    ''' <summary>
    ''' A chosen file; every display name form gives its full path.
    ''' </summary>
    Private Class ShellItem
        Implements IShellItem

        Private ReadOnly path As String

        Sub New(path As String)
            Me.path = path
        End Sub

        ''' <summary>
        ''' The caller frees the string with FreeCoTaskMem and reads it with PtrToStringAuto,
        ''' which reads the platform's default width (UTF-16 on Windows, 8-bit under Mono on
        ''' Linux), so it is written the same way.
        ''' </summary>
        Public Function GetDisplayName(sigdnName As UInteger, ByRef ppszName As IntPtr) As UInteger Implements IShellItem.GetDisplayName
            ppszName = Marshal.StringToCoTaskMemAuto(path)
            Return S_OK
        End Function
    End Class

    ''' <summary>
    ''' The shell's FileSaveDialog object. Custom controls live in customControls (texts as Labels,
    ''' edit boxes as TextBoxes, each named by its control id, a visual group as a row holding its
    ''' label and the controls added until EndVisualGroup); Show lends that panel to the form.
    ''' </summary>
    Public Class FileSaveDialogRCW
        Implements IFileDialog, IFileDialogCustomize

        ''' <summary>
        ''' The Windows defaults of a save dialog: overwrite prompt, no change of directory, path
        ''' must exist, no read-only result. Of the options only the overwrite prompt is acted on.
        ''' </summary>
        Friend options As UInteger = &H880AUI
        Friend fileTypes() As COMDLG_FILTERSPEC = {}
        Friend fileTypeIndex As UInteger = 1
        Friend fileName As String = ""
        Friend defaultExtension As String
        Friend title As String = "Save As"
        Friend sink As IFileDialogEvents
        Friend result As String
        Friend ReadOnly customControls As New FlowLayoutPanel With {.FlowDirection = FlowDirection.TopDown, .WrapContents = False, .AutoSize = True}
        Private group As FlowLayoutPanel

        ''' <summary>
        ''' Shows the form modally over the window parent belongs to; S_OK once a file was chosen
        ''' (and the sink's OnFileOk accepted it), E_CANCELLED otherwise.
        ''' </summary>
        Public Function Show(parent As IntPtr) As UInteger Implements IFileDialog.Show
            Using form As New FileDialogForm(Me)
                Dim answer As DialogResult = form.ShowDialog(Control.FromHandle(parent))
                ' Taken back undisposed, so the edit boxes keep their text for another Show.
                customControls.Parent = Nothing
                Return If(answer = DialogResult.OK, S_OK, E_CANCELLED)
            End Using
        End Function

        Public Function SetFileTypes(cFileTypes As UInteger, rgFilterSpec() As COMDLG_FILTERSPEC) As UInteger Implements IFileDialog.SetFileTypes
            fileTypes = rgFilterSpec.Take(CInt(cFileTypes)).ToArray()
            Return S_OK
        End Function

        Public Function SetFileTypeIndex(iFileType As UInteger) As UInteger Implements IFileDialog.SetFileTypeIndex
            fileTypeIndex = iFileType
            Return S_OK
        End Function

        ''' <summary>
        ''' One sink at a time; the cookie is always 1.
        ''' </summary>
        Public Function Advise(pfde As IFileDialogEvents, ByRef pdwCookie As UInteger) As UInteger Implements IFileDialog.Advise
            sink = pfde
            pdwCookie = 1
            Return S_OK
        End Function

        Public Function Unadvise(dwCookie As UInteger) As UInteger Implements IFileDialog.Unadvise
            sink = Nothing
            Return S_OK
        End Function

        Public Function SetOptions(fos As UInteger) As UInteger Implements IFileDialog.SetOptions
            options = fos
            Return S_OK
        End Function

        Public Function GetOptions(ByRef pfos As UInteger) As UInteger Implements IFileDialog.GetOptions
            pfos = options
            Return S_OK
        End Function

        ''' <summary>
        ''' Folders come only from SHCreateItemFromParsingName, which the stand-in shell32 never
        ''' turns into an item, so these two are not reached.
        ''' </summary>
        Public Function SetFolder(psi As IShellItem) As UInteger Implements IFileDialog.SetFolder, IFileDialog.SetDefaultFolder
            Return E_NOTIMPL
        End Function

        Public Function SetFileName(pszName As String) As UInteger Implements IFileDialog.SetFileName
            fileName = pszName
            Return S_OK
        End Function

        Public Function SetTitle(pszTitle As String) As UInteger Implements IFileDialog.SetTitle
            title = pszTitle
            Return S_OK
        End Function

        Public Function SetDefaultExtension(pszDefaultExtension As String) As UInteger Implements IFileDialog.SetDefaultExtension
            defaultExtension = pszDefaultExtension
            Return S_OK
        End Function

        ''' <summary>
        ''' The file chosen by the last Show that ended with OK; E_UNEXPECTED before that.
        ''' </summary>
        Public Function GetResult(ByRef ppsi As IShellItem) As UInteger Implements IFileDialog.GetResult
            If result Is Nothing Then Return E_UNEXPECTED
            ppsi = New ShellItem(result)
            Return S_OK
        End Function

        ''' <summary>
        ''' Controls added from here to EndVisualGroup go into one row, after pszLabel.
        ''' </summary>
        Public Function StartVisualGroup(dwIDCtl As Integer, pszLabel As String) As UInteger Implements IFileDialogCustomize.StartVisualGroup
            group = New FlowLayoutPanel With {.Name = CStr(dwIDCtl), .WrapContents = False, .AutoSize = True}
            customControls.Controls.Add(group)
            If pszLabel <> "" Then AddText(-1, pszLabel)
            Return S_OK
        End Function

        Public Function EndVisualGroup() As UInteger Implements IFileDialogCustomize.EndVisualGroup
            group = Nothing
            Return S_OK
        End Function

        Public Function AddText(dwIDCtl As Integer, pszText As String) As UInteger Implements IFileDialogCustomize.AddText
            Return addControl(New Label With {.Name = CStr(dwIDCtl), .Text = pszText, .AutoSize = True, .Anchor = AnchorStyles.Left})
        End Function

        Public Function AddEditBox(dwIDCtl As Integer, pszText As String) As UInteger Implements IFileDialogCustomize.AddEditBox
            Return addControl(New TextBox With {.Name = CStr(dwIDCtl), .Text = pszText})
        End Function

        Private Function addControl(c As Control) As UInteger
            If group Is Nothing Then customControls.Controls.Add(c) Else group.Controls.Add(c)
            Return S_OK
        End Function

        ''' <summary>
        ''' The caller reads the text with PtrToStringUni and frees it with FreeCoTaskMem.
        ''' </summary>
        Public Function GetEditBoxText(dwIDCtl As Integer, ByRef ppszText As IntPtr) As UInteger Implements IFileDialogCustomize.GetEditBoxText
            Dim found = customControls.Controls.Find(CStr(dwIDCtl), True).OfType(Of TextBox)().FirstOrDefault()
            If found Is Nothing Then Return E_UNEXPECTED
            ppszText = Marshal.StringToCoTaskMemUni(found.Text)
            Return S_OK
        End Function

        ' The other customizations (menus, buttons, combo and check boxes, item lists, states)
        ' are never added by the program, so they answer E_NOTIMPL.

        Private Function notImplemented(dwIDCtl As Integer) As UInteger Implements IFileDialogCustomize.EnableOpenDropDown, IFileDialogCustomize.AddComboBox, IFileDialogCustomize.AddRadioButtonList, IFileDialogCustomize.AddSeparator, IFileDialogCustomize.RemoveAllControlItems, IFileDialogCustomize.MakeProminent
            Return E_NOTIMPL
        End Function

        Private Function notImplemented(dwIDCtl As Integer, text As String) As UInteger Implements IFileDialogCustomize.AddMenu, IFileDialogCustomize.AddPushButton, IFileDialogCustomize.SetControlLabel, IFileDialogCustomize.SetEditBoxText
            Return E_NOTIMPL
        End Function

        Private Function notImplemented(dwIDCtl As Integer, value As Integer) As UInteger Implements IFileDialogCustomize.SetControlState, IFileDialogCustomize.RemoveControlItem, IFileDialogCustomize.SetSelectedControlItem
            Return E_NOTIMPL
        End Function

        Private Function notImplementedOut(dwIDCtl As Integer, ByRef value As Integer) As UInteger Implements IFileDialogCustomize.GetControlState, IFileDialogCustomize.GetSelectedControlItem
            Return E_NOTIMPL
        End Function

        Private Function notImplemented(dwIDCtl As Integer, text As String, checked As Boolean) As UInteger Implements IFileDialogCustomize.AddCheckButton
            Return E_NOTIMPL
        End Function

        Private Function notImplementedOut(dwIDCtl As Integer, ByRef checked As Boolean) As UInteger Implements IFileDialogCustomize.GetCheckButtonState
            Return E_NOTIMPL
        End Function

        Private Function notImplemented(dwIDCtl As Integer, checked As Boolean) As UInteger Implements IFileDialogCustomize.SetCheckButtonState
            Return E_NOTIMPL
        End Function

        Private Function notImplemented(dwIDCtl As Integer, dwIDItem As Integer, text As String) As UInteger Implements IFileDialogCustomize.AddControlItem
            Return E_NOTIMPL
        End Function

        Private Function notImplementedOut(dwIDCtl As Integer, dwIDItem As Integer, ByRef value As Integer) As UInteger Implements IFileDialogCustomize.GetControlItemState
            Return E_NOTIMPL
        End Function

        Private Function notImplemented(dwIDCtl As Integer, dwIDItem As Integer, value As Integer) As UInteger Implements IFileDialogCustomize.SetControlItemState
            Return E_NOTIMPL
        End Function
    End Class

    ''' <summary>
    ''' The shell's FileOpenDialog object, named only by ISelectFolderDialog, which no command
    ''' reaches; it opens the same form, where a folder path can be typed.
    ''' </summary>
    Public Class FileOpenDialogRCW
        Inherits FileSaveDialogRCW
    End Class

    ''' <summary>
    ''' The form FileSaveDialogRCW.Show opens: file name, file type, the custom controls, Save and
    ''' Cancel. Save turns the name into a full path (relative to the current directory, with the
    ''' default extension added when it has none), asks before replacing an existing file when the
    ''' overwrite prompt option is set, and closes with OK once the sink's OnFileOk returns S_OK.
    ''' </summary>
    Public Class FileDialogForm
        Inherits Form

        Public ReadOnly FileNameBox As New TextBox With {.Width = 360}
        Public ReadOnly FileTypeBox As New ComboBox With {.Width = 360, .DropDownStyle = ComboBoxStyle.DropDownList}
        Public ReadOnly SaveButton As New Button With {.Text = "Save"}
        Private ReadOnly dialog As FileSaveDialogRCW

        Sub New(dialog As FileSaveDialogRCW)
            Me.dialog = dialog
            Text = dialog.title
            FormBorderStyle = FormBorderStyle.FixedDialog
            MinimizeBox = False
            MaximizeBox = False
            ShowInTaskbar = False
            StartPosition = FormStartPosition.CenterParent
            AutoSize = True
            AutoSizeMode = AutoSizeMode.GrowAndShrink

            FileNameBox.Text = dialog.fileName
            For Each spec In dialog.fileTypes
                FileTypeBox.Items.Add(spec.pszName)
            Next
            If dialog.fileTypeIndex >= 1 AndAlso dialog.fileTypeIndex <= FileTypeBox.Items.Count Then FileTypeBox.SelectedIndex = CInt(dialog.fileTypeIndex) - 1

            Dim cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}
            Dim buttons As New FlowLayoutPanel With {.AutoSize = True}
            buttons.Controls.AddRange({SaveButton, cancel})
            Dim rows As New FlowLayoutPanel With {.FlowDirection = FlowDirection.TopDown, .WrapContents = False, .AutoSize = True, .Padding = New Padding(8)}
            rows.Controls.AddRange({New Label With {.Text = "File name:", .AutoSize = True}, FileNameBox,
                                    New Label With {.Text = "Save as type:", .AutoSize = True}, FileTypeBox,
                                    dialog.customControls, buttons})
            Controls.Add(rows)
            AcceptButton = SaveButton
            CancelButton = cancel
            AddHandler SaveButton.Click, AddressOf save
        End Sub

        Private Sub save(sender As Object, e As EventArgs)
            If FileNameBox.Text.Trim() = "" Then Exit Sub
            Dim file As String = Path.GetFullPath(FileNameBox.Text.Trim())
            If Path.GetExtension(file) = "" AndAlso Not String.IsNullOrEmpty(dialog.defaultExtension) Then file &= "." & dialog.defaultExtension
            If (dialog.options And FOS.FOS_OVERWRITEPROMPT) <> 0 AndAlso IO.File.Exists(file) AndAlso
                MessageBox.Show(Me, file & " already exists." & vbCrLf & "Do you want to replace it?", Text, MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.Yes Then Exit Sub
            dialog.result = file
            If dialog.sink Is Nothing OrElse dialog.sink.OnFileOk(dialog) = S_OK Then DialogResult = DialogResult.OK
        End Sub
    End Class

End Module
