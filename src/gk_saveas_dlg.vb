' Runs a Win32 Save As dialog through GetSaveFileName, using a custom template from gk.dll that
' adds camera choices and an estimated total size. The caller builds it with the main form, sets
' options with the Set methods, and must call SetAvail before ShowDlg, because the hook walks
' m_cameras from WM_INITDIALOG on. During GetSaveFileName, OFNHookProc maps camera keys to check
' box IDs, keeps each Camera's selected flag in step with the All, Current and Selected radio
' buttons and the check boxes, and rewrites the size label. Selections are stored on the shared
' Camera objects, and GetFile returns the chosen path.
Imports Microsoft.VisualBasic
Imports System.Windows.Forms
Imports System.Runtime.InteropServices

Public Class SaveFileDialogEx

''' <summary>
''' Supplies the owner window handle for the dialog.
''' </summary>
Private m_mainForm As main_form
Private m_sFileName As String
Private m_sInitialDir As String
Private m_bValidateNames As Boolean
Private m_bOverwritePrompt As Boolean
''' <summary>
''' Seeds the file name edit box, and takes the returned path when the dialog ends with OK.
''' </summary>
Private m_sFile As String
''' <summary>
''' Size counted once for each selected camera in SizeEst.
''' </summary>
Private m_nClipSize As Double

''' <summary>
''' Set by SetAvail. The hook writes control IDs and selected flags onto these same Camera objects,
''' so the caller can read the choices from its own collection afterwards.
''' </summary>
Private m_cameras As Collection
''' <summary>
''' Key of the first selected camera found by SetAvail. It is used to look the camera up in
''' m_cameras, and it stays empty if no camera was selected.
''' </summary>
Private m_sCurrent As String
''' <summary>
''' Chooses which key set Camera2Ctrl matches. It keeps its default of 0 until SetAvail finds a
''' selected camera.
''' </summary>
Private m_nNamingConvention As Integer

''' <summary>
''' Declared with an NMHDR destination so the notification header behind a WM_NOTIFY lParam pointer
''' can be copied straight into a structure.
''' </summary>
Private Declare Sub CopyMemory Lib "kernel32" Alias "RtlMoveMemory" (ByRef Destination As NMHDR, ByVal Source As Integer, ByVal Length As Integer)
Private Declare Function GetDlgItem Lib "user32" (ByVal dDlg As Integer, ByVal nIDDlgItem As Integer) As Integer
''' <summary>
''' Every call here sends a button message (BM_SETCHECK or BM_GETCHECK), and these use only wParam,
''' not lParam.
''' </summary>
Private Declare Function SendMessageLong Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMesg As Integer, ByVal wParam As Integer, ByVal lParam As String) As Integer
Private Declare Function EnableWindow Lib "user32" (ByVal hwnd As Integer, ByVal fEnable As Integer) As Integer
''' <summary>
''' Loads gk.dll so that the template ID in lpTemplateName resolves against that module's resources.
''' It returns 0 if the load fails.
''' </summary>
Private Declare Function LoadLibraryEx Lib "kernel32" Alias "LoadLibraryExA" (ByVal lpLibFileName As String, ByVal hFile As Integer, ByVal dwFlags As Integer) As Integer
Private Declare Function FreeLibrary Lib "kernel32" (ByVal hLibModule As Integer) As Integer
Private Declare Function CommDlgExtendedError Lib "comdlg32.dll" () As Integer
Private Declare Function GetSaveFileName Lib "comdlg32.dll" Alias "GetSaveFileNameA" (ByRef pSavefilename As OPENFILENAME) As Integer
Private Declare Function SetWindowText Lib "user32" Alias "SetWindowTextA" (ByVal hWnd As Integer, ByVal text As String) As Integer

''' <summary>
''' Passed ByRef to GetSaveFileName, so field order and types must match the Win32 layout. The
''' trailing reserved fields and FlagsEx make this the extended form, and lStructSize tells the API
''' which form it gets.
''' </summary>
Private Structure OPENFILENAME
    Dim lStructSize As Integer
    Dim hwndOwner As Integer
    Dim hInstance As Integer
    Dim lpstrFilter As String
    Dim lpstrCustomFilter As String
    Dim nMaxCustFilter As Integer
    Dim nFilterIndex As Integer
    Dim lpstrFile As String
    Dim nMaxFile As Integer
    Dim lpstrFileTitle As String
    Dim nMaxFileTitle As Integer
    Dim lpstrInitialDir As String
    Dim lpstrTitle As String
    Dim flags As Integer
    Dim nFileOffset As Short
    Dim nFileExtension As Short
    Dim lpstrDefExt As String
    Dim lCustData As Integer
    Dim lpfnHook As OFNHookProcDelegate
    ''' <summary>
    ''' Holds a numeric resource ID instead of a string pointer. Win32 accepts an integer resource
    ''' ID here.
    ''' </summary>
    Dim lpTemplateName As Integer
    Dim pvReserved As Integer
    Dim dwReserved As Integer
    Dim FlagsEx As Integer
End Structure

Private Delegate Function OFNHookProcDelegate(ByVal hwnd As Integer, ByVal uMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer

''' <summary>
''' These IDs must match the controls in the IDD_CAMERA template inside gk.dll, because the hook
''' finds them with GetDlgItem.
''' </summary>
Private Const IDD_CAMERA As Integer = 101
Private Const IDC_CAMERAS As Integer = 1000
Private Const IDC_ALL As Integer = 1001
Private Const IDC_CURRENT As Integer = 1002
Private Const IDC_SELECTED As Integer = 1003
Private Const IDC_TOTAL_SIZE As Integer = 1100

''' <summary>
''' The sixteen IDs are consecutive (1004 to 1019). The For loop in WM_INITDIALOG and the Case range
''' in WM_COMMAND both rely on that.
''' </summary>
Private Const IDC_CAM1 As Integer = 1004
Private Const IDC_CAM2 As Integer = 1005
Private Const IDC_CAM3 As Integer = 1006
Private Const IDC_CAM4 As Integer = 1007
Private Const IDC_CAM5 As Integer = 1008
Private Const IDC_CAM6 As Integer = 1009
Private Const IDC_CAM7 As Integer = 1010
Private Const IDC_CAM8 As Integer = 1011
Private Const IDC_CAM9 As Integer = 1012
Private Const IDC_CAM10 As Integer = 1013
Private Const IDC_CAM11 As Integer = 1014
Private Const IDC_CAM12 As Integer = 1015
Private Const IDC_CAM13 As Integer = 1016
Private Const IDC_CAM14 As Integer = 1017
Private Const IDC_CAM15 As Integer = 1018
Private Const IDC_CAM16 As Integer = 1019

Private Const SW_HIDE As Integer = 0
Private Const SW_SHOW As Integer = 5

Private Const CDERR_DIALOGFAILURE As Short = &HFFFFS
Private Const CDERR_FINDRESFAILURE As Short = &H6S
Private Const CDERR_GENERALCODES As Short = &H0S
Private Const CDERR_INITIALIZATION As Short = &H2S
Private Const CDERR_LOADRESFAILURE As Short = &H7S
Private Const CDERR_LOADSTRFAILURE As Short = &H5S
Private Const CDERR_LOCKRESFAILURE As Short = &H8S
Private Const CDERR_MEMALLOCFAILURE As Short = &H9S
Private Const CDERR_MEMLOCKFAILURE As Short = &HAS
Private Const CDERR_NOHINSTANCE As Short = &H4S
Private Const CDERR_NOHOOK As Short = &HBS
Private Const CDERR_NOTEMPLATE As Short = &H3S
Private Const CDERR_REGISTERMSGFAIL As Short = &HCS
Private Const CDERR_STRUCTSIZE As Short = &H1S

Private Const WM_COMMAND As Integer = &H111
Private Const WM_NOTIFY As Integer = &H4E
Private Const WM_SETICON As Integer = &H80
Private Const WM_USER As Integer = &H400

Private Const WM_INITDIALOG As Integer = &H110
Private Const WM_DESTROY As Integer = &H2
Private Const WM_NCDESTROY As Integer = &H82
Private Const WM_CLOSE As Integer = &H10
Private Const WM_QUIT As Integer = &H12

Private Const EN_CHANGE As Integer = &H300
Private Const EN_KILLFOCUS As Integer = &H200
Private Const EN_SETFOCUS As Integer = &H100

Private Const CB_INSERTSTRING As Integer = &H14A
Private Const CB_SETCURSEL As Integer = &H14E
Private Const CB_SETITEMDATA As Integer = &H151

Private Const CDM_FIRST As Integer = (WM_USER + 100)
Private Const CDM_LAST As Integer = (WM_USER + 200)

Private Const CDM_GETSPEC As Integer = (CDM_FIRST + 0)
Private Const CDM_GETFILEPATH As Integer = (CDM_FIRST + 1)
Private Const CDM_GETFOLDERIDLIST As Integer = (CDM_FIRST + 3)
Private Const CDM_GETFOLDERPATH As Integer = (CDM_FIRST + 2)
Private Const CDM_HIDECONTROL As Integer = (CDM_FIRST + 5)
Private Const CDM_SETCONTROLTEXT As Integer = (CDM_FIRST + 4)
Private Const CDM_SETDEFEXT As Integer = (CDM_FIRST + 6)

Private Const SW_SHOWNORMAL As Integer = 1

Private Const SPI_GETWORKAREA As Integer = 48

Private Const OFN_ALLOWMULTISELECT As Integer = &H200
Private Const OFN_CREATEPROMPT As Integer = &H2000
Private Const OFN_ENABLEHOOK As Integer = &H20
Private Const OFN_ENABLETEMPLATE As Integer = &H40
Private Const OFN_ENABLETEMPLATEHANDLE As Integer = &H80
Private Const OFN_EXPLORER As Integer = &H80000
Private Const OFN_EXTENSIONDIFFERENT As Integer = &H400
Private Const OFN_FILEMUSTEXIST As Integer = &H1000
Private Const OFN_HIDEREADONLY As Integer = &H4
Private Const OFN_LONGNAMES As Integer = &H200000
Private Const OFN_NOCHANGEDIR As Integer = &H8
Private Const OFN_NODEREFERENCELINKS As Integer = &H100000
Private Const OFN_NOLONGNAMES As Integer = &H40000
Private Const OFN_NONETWORKBUTTON As Integer = &H20000
Private Const OFN_NOREADONLYRETURN As Integer = &H8000
Private Const OFN_NOTESTFILECREATE As Integer = &H10000
Private Const OFN_NOVALIDATE As Integer = &H100
Private Const OFN_OVERWRITEPROMPT As Integer = &H2
Private Const OFN_PATHMUSTEXIST As Integer = &H800
Private Const OFN_READONLY As Integer = &H1
Private Const OFN_SHAREAWARE As Integer = &H4000
Private Const OFN_SHAREFALLTHROUGH As Integer = 2
Private Const OFN_SHARENOWARN As Integer = 1
Private Const OFN_SHAREWARN As Integer = 0
Private Const OFN_SHOWHELP As Integer = &H10
Private Const OFN_ENABLEINCLUDENOTIFY As Integer = &H400000
Private Const OFN_ENABLESIZING As Integer = &H800000

''' <summary>
''' Notification codes are negative and are compared with NMHDR.code.
''' </summary>
Private Const CDN_INITDONE As Integer = -601&
Private Const CDN_SELCHANGE As Integer = -602&
Private Const CDN_FOLDERCHANGE As Integer = -603&
Private Const CDN_SHAREVIOLATION As Integer = -604&
Private Const CDN_HELP As Integer = -605&
Private Const CDN_FILEOK As Integer = -606&
Private Const CDN_TYPECHANGE As Integer = -607&
Private Const CDN_INCLUDEITEM As Integer = -608&

''' <summary>
''' In WM_COMMAND this is the high word of wParam. A value of 0 means a button was clicked.
''' </summary>
Private Const BN_CLICKED As Integer = 0&
Private Const BM_GETCHECK As Integer = &HF0&
Private Const BM_SETCHECK As Integer = &HF1&
Private Const BST_UNCHECKED As Integer = 0&
Private Const BST_CHECKED As Integer = 1&

''' <summary>
''' Length in characters of the file name buffer handed to the dialog.
''' </summary>
Private Const MAX_FILE As Integer = 256

''' <summary>
''' Header at the start of the structure that a WM_NOTIFY lParam points to.
''' </summary>
Private Structure NMHDR
    Dim hwndFrom As Integer    '/* = This member is a handle of window whose class is registered as follows. */
    Dim idFrom As Integer      '/* = This member is a child window ID of a control sending message */
    Dim code As Integer        '/* = The notification code. This member can be one of the following values but can also be a class-defined value.*/
End Structure

''' <summary>
''' The camera collection starts as Nothing, so SetAvail has to run before ShowDlg.
''' </summary>
Public Sub New(ByRef main_form As main_form)
    m_mainForm = main_form
    m_bOverwritePrompt = False
    m_bValidateNames = False
    m_cameras = Nothing
    m_sCurrent = ""
    m_sFile = ""
    m_sInitialDir = ""
    m_nClipSize = 0
End Sub

''' <summary>
''' When on, ShowDlg adds OFN_PATHMUSTEXIST.
''' </summary>
Public Sub SetValidateNames(ByVal bEnabled As Boolean)
    m_bValidateNames = bEnabled
End Sub

''' <summary>
''' When on, ShowDlg adds OFN_OVERWRITEPROMPT.
''' </summary>
Public Sub SetOverwritePrompt(ByVal bEnabled As Boolean)
    m_bOverwritePrompt = bEnabled
End Sub

''' <summary>
''' The name must be at most MAX_FILE - 1 characters. With 256 characters, Space gets -1 in ShowDlg
''' and throws.
''' </summary>
Public Sub SetFile(ByVal sFile As String)
    m_sFile = sFile
End Sub

Public Sub SetInitialDirectory(ByVal sDir As String)
    m_sInitialDir = sDir
End Sub

Public Sub SetClipSize(ByVal nSize As Double)
    m_nClipSize = nSize
End Sub

''' <summary>
''' Takes the first camera whose IsSelected is True as the current one. If none is selected,
''' m_sCurrent and m_nNamingConvention keep their earlier values.
''' </summary>
Public Sub SetAvail(ByRef cameras As Collection)

    Dim cur As Camera
    m_cameras = cameras
    For Each cur In cameras
        If cur.IsSelected = True Then
            m_sCurrent = cur.GetKey
            m_nNamingConvention = cur.GetNamingConvention
            Exit For
        End If
    Next

End Sub

''' <summary>
''' Returns the name given to SetFile until a dialog ends with OK, and the chosen path after that.
''' </summary>
Public Function GetFile() As String
    GetFile = m_sFile
End Function

''' <summary>
''' Returns 1 (vbOK) when the user saves and 0 when the dialog is cancelled or fails. If the call
''' throws, res keeps its starting vbCancel (2).
''' </summary>
Public Function ShowDlg() As Integer

    Dim ofn As OPENFILENAME
    Dim res As Integer = vbCancel
    Dim tmp_file As String

    ' Builds a fixed 256-character buffer the dialog can write into. Example: "clip.avi" (8
    ' chars), plus 1 null, plus Space(247), gives 256, and nMaxFile becomes 256.
    tmp_file = m_sFile & vbNullChar & Space(MAX_FILE - m_sFile.Length - 1)

    ofn.hwndOwner = m_mainForm.Handle.ToInt32
    ofn.hInstance = LoadLibraryEx("gk.dll", 0, 0)
    ' Filter entries are pairs of description and pattern separated by nulls, and a double null
    ' ends the list. nFilterIndex 1 selects the first pair, "*.avi".
    ofn.lpstrFilter = "Video Files" & vbNullChar & "*.avi" & vbNullChar & "All Files" & vbNullChar & "*.*" & vbNullChar & vbNullChar
    ofn.lpstrCustomFilter = vbNullString
    ofn.nMaxCustFilter = 0
    ofn.nFilterIndex = 1
    ofn.lpstrFile = tmp_file
    ofn.nMaxFile = ofn.lpstrFile.Length
    ofn.lpstrFileTitle = vbNullString
    ofn.nMaxFileTitle = 0
    ofn.lpstrInitialDir = m_sInitialDir
    ofn.lpstrTitle = "Save As"
    ' The hook and template only work together with the Explorer style. OFN_ENABLEINCLUDENOTIFY
    ' makes the dialog send CDN_INCLUDEITEM notifications.
    ofn.flags = OFN_ENABLEHOOK Or OFN_ENABLETEMPLATE Or OFN_EXPLORER Or OFN_ENABLEINCLUDENOTIFY
    ofn.nFileOffset = 0
    ofn.nFileExtension = 0
    ' Appended when the typed name has no extension.
    ofn.lpstrDefExt = "avi"
    ofn.lCustData = 0
    ofn.lpfnHook = AddressOf OFNHookProc
    ofn.lpTemplateName = IDD_CAMERA
    ofn.pvReserved = 0
    ofn.dwReserved = 0
    ofn.FlagsEx = 0
    ' Set after the other fields. Marshal.SizeOf depends only on the structure layout, not on the
    ' field values.
    ofn.lStructSize = Marshal.SizeOf(ofn)
    If m_bValidateNames = True Then ofn.flags = ofn.flags Or OFN_PATHMUSTEXIST
    If m_bOverwritePrompt = True Then ofn.flags = ofn.flags Or OFN_OVERWRITEPROMPT
    Try
        ' Blocks until the dialog closes. OFNHookProc runs on this thread for the whole call.
        res = GetSaveFileName(ofn)
        If res = vbOK Then
            m_sFile = ofn.lpstrFile
        End If
    Catch ex As Exception
        ' Shows the extended error code if the call raised a managed exception.
        MessageBox.Show(CommDlgExtendedError)
    End Try
    ' The library is freed only after the dialog has closed, because the template resource is
    ' needed for as long as the dialog exists.
    If ofn.hInstance > 0 Then
        FreeLibrary(ofn.hInstance)
    End If
    Return res

End Function

''' <summary>
''' Moves bits 16 to 30 down and restores bit 31 as bit 15, so the result is always 0 to &amp;HFFFF.
''' Dividing a negative value directly would give a negative result. Example: &amp;H80010000 gives
''' &amp;H8000 Or &amp;H0001 = &amp;H8001.
''' </summary>
Private Function GetHiWord(ByRef Value As Integer) As Integer

    If (Value And &H80000000) = &H80000000 Then
        GetHiWord = &H8000 Or ((Value And &H7FFF0000) \ &H10000)
    Else
        GetHiWord = (Value And &HFFFF0000) \ &H10000
    End If

End Function

''' <summary>
''' Masks the low 16 bits. Example: a click on IDC_ALL gives wParam = 1001 with a high word of 0, so
''' this returns 1001.
''' </summary>
Private Function GetLoWord(ByRef Value As Integer) As Integer

    GetLoWord = (Value And &HFFFF&)

End Function

''' <summary>
''' Both key styles map onto the same sixteen boxes, "1".."16" or "00".."15". Example: under a
''' suffixed convention, "03" gives IDC_CAM4 (1007). An unknown key or another naming convention
''' returns 0, meaning no check box.
''' </summary>
Private Function Camera2Ctrl(ByVal sKey As String) As Integer

    Dim ctrl_id As Integer = 0
    Select Case m_nNamingConvention
        Case Camera.NamingConvention.NUMERIC_LONG, Camera.NamingConvention.NUMERIC
            Select Case sKey
                Case "1"
                    ctrl_id = IDC_CAM1
                Case "2"
                    ctrl_id = IDC_CAM2
                Case "3"
                    ctrl_id = IDC_CAM3
                Case "4"
                    ctrl_id = IDC_CAM4
                Case "5"
                    ctrl_id = IDC_CAM5
                Case "6"
                    ctrl_id = IDC_CAM6
                Case "7"
                    ctrl_id = IDC_CAM7
                Case "8"
                    ctrl_id = IDC_CAM8
                Case "9"
                    ctrl_id = IDC_CAM9
                Case "10"
                    ctrl_id = IDC_CAM10
                Case "11"
                    ctrl_id = IDC_CAM11
                Case "12"
                    ctrl_id = IDC_CAM12
                Case "13"
                    ctrl_id = IDC_CAM13
                Case "14"
                    ctrl_id = IDC_CAM14
                Case "15"
                    ctrl_id = IDC_CAM15
                Case "16"
                    ctrl_id = IDC_CAM16
            End Select
        Case Camera.NamingConvention.NUMERIC_SUFFIXED_LONG, Camera.NamingConvention.NUMERIC_SUFFIXED
            Select Case sKey
                Case "00"
                    ctrl_id = IDC_CAM1
                Case "01"
                    ctrl_id = IDC_CAM2
                Case "02"
                    ctrl_id = IDC_CAM3
                Case "03"
                    ctrl_id = IDC_CAM4
                Case "04"
                    ctrl_id = IDC_CAM5
                Case "05"
                    ctrl_id = IDC_CAM6
                Case "06"
                    ctrl_id = IDC_CAM7
                Case "07"
                    ctrl_id = IDC_CAM8
                Case "08"
                    ctrl_id = IDC_CAM9
                Case "09"
                    ctrl_id = IDC_CAM10
                Case "10"
                    ctrl_id = IDC_CAM11
                Case "11"
                    ctrl_id = IDC_CAM12
                Case "12"
                    ctrl_id = IDC_CAM13
                Case "13"
                    ctrl_id = IDC_CAM14
                Case "14"
                    ctrl_id = IDC_CAM15
                Case "15"
                    ctrl_id = IDC_CAM16
            End Select
    End Select
    Camera2Ctrl = ctrl_id

End Function
''' <summary>
''' Must run before EnableCamera or the check box handlers, because both find controls through each
''' camera's control ID.
''' </summary>
Private Sub AssociateCameras2IDs()

    Dim cur As Camera
    For Each cur In m_cameras
        cur.SetCtrlID(Camera2Ctrl(cur.GetKey))
    Next

End Sub

''' <summary>
''' Passes -1 as a nonzero TRUE. Cameras whose control ID is 0 are skipped.
''' </summary>
Private Sub EnableCamera(ByVal hwnd As Integer, ByVal enabled As Boolean)

    Dim cur As Camera
    For Each cur In m_cameras
        If cur.GetCtrlID <> 0 Then
            EnableWindow(GetDlgItem(hwnd, cur.GetCtrlID), IIf(enabled = True, -1, 0))
        End If
    Next

End Sub

''' <summary>
''' Example: three selected cameras with m_nClipSize 2,000,000 give 6,000,000 bytes, which
''' readable_bytes formats for the label.
''' </summary>
Private Function SizeEst() As String

    Dim sz As Double = 0
    Dim cur As Camera
    For Each cur In m_cameras
        sz += IIf(cur.IsSelected, m_nClipSize, 0.0)
    Next
    Return "Estimated Total Size: " & readable.readable_bytes(sz)

End Function

''' <summary>
''' bHandled is never changed, so the hook always returns 0 and the dialog carries on with its own
''' processing.
''' </summary>
Private Function OFNHookProc(ByVal hwnd As Integer, ByVal uMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer

    Dim nmh As NMHDR
    Dim nCode As Integer, nID As Integer
    Dim cur As Camera
    Dim i As Integer
    Dim bHandled As Integer = 0

    Select Case uMsg
        Case WM_INITDIALOG
            ' initialize the camera "current" radio button
            SendMessageLong(GetDlgItem(hwnd, IDC_CURRENT), BM_SETCHECK, BST_CHECKED, 0)
            ' associate the check boxes with the camera objects
            AssociateCameras2IDs()
            ' Disable all the check boxes in prep for the first filter call
            For i = IDC_CAM1 To IDC_CAM16
                ' Disables all sixteen boxes, including those with no camera. Only the Selected
                ' radio button enables them again, and then only the mapped ones.
                EnableWindow(GetDlgItem(hwnd, i), 0)
            Next
            Application.DoEvents()
            ' Check the current camera check box, if it's available. The Current radio button is
            ' checked, so only that camera is selected, whatever an earlier pass left selected.
            For Each cur In m_cameras
                cur.SetSelected(False)
            Next
            Try
                ' Item throws when m_sCurrent is not a key, including when it is empty. The catch
                ' then leaves every check box as it was.
                cur = m_cameras.Item(m_sCurrent)
                cur.SetSelected(True)
                If cur.GetCtrlID <> 0 Then
                    SendMessageLong(GetDlgItem(hwnd, cur.GetCtrlID), BM_SETCHECK, BST_CHECKED, 0)
                End If
            Catch ex As Exception
            End Try
            ' partial size estimate
            SetWindowText(GetDlgItem(hwnd, IDC_TOTAL_SIZE), SizeEst())
        Case WM_NOTIFY
            ' Copies the three header fields from the pointer in lParam.
            CopyMemory(nmh, lParam, Marshal.SizeOf(nmh))
            ' Every notification branch only pumps pending messages. No state is changed here.
            Select Case nmh.code
                Case CDN_INCLUDEITEM
                    Application.DoEvents()
                Case CDN_INITDONE
                    Application.DoEvents()
                Case CDN_SELCHANGE
                    Application.DoEvents()
                Case CDN_FOLDERCHANGE
                    Application.DoEvents()
                Case CDN_HELP
                    Application.DoEvents()
                Case CDN_FILEOK
                    Application.DoEvents()
                Case CDN_SHAREVIOLATION
                    Application.DoEvents()
                Case CDN_TYPECHANGE
                    Application.DoEvents()
            End Select
        Case WM_COMMAND
            ' The high word of wParam holds the notification code, and the low word holds the
            ' control ID.
            nCode = GetHiWord(wParam)
            Select Case nCode
                Case EN_CHANGE
                ' Clicks on any button in the dialog reach here, including the standard ones that
                ' match no case below, and the size label is refreshed after each one.
                Case BN_CLICKED
                    nID = GetLoWord(wParam)
                    Select Case nID
                        Case IDC_ALL
                            ' In WM_COMMAND, lParam is the handle of the clicked control. Nonzero
                            ' means the radio button is now checked.
                            If SendMessageLong(lParam, BM_GETCHECK, 0, 0) Then
                                For Each cur In m_cameras
                                    cur.SetSelected(True)
                                Next
                                ' In All mode every camera is selected, including those with no
                                ' check box, and the boxes are disabled so they cannot change the
                                ' selection.
                                EnableCamera(hwnd, False)
                            End If
                        Case IDC_CURRENT
                            If SendMessageLong(lParam, BM_GETCHECK, 0, 0) Then
                                For Each cur In m_cameras
                                    cur.SetSelected(False)
                                Next
                                Try
                                    ' Item throws when m_sCurrent is not a key. The catch then
                                    ' leaves every camera deselected.
                                    m_cameras.Item(m_sCurrent).SetSelected(True)
                                Catch ex As Exception
                                End Try
                                EnableCamera(hwnd, False)
                            End If
                        Case IDC_SELECTED
                            If SendMessageLong(lParam, BM_GETCHECK, 0, 0) Then
                                ' Copies the visible box states into the cameras. Cameras without
                                ' a box keep the flag the previous mode set. For example, after
                                ' All, such a camera stays selected.
                                EnableCamera(hwnd, True)
                                ' save the current state of the camera check boxes
                                For Each cur In m_cameras
                                    If cur.GetCtrlID <> 0 Then
                                        cur.SetSelected(SendMessageLong(GetDlgItem(hwnd, cur.GetCtrlID), BM_GETCHECK, 0, 0) = BST_CHECKED)
                                    End If
                                Next
                            End If
                        ' Covers control IDs 1004 through 1019.
                        Case IDC_CAM1 To IDC_CAM16
                            For Each cur In m_cameras
                                ' Matches by the control ID that AssociateCameras2IDs stored, so a
                                ' camera with ID 0 never matches.
                                If cur.GetCtrlID = nID Then
                                    cur.SetSelected(SendMessageLong(lParam, BM_GETCHECK, 0, 0) = BST_CHECKED)
                                End If
                            Next
                    End Select
                    ' refresh partial size estimate
                    SetWindowText(GetDlgItem(hwnd, IDC_TOTAL_SIZE), SizeEst())
                    Application.DoEvents()
            End Select
        ' No cleanup is done on destroy.
        Case WM_DESTROY
        Case WM_NCDESTROY
        Case Else
    End Select
    Return bHandled

End Function

End Class
