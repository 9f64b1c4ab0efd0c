#Region ":: REFERENCES"
Imports System.Runtime.InteropServices
Imports System.Security
Imports Microsoft.Win32
Imports System.Drawing
Imports System.Windows.Forms
Imports System
#End Region


''' <summary>
''' Shows the shell's file-open dialog in folder-picking mode: set the properties, call ShowDialog
''' and, when it returns OK, read Folder.
''' </summary>
Public Class ISelectFolderDialog
    Implements IDisposable

    ''' <summary>
    ''' Turns a path into a shell item; a nonzero result means the path could not be resolved, and
    ''' ppv is then not used.
    ''' </summary>
    Private Declare Unicode Function SHCreateItemFromParsingName Lib "shell32.dll" (ByVal pszPath As String, _
        ByVal pbc As IntPtr, ByRef riid As Guid, _
        ByRef ppv As m_IFileDialog.IShellItem) As Integer

#Region "::Members"

    Private Const S_OK As UInteger = &H0

    ''' <summary>
    ''' InitialFolder is applied with SetFolder and DefaultFolder with SetDefaultFolder. Either is
    ''' skipped when it is Nothing or when its path cannot be resolved.
    ''' </summary>
    Private m_InitialFolder As String
    Private m_DefaultFolder As String
    Private m_Folder As String
    Private m_Title As String


#End Region


#Region "::Properties"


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
    ''' Only ShowDialog sets this, and only on OK, so after Cancel it keeps its earlier value.
    ''' </summary>
    Public Property Folder() As String
        Get
            Return m_Folder
        End Get
        Private Set(value As String)
            m_Folder = value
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


#End Region


#Region "::Public Methods"

    Public Function ShowDialog(owner As IWin32Window) As DialogResult
        ' Older systems get Cancel without any dialog being shown.
        If Environment.OSVersion.Version.Major >= 6 Then	 '	only support vista or higher
            Dim _fd As m_IFileDialog.IFileDialog = DirectCast(New m_IFileDialog.FileOpenDialogRCW(), m_IFileDialog.IFileDialog)

            Dim _options As UInteger

            ' The current options are read first so the flags below are added to the dialog's
            ' defaults rather than replacing them.
            _fd.GetOptions(_options)

            ' FOS_FORCEFILESYSTEM limits the choice to items with a file-system path, which the
            ' SIGDN_FILESYSPATH request after Show relies on.
            _options = _options Or m_IFileDialog.FOS.FOS_PICKFOLDERS Or m_IFileDialog.FOS.FOS_FORCEFILESYSTEM Or m_IFileDialog.FOS.FOS_NOVALIDATE Or m_IFileDialog.FOS.FOS_NOTESTFILECREATE Or m_IFileDialog.FOS.FOS_DONTADDTORECENT Or m_IFileDialog.FOS.FOS_NOCHANGEDIR Or m_IFileDialog.FOS.FOS_PATHMUSTEXIST

            _fd.SetOptions(_options)

            If Me.InitialFolder IsNot Nothing Then
                Dim _iShellItem As m_IFileDialog.IShellItem = Nothing
                ' This is the interface ID of IShellItem, the interface
                ' SHCreateItemFromParsingName is asked to return.
                Dim _riid_iShellItem As New Guid("43826D1E-E718-42EE-BC55-A1E261C37BFE")

                If SHCreateItemFromParsingName(Me.InitialFolder, IntPtr.Zero, _riid_iShellItem, _iShellItem) = S_OK Then
                    _fd.SetFolder(_iShellItem)
                End If
            End If
            If Me.DefaultFolder IsNot Nothing Then
                Dim _iShellItem As m_IFileDialog.IShellItem = Nothing
                Dim _riid_iShellItem As New Guid("43826D1E-E718-42EE-BC55-A1E261C37BFE")

                If SHCreateItemFromParsingName(Me.DefaultFolder, IntPtr.Zero, _riid_iShellItem, _iShellItem) = S_OK Then
                    _fd.SetDefaultFolder(_iShellItem)
                End If
            End If

            If Me.Title IsNot Nothing Then
                _fd.SetTitle(Me.Title)
            End If

            ' owner must not be Nothing, since its Handle is read. Show returns an HRESULT, and
            ' anything other than S_OK, including the user cancelling, ends in Cancel.
            Dim _result As UInteger = _fd.Show(owner.Handle) '	show dialog

            If _result = S_OK Then
                Dim _iShellItem As m_IFileDialog.IShellItem = Nothing
                Dim _ppszName As IntPtr

                ' AndAlso stops at the first failed step, so GetDisplayName runs only on a
                ' returned item and the pointer is read only when it is non-zero.
                If _fd.GetResult(_iShellItem) = S_OK AndAlso _iShellItem.GetDisplayName(CUInt(m_IFileDialog.SIGDN.SIGDN_FILESYSPATH), _ppszName) = S_OK AndAlso _ppszName <> IntPtr.Zero Then
                    Try
                        Me.Folder = Marshal.PtrToStringAuto(_ppszName)

                        Return Global.System.Windows.Forms.DialogResult.OK
                    Finally
                        ' The path was already copied into a managed string, so the COM-allocated
                        ' buffer is freed here even though the Try has returned.
                        Marshal.FreeCoTaskMem(_ppszName)
                    End Try
                End If
            End If

            Return Global.System.Windows.Forms.DialogResult.Cancel
        Else
            Return Global.System.Windows.Forms.DialogResult.Cancel
        End If
    End Function

#End Region

    ''' <summary>
    ''' Nothing is held between calls, so there is nothing to release.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose

    End Sub
End Class
