''' <summary>
''' Defines string codes for sensor, switch and reporting events; the same digit is reused across
''' groups, so a value can only be told apart by the group it is checked against.
''' </summary>
Module zalreto


    '----------------------
    '传感器及开关定义，与 GPS通讯协议中定义的一致
    '报警
    Public Const ZALRETO_SENSOR_ALARM As String = "3" 'closed, means '警报防盗            
    Public Const ZALRETO_SENSOR_IGNITION As String = "4"  'means '点火开关            
    Public Const ZALRETO_SENSOR_STOP As String = "5"  'means '断油电                      
    Public Const ZALRETO_SENSOR_BRAKE As String = "6" 'means '手刹闸                      
    Public Const ZALRETO_SENSOR_WARN As String = "7"  'means '紧急按钮                    
    Public Const ZALRETO_SENSOR_1EX As String = "8"
    Public Const ZALRETO_SENSOR_2EX As String = "9"
    ''' <summary>
    ''' Breaks the ascending run above: "2" comes after "9".
    ''' </summary>
    Public Const ZALRETO_SENSOR_3EX As String = "2"

    ''' <summary>
    ''' The only code that is not a single digit.
    ''' </summary>
    Public Const ZALRETO_SENSOR_CAMERA As String = "camera"


    ''' <summary>
    ''' AL1 to AL8 map to "2" through "9" in order, so AL2 has the same string as ALARM, "3".
    ''' </summary>
    Public Const ZALRETO_SENSOR_AL1 As String = "2"
    Public Const ZALRETO_SENSOR_AL2 As String = "3"
    Public Const ZALRETO_SENSOR_AL3 As String = "4"
    Public Const ZALRETO_SENSOR_AL4 As String = "5"
    Public Const ZALRETO_SENSOR_AL5 As String = "6"
    Public Const ZALRETO_SENSOR_AL6 As String = "7"
    Public Const ZALRETO_SENSOR_AL7 As String = "8"
    Public Const ZALRETO_SENSOR_AL8 As String = "9"


    ''' <summary>
    ''' Shares "2" with 3EX and AL1.
    ''' </summary>
    Public Const ZALRETO_SENSOR_WAKE As String = "2"

    '定时上报
    Public Const ZALRETO_SENSOR_TIMER As String = "4"

    '定点拍照或者上报
    Public Const ZALRETO_SENSOR_EXPIRED As String = "5"

    '从界面的相关按钮呼叫定时定点的功能
    Public Const ZALRETO_SENSOR_ENABLED As String = "6"


End Module
