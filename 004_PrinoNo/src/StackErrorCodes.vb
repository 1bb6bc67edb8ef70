''' <summary>
''' Groups the error and status codes used by the stack.
''' </summary>
Public Class StackErrorCodes

    Friend Enum LumaCanError
        ''' <summary>
        ''' ReplyBuffer raises this value for any exception in SendToSubnet.
        ''' </summary>
        DuplicateStackError = 0
    End Enum

    ''' <summary>
    ''' Members without a value count up from 0, so CanErrIn_Param is 0 and
    ''' CanErr_ReceivedBufferOutOfMemory is 20.
    ''' </summary>
    Friend Enum KvaserError
        CanErrIn_Param 'Error in one of the parameters 
        CanErr_NoMsgInQueue   'There were no messages in the receive queue
        CanErr_ChannelNotFound  'The channel you are trying to access doesn't exist.
        CanErr_OutOfMemory  'Windows could not allocate memory
        CanErr_NoChannels      '   No channels of the requested type were found. For example, this error can occur if you use the function canOpenChannel() with the parameter canWANTEXCL.
        CanErr_Timeout 'There was a timeout
        CanErr_LibraryNotInialized
        CanErr_TooManyOpenChannelCalls
        CanErr_APICallIsInvalid
        CanErr_DriverFailure
        CanErr_TransmitBufferOverflow
        CanErr_HardwareFailure  'A hardware error has been detected
        CanErr_DriverLoadFailed  'The kernel driver couldn't be loaded
        CanErr_WrongVersion 'The kernel driver version (canlib32.dll version) is incorrect
        CanErr_FailedToInialize 'The computer does not have enough free resources
        CanErr_KernelFailure 'The kernel driver could not be started successfully.
        CanErr_DriverIOFailed 'An error occurred when reading or writing to the Kvaser Kernel driver
        CanErr_License
        CanErr_AccessDenied
        CanErr_NotImplemented
        CanErr_ReceivedBufferOutOfMemory 'Allocate memory failed in a receiving function , Windows could not allocate memory when a function was called with the parameter canNOTIFY_REC_BUFFER_OFF


        ''' <summary>
        ''' These single-bit values can be combined and tested with And, but they share numbers with
        ''' the members above: 1 is also CanErr_NoMsgInQueue and 16 is CanErr_DriverIOFailed.
        ''' </summary>
        CanMSG_RTR = 1 'Messages received is remote frame request
        CanMSG_STD = 2 'messags received is standard CAN message (11)
        CanMSG_EXT = 4  'Message received contains an extended CAN message (29 bits)
        CanMSS_WakeUP = 8   ' A message was sent or received while the CAN bus was sleeping from the last time during a SetBusOnOf
        CanMSG_Error_Frame = 32         'A error fram was received
        CanMSG_NERR = 16                'Message received with a received flag
        CanMSG_TXACK = 64
        CanMSG_TXRQ = 128       'Message is requeported sent 
        CanMSG_MSGERR_HW_Overrun = 512
        CanMSG_MSGERR_SW_OVERRUN = 1024

    End Enum


    Friend Enum FlashStatusUpdate
        FlashStopped
    End Enum

    Friend Enum DotNetStackException
        GeneralException = 0
    End Enum

End Class
