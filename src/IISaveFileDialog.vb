Imports System.Runtime.InteropServices
Public Class IISaveFileDialog
    Implements IDisposable

#Region "Consts"
    ''' <summary>
    ''' Success code that every COM and shell return value in this class is compared against;
    ''' any other value is handled as a failure.
    ''' </summary>
    Private Const S_OK As UInteger = &H0
#End Region

#Region "Fields"
    Private m_Filter As String
    Private m_FilterIndex As Integer
    Private m_FileName As String
    Private m_DefaultExt As String
    Private m_InitialFolder As String
    Private m_DefaultFolder As String
    Private m_Title As String
    ''' <summary>
    ''' Starts True, so a new instance asks before overwriting an existing file unless the
    ''' caller clears this.
    ''' </summary>
    Private m_OverwritePrompt As Boolean = True
    ''' <summary>
    ''' Holds the path chosen by the user and is written only on the success path of ShowDialog,
    ''' so a cancelled call leaves the previous value in place.
    ''' </summary>
    Private m_File As String

    ''' <summary>
    ''' Starts with one slot at index 0; only the Tag setter grows it.
    ''' </summary>
    Private m_Tag(0) As Object
    ''' <summary>
    ''' Both fields refer to the one dialog object made in the constructor, which every
    ''' ShowDialog call reuses.
    ''' </summary>
    Private fileDialog As m_IFileDialog.IFileDialog
    Private customize As m_IFileDialog.IFileDialogCustomize
#End Region


#Region "Kernel entry points"

    ''' <summary>
    ''' Creates an IShellItem from a given path.
    ''' </summary>
    ''' <param name="pszPath">The Path</param>
    ''' <param name="pbc">The Binding Context. To use the default bind context, specify the value Nothing</param>
    ''' <param name="riid">The requested interface</param>
    ''' <param name="ppv">The instance of the requested item.</param>
    ''' <returns>Zero if success, any other value if fails.</returns>
    Private Declare Unicode Function SHCreateItemFromParsingName Lib "shell32.dll" (ByVal pszPath As String, ByVal pbc As IntPtr, ByRef riid As System.Guid, ByRef ppv As m_IFileDialog.IShellItem) As Integer


#End Region


#Region "Events"

    Public Event OnFileOk()

    ''' <summary>
    ''' Public so code outside the class can raise this event; RaiseEvent does nothing when no
    ''' handler is attached.
    ''' </summary>
    Public Sub DoOnFileOk()
        RaiseEvent OnFileOk()
    End Sub


    Public Event OnFolderChanging()

    Public Sub DoOnFolderChanging()
        RaiseEvent OnFolderChanging()
    End Sub


    Public Event OnFolderChange()

    Public Sub DoOnFolderChange()
        RaiseEvent OnFolderChange()
    End Sub


    Public Event OnSelectionChange()

    Public Sub DoOnSelectionChange()
        RaiseEvent OnSelectionChange()
    End Sub


    Public Event OnShareViolation()

    Public Sub DoOnShareViolation()
        RaiseEvent OnShareViolation()
    End Sub


    Public Event OnTypeChange()

    Public Sub DoOnTypeChange()
        RaiseEvent OnTypeChange()
    End Sub


    Public Event OnOverwrite()

    Public Sub DoOnOverwrite()
        RaiseEvent OnOverwrite()
    End Sub


    ''' <summary>
    ''' The control and item IDs are passed through unchanged, so handlers see the same dwIDCtl
    ''' and dwIDItem values the caller used when adding the control and its items.
    ''' </summary>
    Public Event OnItemSelected(ByVal dwIDCtl As Integer, ByVal dwIDItem As Integer)

    Public Sub DoOnItemSelected(ByVal dwIDCtl As Integer, ByVal dwIDItem As Integer)
        RaiseEvent OnItemSelected(dwIDCtl, dwIDItem)
    End Sub


    Public Event OnButtonClicked(ByVal dwIDCtl As Integer)

    Public Sub DoOnButtonClicked(ByVal dwIDCtl As Integer)
        RaiseEvent OnButtonClicked(dwIDCtl)
    End Sub


    ''' <summary>
    ''' bChecked carries the toggled state as received, so handlers need not call
    ''' GetCheckButtonState.
    ''' </summary>
    Public Event OnCheckButtonToggled(ByVal dwIDCtl As Integer, ByVal bChecked As Boolean)

    Public Sub DoOnCheckButtonToggled(ByVal dwIDCtl As Integer, ByVal bChecked As Boolean)
        RaiseEvent OnCheckButtonToggled(dwIDCtl, bChecked)
    End Sub


    Public Event OnControlActivating(ByVal dwIDCtl As Integer)

    Public Sub DoOnControlActivating(ByVal dwIDCtl As Integer)
        RaiseEvent OnControlActivating(dwIDCtl)
    End Sub

#End Region


#Region "Properties"

    ''' <summary>
    ''' Reading an index above the current upper bound is not grown by the getter; fill a slot
    ''' through the setter before reading it.
    ''' </summary>
    Default Public Property Tag(index As Integer) As Object
        Get
            Return m_Tag(index)
        End Get
        Set(value As Object)
            ' Setting Tag(3) on the initial one-slot array resizes it to indices 0 to 3, keeps
            ' slot 0 and leaves slots 1 and 2 as Nothing.
            If index > UBound(m_Tag) Then ReDim Preserve m_Tag(index)
            m_Tag(index) = value
        End Set
    End Property

    ''' <summary>
    ''' Alternating display names and patterns joined by pipes, for example "Teletext|*.tti|All
    ''' files|*.*"; it is parsed only when ShowDialog runs.
    ''' </summary>
    Public Property Filter() As String
        Get
            Return m_Filter
        End Get
        Set(value As String)
            m_Filter = value
        End Set
    End Property

    ''' <summary>
    ''' One-based position in the parsed filter list; 0 or a value above the number of filter
    ''' pairs leaves the dialog's own choice of type.
    ''' </summary>
    Public Property FilterIndex() As Integer
        Get
            Return m_FilterIndex
        End Get
        Set(value As Integer)
            m_FilterIndex = value
        End Set
    End Property

    ''' <summary>
    ''' Only Nothing skips it in ShowDialog; an empty string is still passed to the dialog.
    ''' </summary>
    Public Property FileName() As String
        Get
            Return m_FileName
        End Get
        Set(value As String)
            m_FileName = value
        End Set
    End Property

    Public Property DefaultExt() As String
        Get
            Return m_DefaultExt
        End Get
        Set(value As String)
            m_DefaultExt = value
        End Set
    End Property

    ''' <summary>
    ''' Applied with SetFolder, while DefaultFolder uses SetDefaultFolder; when both are set,
    ''' both are passed before the dialog is shown.
    ''' </summary>
    Public Property InitialFolder() As String
        Get
            Return m_InitialFolder
        End Get
        Set(value As String)
            m_InitialFolder = value
        End Set
    End Property

    Public Property DefaultFolder() As String
        Get
            Return m_DefaultFolder
        End Get
        Set(value As String)
            m_DefaultFolder = value
        End Set
    End Property

    ''' <summary>
    ''' The setter is private, so only ShowDialog can write the result.
    ''' </summary>
    Public Property File() As String
        Get
            Return m_File
        End Get
        Private Set(value As String)
            m_File = value
        End Set
    End Property

    Public Property Title() As String
        Get
            Return m_Title
        End Get
        Set(value As String)
            m_Title = value
        End Set
    End Property

    Public Property OverwritePrompt() As Boolean
        Get
            Return m_OverwritePrompt
        End Get
        Set(value As Boolean)
            m_OverwritePrompt = value
        End Set
    End Property

#End Region


#Region "Constructor"

    Public Sub New()
        MyBase.New()
        ' The dialog object is made once here, so custom controls can be added before
        ' ShowDialog is called.
        fileDialog = New m_IFileDialog.FileSaveDialogRCW

        ' The customize interface is taken from that same object, so controls added through
        ' customize appear in the dialog that fileDialog shows.
        customize = fileDialog
    End Sub

#End Region


#Region "Functions"

    ''' <summary>
    ''' This and each control method below forward to customize and return its result unchanged,
    ''' with S_OK meaning success; dwIDCtl is the ID the caller picks for the control and later
    ''' uses to reach it.
    ''' </summary>
    Public Function EnableOpenDropDown(ByVal dwIDCtl As Integer) As UInteger
        Return customize.EnableOpenDropDown(dwIDCtl)
    End Function

    Public Function AddMenu(ByVal dwIDCtl As Integer, ByVal pszLabel As String) As UInteger
        Return customize.AddMenu(dwIDCtl, pszLabel)
    End Function

    Public Function AddPushButton(ByVal dwIDCtl As Integer, ByVal pszLabel As String) As UInteger
        Return customize.AddPushButton(dwIDCtl, pszLabel)
    End Function

    Public Function AddComboBox(ByVal dwIDCtl As Integer) As UInteger
        Return customize.AddComboBox(dwIDCtl)
    End Function

    Public Function AddRadioButtonList(ByVal dwIDCtl As Integer) As UInteger
        Return customize.AddRadioButtonList(dwIDCtl)
    End Function

    Public Function AddCheckButton(ByVal dwIDCtl As Integer, ByVal pszLabel As String, ByVal bChecked As Boolean) As UInteger
        Return customize.AddCheckButton(dwIDCtl, pszLabel, bChecked)
    End Function

    Public Function AddEditBox(ByVal dwIDCtl As Integer, ByVal pszText As String) As UInteger
        Return customize.AddEditBox(dwIDCtl, pszText)
    End Function

    Public Function AddSeparator(ByVal dwIDCtl As Integer) As UInteger
        Return customize.AddSeparator(dwIDCtl)
    End Function

    Public Function AddText(ByVal dwIDCtl As Integer, ByVal pszText As String) As UInteger
        Return customize.AddText(dwIDCtl, pszText)
    End Function

    Public Function SetControlLabel(ByVal dwIDCtl As Integer, ByVal pszLabel As String) As UInteger
        Return customize.SetControlLabel(dwIDCtl, pszLabel)
    End Function

    Public Function GetControlState(ByVal dwIDCtl As Integer, ByRef pdwState As Integer) As UInteger
        Return customize.GetControlState(dwIDCtl, pdwState)
    End Function

    Public Function SetControlState(ByVal dwIDCtl As Integer, ByVal dwState As Integer) As UInteger
        Return customize.SetControlState(dwIDCtl, dwState)
    End Function

    Public Function GetEditBoxText(ByVal dwIDCtl As Integer) As String
        Dim pszText As IntPtr
        ' The dialog allocates the returned text, so it is copied into a managed string and
        ' then freed; if the call fails, an empty string is returned instead.
        If customize.GetEditBoxText(dwIDCtl, pszText) = S_OK Then
            GetEditBoxText = Marshal.PtrToStringUni(pszText)
            ' Must come after PtrToStringUni, because the copy reads from this memory.
            Marshal.FreeCoTaskMem(pszText)
        Else
            GetEditBoxText = ""
        End If
    End Function

    Public Function SetEditBoxText(ByVal dwIDCtl As Integer, ByVal pszText As String) As UInteger
        Return customize.SetEditBoxText(dwIDCtl, pszText)
    End Function

    Public Function GetCheckButtonState(ByVal dwIDCtl As Integer) As Boolean
        Dim bChecked As Boolean

        ' bChecked starts False and is returned as this call leaves it.
        customize.GetCheckButtonState(dwIDCtl, bChecked)

        Return bChecked
    End Function

    Public Function SetCheckButtonState(ByVal dwIDCtl As Integer, ByVal bChecked As Boolean) As UInteger
        Return customize.SetCheckButtonState(dwIDCtl, bChecked)
    End Function

    Public Function AddControlItem(ByVal dwIDCtl As Integer, ByVal dwIDItem As Integer, ByVal pszLabel As String) As UInteger
        Return customize.AddControlItem(dwIDCtl, dwIDItem, pszLabel)
    End Function

    Public Function RemoveControlItem(ByVal dwIDCtl As Integer, ByVal dwIDItem As Integer) As UInteger
        Return customize.RemoveControlItem(dwIDCtl, dwIDItem)
    End Function

    Public Function RemoveAllControlItems(ByVal dwIDCtl As Integer) As UInteger
        Return customize.RemoveAllControlItems(dwIDCtl)
    End Function

    Public Function GetControlItemState(ByVal dwIDCtl As Integer, ByVal dwIDItem As Integer, ByRef pdwState As Integer) As UInteger
        Return customize.GetControlItemState(dwIDCtl, dwIDItem, pdwState)
    End Function

    Public Function SetControlItemState(ByVal dwIDCtl As Integer, ByVal dwIDItem As Integer, ByVal dwState As Integer) As UInteger
        Return customize.SetControlItemState(dwIDCtl, dwIDItem, dwState)
    End Function

    Public Function GetSelectedControlItem(ByVal dwIDCtl As Integer, ByRef pdwIDItem As Integer) As UInteger
        Return customize.GetSelectedControlItem(dwIDCtl, pdwIDItem)
    End Function

    Public Function SetSelectedControlItem(ByVal dwIDCtl As Integer, ByVal dwIDItem As Integer) As UInteger
        Return customize.SetSelectedControlItem(dwIDCtl, dwIDItem)
    End Function

    ''' <summary>
    ''' Controls added after this call and before EndVisualGroup are grouped under pszLabel.
    ''' </summary>
    Public Function StartVisualGroup(ByVal dwIDCtl As Integer, ByVal pszLabel As String) As UInteger
        Return customize.StartVisualGroup(dwIDCtl, pszLabel)
    End Function

    Public Function EndVisualGroup() As UInteger
        Return customize.EndVisualGroup()
    End Function

    Public Function MakeProminent(ByVal dwIDCtl As Integer) As UInteger
        Return customize.MakeProminent(dwIDCtl)
    End Function

    Public Overloads Function ShowDialog(ByVal owner As System.Windows.Forms.IWin32Window) As System.Windows.Forms.DialogResult
        ' On a major OS version below 6 the dialog is never shown and Cancel is returned
        ' without touching File.
        If System.Environment.OSVersion.Version.Major < 6 Then Return System.Windows.Forms.DialogResult.Cancel

        Dim options As UInteger
        ' The dialog's current options are read first so the bits below are added to them
        ' rather than replacing them.
        fileDialog.GetOptions(options)

        options = options Or m_IFileDialog.FOS.FOS_NOCHANGEDIR Or m_IFileDialog.FOS.FOS_FORCEFILESYSTEM Or m_IFileDialog.FOS.FOS_NOVALIDATE Or m_IFileDialog.FOS.FOS_NOTESTFILECREATE Or m_IFileDialog.FOS.FOS_DONTADDTORECENT
        If OverwritePrompt Then
            ' FOS_OVERWRITEPROMPT follows OverwritePrompt: it is set when that property is True
            ' and cleared when it is False, even if the current options already held it.
            options = options Or m_IFileDialog.FOS.FOS_OVERWRITEPROMPT
        Else
            options = options And Not m_IFileDialog.FOS.FOS_OVERWRITEPROMPT
        End If
        fileDialog.SetOptions(options)


        If Not String.IsNullOrEmpty(Filter) Then
            ' Split pieces pair up as name then pattern, so "Teletext|*.tti|All|*.*" gives
            ' four pieces and two filter entries.
            Dim tmp() As String = Filter.Split("|"c)
            Dim filters() As m_IFileDialog.COMDLG_FILTERSPEC
            Dim count As Integer = tmp.Length

            ' make the array size even (if it is odd, the last item is ommitted)
            If count Mod 2 <> 0 Then count -= 1

            If count > 0 Then
                ' With count 4 the array gets upper bound 4 / 2 - 1 = 1, which holds two
                ' entries; an odd split such as "A|*.a|B" gives count 2 after trimming and one
                ' entry.
                ReDim filters(CInt((count / 2) - 1))

                ' Stepping by 2 puts pieces i and i + 1 into entry i / 2, so i = 2 fills entry
                ' 1 from pieces 2 and 3.
                For i As Integer = 0 To count - 1 Step 2
                    filters(CInt(i / 2)).pszName = tmp(i)
                    filters(CInt(i / 2)).pszSpec = tmp(i + 1)
                Next

                fileDialog.SetFileTypes(CUInt(filters.Length), filters)

                ' FilterIndex is passed only when it names an existing entry, so with two
                ' filters only 1 or 2 reach SetFileTypeIndex.
                If FilterIndex > 0 AndAlso FilterIndex <= filters.Length Then
                    fileDialog.SetFileTypeIndex(CUInt(FilterIndex))
                End If
            End If
        End If

        If Not (FileName Is Nothing) Then
            fileDialog.SetFileName(FileName)
        End If

        If Not String.IsNullOrEmpty(DefaultExt) Then fileDialog.SetDefaultExtension(DefaultExt)

        If Not String.IsNullOrEmpty(InitialFolder) Then
            Dim riid As System.Guid
            Dim item As m_IFileDialog.IShellItem = Nothing

            ' This GUID is passed as the requested interface for the shell item built from the
            ' path.
            riid = New System.Guid("43826D1E-E718-42EE-BC55-A1E261C37BFE")
            ' If the path cannot be turned into a shell item, the folder is left unset and the
            ' dialog still opens.
            If SHCreateItemFromParsingName(InitialFolder, IntPtr.Zero, riid, item) = S_OK Then
                fileDialog.SetFolder(item)
            End If
        End If

        If Not String.IsNullOrEmpty(DefaultFolder) Then
            Dim riid As System.Guid
            Dim item As m_IFileDialog.IShellItem = Nothing

            riid = New System.Guid("43826D1E-E718-42EE-BC55-A1E261C37BFE")
            ' Same conversion as InitialFolder, but the result goes to SetDefaultFolder.
            If SHCreateItemFromParsingName(DefaultFolder, IntPtr.Zero, riid, item) = S_OK Then
                fileDialog.SetDefaultFolder(item)
            End If
        End If

        ' As with FileName, only Nothing skips this; an empty title is still passed.
        If Not (Title Is Nothing) Then
            fileDialog.SetTitle(Title)
        End If

        Dim cookie As UInteger
        ' The event sink is attached before Show so events raised while the dialog is open
        ' reach it; cookie identifies that sink for Unadvise.
        fileDialog.Advise(New IIFileDialogEvents(Me), cookie)

        ' Show blocks until the dialog closes; any result other than S_OK, including the user
        ' cancelling, falls through to the Cancel return.
        If fileDialog.Show(If(owner Is Nothing, IntPtr.Zero, owner.Handle)) = S_OK Then
            Dim pItem As m_IFileDialog.IShellItem = Nothing
            Dim path As IntPtr = Nothing


            ' AndAlso runs these in order, so GetDisplayName is called only after GetResult
            ' succeeds, and a zero path pointer is never read or freed.
            If fileDialog.GetResult(pItem) = S_OK AndAlso pItem.GetDisplayName(CUInt(m_IFileDialog.SIGDN.SIGDN_FILESYSPATH), path) = S_OK AndAlso path <> IntPtr.Zero Then
                Try
                    File = Marshal.PtrToStringAuto(path)

                    ' Detaches the sink before returning OK, because this path returns before
                    ' the Unadvise below.
                    fileDialog.Unadvise(cookie)

                    Return System.Windows.Forms.DialogResult.OK
                Finally
                    ' Runs even after the Return above, so the path buffer is freed on the
                    ' success path.
                    Marshal.FreeCoTaskMem(path)
                End Try
            End If
        End If

        ' Reached only when the dialog was cancelled or no path could be read, and it detaches
        ' the event sink there.
        fileDialog.Unadvise(cookie)

        Return System.Windows.Forms.DialogResult.Cancel
    End Function

#End Region

    ''' <summary>
    ''' Has no body, so calling it has no effect and the instance can still be shown afterwards.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class
