' STAND-IN for SimConnect: the enums, data structures and received-message classes the programs name, with only the members they use.
Namespace LockheedMartin.Prepar3D.SimConnect

    Public Enum SIMCONNECT_DATATYPE
        INT32 = 1
        INT64
        FLOAT64
        LATLONALT
    End Enum

    Public Enum SIMCONNECT_PERIOD
        VISUAL_FRAME = 2
        SECOND = 4
    End Enum

    Public Enum SIMCONNECT_DATA_REQUEST_FLAG
        [DEFAULT] = 0
        CHANGED = 1
    End Enum

    Public Enum SIMCONNECT_SIMOBJECT_TYPE
        USER = 0
    End Enum

    Public Enum SIMCONNECT_EVENT_FLAG
        GROUPID_IS_PRIORITY = &H10
    End Enum

    Public Enum SIMCONNECT_GROUND_INFO_LATLON_FORMAT
        RADIANS = 0
    End Enum

    Public Enum SIMCONNECT_GROUND_INFO_ALT_FORMAT
        FEET = 1
    End Enum

    ''' <summary>The programs pass the source as a number; the stand-in has one ground and ignores it.</summary>
    Public Enum SIMCONNECT_GROUND_INFO_SOURCE_FLAG
        NONE = 0
    End Enum

    ''' <summary>Latitude and longitude in degrees, altitude in feet.</summary>
    Public Structure SIMCONNECT_DATA_LATLONALT
        Public Latitude As Double
        Public Longitude As Double
        Public Altitude As Double
    End Structure

    Public Structure SIMCONNECT_DATA_INITPOSITION
        Public Latitude As Double
        Public Longitude As Double
        Public Altitude As Double
        Public Heading As Double
        Public OnGround As UInteger
    End Structure

    Public Structure SIMCONNECT_DATA_GROUND_INFO
        Public fAlt As Double
    End Structure

    Public Class SIMCONNECT_RECV
    End Class

    Public Class SIMCONNECT_RECV_OPEN
        Inherits SIMCONNECT_RECV
    End Class

    Public Class SIMCONNECT_RECV_EXCEPTION
        Inherits SIMCONNECT_RECV
        Public dwException As UInteger
        ''' <summary>1-based index of the argument that was wrong, 0 when none.</summary>
        Public dwIndex As UInteger
    End Class

    Public Class SIMCONNECT_RECV_SIMOBJECT_DATA
        Inherits SIMCONNECT_RECV
        Public dwRequestID As UInteger
        ''' <summary>One element: the registered structure filled in, or the single value.</summary>
        Public dwData As Object()
    End Class

    Public Class SIMCONNECT_RECV_SIMOBJECT_DATA_BYTYPE
        Inherits SIMCONNECT_RECV_SIMOBJECT_DATA
    End Class

    Public Class SIMCONNECT_RECV_ASSIGNED_OBJECT_ID
        Inherits SIMCONNECT_RECV
        Public dwRequestID As UInteger
        Public dwObjectID As UInteger
    End Class

    Public Class SIMCONNECT_RECV_EVENT
        Inherits SIMCONNECT_RECV
        Public uEventID As UInteger
        Public dwData As UInteger
    End Class

    Public Class SIMCONNECT_RECV_GROUND_INFO
        Inherits SIMCONNECT_RECV
        Public dwRequestID As UInteger
        Public rgData As Object()
    End Class

End Namespace
