''' <summary>
''' Every value except NONE is a distinct power of two, so states can be combined and tested as
''' bit flags. 256 to 2048 and 32768 are unused. Without a Flags attribute, ToString on a
''' combined value prints the number.
''' </summary>
Public Enum PeldeVexCallStateEnum

    ''' <summary>
    ''' No state
    ''' </summary>
    ORGDATA_CALLSTATE_NONE = 0

    ''' <summary>
    ''' Some error occured.
    ''' </summary>
    ORGDATA_CALLSTATE_ERROR = 1

    ''' <summary>
    ''' No active call.
    ''' </summary>
    ORGDATA_CALLSTATE_IDLE = 2

    ''' <summary>
    ''' The call is being offered to the station as an incoming call. 
    ''' </summary>
    ORGDATA_CALLSTATE_OFFERING = 4

    ''' <summary>
    ''' The phone number is being dialed.
    ''' </summary>
    ORGDATA_CALLSTATE_DIALING = 8

    ''' <summary>
    ''' The remote party's phone is ringing. 
    ''' </summary>
    ORGDATA_CALLSTATE_PROCEEDING = 16

    ''' <summary>
    ''' The remote phone is ringing.
    ''' </summary>
    ORGDATA_CALLSTATE_RINGBACK = 32

    ''' <summary>
    ''' The remote party has picked up the phone.
    ''' </summary>
    ORGDATA_CALLSTATE_CONNECTED = 64

    ''' <summary>
    ''' The remote party has hung up.
    ''' </summary>
    ORGDATA_CALLSTATE_DISCONNECTED = 128

    ''' <summary>
    ''' About to transition to another state.
    ''' </summary>
    ORGDATA_CALLSTATE_NEW = 4096

    ''' <summary>
    ''' The active call has been put on hold and a transfer is being prepared.
    ''' </summary>
    ORGDATA_CALLSTATE_ONHOLDPENDTRANSFER = 8192

    ''' <summary>
    ''' The active call has been put on hold.
    ''' </summary>
    ORGDATA_CALLSTATE_ONHOLD = 16384

    ''' <summary>
    ''' The active call has been put on hold as part of a conference call
    ''' </summary>
    ORGDATA_CALLSTATE_CONFERENCED = 65536

End Enum
