' Uses the Windows shell function SHFileOperationW to send one path to the Recycle Bin, or to copy
' or move it with the shell's own progress UI. The constructor stores the source path and,
' optionally, an owner window. Each public method fills an SHFILEOPSTRUCT from those fields and
' passes it by reference. Every operation sets FOF_ALLOWUNDO. A method returns True when the shell
' returns a value below 1, and False for any other result or any runtime error.
Imports System.Runtime.InteropServices

''' <summary>
''' Wraps the shell's SHFileOperation. cSourcePath is the source path for every operation, and
''' hSendingWindow is the owner of any shell dialog.
''' </summary>
Public Class EnhancedFileOps
    Private cSourcePath As String
    Private hSendingWindow As IntPtr

#Region "Private Constants"
    ''' <summary>
    ''' These operation codes go into wFunc.
    ''' </summary>
    Private Const FO_MOVE As Integer = 1
    Private Const FO_COPY As Integer = 2
    Private Const FO_DELETE As Integer = 3
    Private Const FO_RENAME As Integer = 4

    ''' <summary>
    ''' These are bit flags and are combined into fFlags.
    ''' </summary>
    Private Const FOF_MULTIDESTFILES As Integer = 1
    Private Const FOF_CONFIRMMOUSE As Integer = 2
    Private Const FOF_SILENT As Integer = 4
    Private Const FOF_RENAMEONCOLLISION As Integer = 8
    Private Const FOF_NOCONFIRMATION As Integer = 16
    Private Const FOF_WANTMAPPINGHANDLE As Integer = 32
    Private Const FOF_ALLOWUNDO As Integer = &H40
    Private Const FOF_FILESONLY As Integer = 64
    Private Const FOF_SIMPLEPROGRESS As Integer = 128
    Private Const FOF_NOCONFIRMMKDIR As Integer = 256
    Private Const FOF_NOERRORUI As Integer = 512
#End Region

#Region "SHFileOperation Structure"
    ''' <summary>
    ''' The fields use sequential layout in this exact order, with Unicode strings, so they line up
    ''' with the native structure the W entry point expects.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
    Public Structure SHFILEOPSTRUCT
        Public hwnd As IntPtr
        Public wFunc As Integer
        Public pFrom As String
        Public pTo As String
        Public fFlags As Integer
        Public fAnyOperationsAborted As Integer
        Public hNameMappings As IntPtr
        Public lpszProgressTitle As IntPtr
    End Structure
#End Region

#Region "SHFileOperation Declaration"
    ''' <summary>
    ''' The "W" entry point with a Unicode Declare marshals strings as Unicode.
    ''' </summary>
    Private Declare Unicode Function SHFileOperation Lib "Shell32.dll" Alias _
        "SHFileOperationW" (ByRef lpFileOp As SHFILEOPSTRUCT) As Integer
#End Region

#Region "Constructors"
    ''' <summary>
    ''' With this overload, hSendingWindow keeps its default of IntPtr.Zero, so the shell dialogs
    ''' have no owner.
    ''' </summary>
    Public Sub New(ByVal cFilename As String)
        cSourcePath = cFilename
    End Sub

    Public Sub New(ByVal cFilename As String, ByVal hWnd As IntPtr)
        cSourcePath = cFilename
        hSendingWindow = hWnd
    End Sub
#End Region

#Region "Recycle Bin Methods"
    ''' <summary>
    ''' Passes False so the delete uses FOF_ALLOWUNDO, which sends the item to the Recycle Bin
    ''' rather than erasing it.
    ''' </summary>
    Public Function SendToRecycleBin() As Boolean
        Return Me.DeleteItem(Me.cSourcePath, False)
    End Function

    ''' <summary>
    ''' On Error GoTo sends any runtime error to fExit, so failures return False instead of
    ''' throwing.
    ''' </summary>
    Private Function DeleteItem(ByVal cItem As String, ByVal PermanentDelete As Boolean) As Boolean
        Dim uDelete As SHFILEOPSTRUCT
        On Error GoTo fExit
        Dim nReturn As Integer

        With uDelete
            .hwnd = Me.hSendingWindow
            .wFunc = FO_DELETE
            ' The shell expects a list of names ending in an extra null. The appended Chr(0) plus
            ' the terminator added by marshalling supply that extra null.
            .pFrom = cItem & Chr(0)

            If PermanentDelete Then
                ' Without FOF_ALLOWUNDO the item is deleted permanently.
                .fFlags = 0
            Else
                .fFlags = FOF_ALLOWUNDO
            End If
        End With

        nReturn = SHFileOperation(uDelete)

        ' The shell returns 0 on success, which maps to True. A nonzero error code such as 2 falls
        ' through to fExit and returns False.
        If nReturn < 1 Then
            Return True
        End If

' This label is reached both by the normal fall-through and from the error handler.
fExit:
        Return False
    End Function
#End Region

#Region "Copy Methods"

    ''' <summary>
    ''' Copies the stored source path to cDestination. FOF_SILENT is not set, so the shell can show
    ''' its progress window.
    ''' </summary>
    Public Function CopyWithProgress(ByVal cDestination As String) As Boolean
        Dim uCopy As SHFILEOPSTRUCT
        On Error GoTo fExit
        Dim nReturn As Integer

        With uCopy
            .hwnd = Me.hSendingWindow
            .wFunc = FO_COPY
            .pFrom = Me.cSourcePath & Chr(0)

            ' An empty destination leaves pTo as Nothing, and it is marshalled as a null pointer.
            If Len(cDestination) > 0 Then
                .pTo = cDestination & Chr(0)
            End If

            .fFlags = FOF_ALLOWUNDO
        End With

        nReturn = SHFileOperation(uCopy)

        If nReturn < 1 Then
            Return True
        End If

fExit:
        Return False
    End Function

#End Region

#Region "Move Methods"

    ''' <summary>
    ''' Works like CopyWithProgress but uses FO_MOVE, so the source is removed once the move
    ''' completes.
    ''' </summary>
    Public Function MoveWithProgress(ByVal cDestination As String) As Boolean
        Dim uMove As SHFILEOPSTRUCT
        On Error GoTo fExit
        Dim nReturn As Integer

        With uMove
            .hwnd = Me.hSendingWindow
            .wFunc = FO_MOVE
            .pFrom = Me.cSourcePath & Chr(0)

            If Len(cDestination) > 0 Then
                .pTo = cDestination & Chr(0)
            End If

            .fFlags = FOF_ALLOWUNDO
        End With

        nReturn = SHFileOperation(uMove)

        If nReturn < 1 Then
            Return True
        End If

fExit:
        Return False
    End Function

#End Region

End Class
