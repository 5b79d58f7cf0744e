''' <summary>
''' Holds one camera's index, key, selection flag, naming convention and control id, plus a file
''' name and folder that are set later through SetName and SetPath. GetVideoPath, GetSMIPath and
''' GetDBPath build file paths from those parts according to the convention, so SetName and SetPath
''' must run first. Until then both fields are Nothing, which VB concatenation treats as empty,
''' giving paths such as "\.avi".
''' </summary>
Friend Class Camera
    Protected m_nIndex As Integer
    Protected m_sKey As String
    Protected m_bSelected As Boolean

    Protected m_sName As String 'file name without extension
    Protected m_sPath As String 'folder path
    ''' <summary>
    ''' Holds one of the NamingConvention values. The path methods match the raw numbers 1 to 4 and
    ''' treat any other number as name only.
    ''' </summary>
    Protected m_nConvention As Integer

    Protected m_CtrlID As Integer

    ''' <summary>
    ''' VideoClip's NAMING_* numbers: camera first (long or short form) or camera last as a
    ''' numeric suffix.
    ''' </summary>
    Public Enum NamingConvention As Integer
        NUMERIC_LONG = VideoClip.NAMING_CAMERA_FIRST
        NUMERIC_SUFFIXED_LONG = VideoClip.NAMING_CAMERA_LAST
        NUMERIC = VideoClip.NAMING_CAMERA_FIRST_SHORT
        NUMERIC_SUFFIXED = VideoClip.NAMING_CAMERA_LAST_SHORT
    End Enum

    Public Sub New(ByVal nIndex As Integer, ByVal sKey As String, ByVal bSelected As Boolean, ByVal nNaming As Integer)
        m_nIndex = nIndex
        m_sKey = sKey
        m_bSelected = bSelected

        m_nConvention = nNaming

        ' The control id stays 0 until SetCtrlID stores one.
        m_CtrlID = 0
    End Sub

    Public Function GetIndex() As Integer
        Return m_nIndex
    End Function

    Public Function GetKey() As String
        Return m_sKey
    End Function

    Public Function GetCtrlID() As Integer
        Return m_CtrlID
    End Function

    Public Sub SetCtrlID(ByVal nID As Integer)
        m_CtrlID = nID
    End Sub

    Public Sub SetSelected(ByVal bSelected As Boolean)
        m_bSelected = bSelected
    End Sub

    Public Function IsSelected() As Boolean
        Return m_bSelected
    End Function

    Public Sub SetName(ByVal sName As String)
        m_sName = sName
    End Sub

    Public Sub SetPath(ByVal sPath As String)
        m_sPath = sPath
    End Sub

    Public Function GetNamingConvention() As Integer
        Return m_nConvention
    End Function

    ''' <summary>
    ''' Conventions 1 and 3 put the key before the name with an underscore, 2 and 4 put it after
    ''' with a hyphen, and any other value leaves it out. With path v, key 00 and name clip this
    ''' gives v\00_clip.avi, v\clip-00.avi or v\clip.avi.
    ''' </summary>
    Public Function GetVideoPath() As String
        Select Case m_nConvention

            Case 1, 3
                ' gsx20091030.avi
                ' 2h-9cd-0f-b-20091030.avi
                Return m_sPath + "\" + m_sKey + "_" + m_sName + ".avi"

            Case 2, 4
                'gsx20091030-00.avi
                '20091030-00.avi ??singleton?
                Return m_sPath + "\" + m_sName + "-" + m_sKey + ".avi"

            Case Else
                Return m_sPath + "\" + m_sName + ".avi"
        End Select
    End Function

    ''' <summary>
    ''' Mirrors GetVideoPath case for case with the .smi extension, so both files for a camera share
    ''' one folder and base name.
    ''' </summary>
    Public Function GetSMIPath() As String
        Select Case m_nConvention
            Case 1, 3
                Return m_sPath + "\" + m_sKey + "_" + m_sName + ".smi"

            Case 2, 4
                Return m_sPath + "\" + m_sName + "-" + m_sKey + ".smi"

            Case Else
                Return m_sPath + "\" + m_sName + ".smi"
        End Select
    End Function

    ''' <summary>
    ''' Never uses m_sKey: conventions 2 and 4 append a fixed -00, and every other value uses the
    ''' bare name, so all cameras with the same name and folder get the same .db path.
    ''' </summary>
    Public Function GetDBPath() As String
        Select Case m_nConvention
            Case 2, 4
                Return m_sPath + "\" + m_sName + "-00.db"

            Case Else
                Return m_sPath + "\" + m_sName + ".db"
        End Select
    End Function

End Class
