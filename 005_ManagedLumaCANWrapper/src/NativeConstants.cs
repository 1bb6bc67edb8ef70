/// <summary>
/// Compile-time constants: integer switches, sizes, error codes and byte indices, plus string
/// constants whose text is C preprocessor macro bodies. None of the members has behavior. The
/// integers can be used directly from C#. The string values are plain text here, and nothing in
/// this class evaluates them. Many switches share the value 1, so only their names tell them apart.
/// </summary>
public class NativeConstants
{
    public const string _hd_ObvavanCAN_Layer5 = "";
    public const string _hd_ObvavanCAN_FwdDeclAndError = "";
    public const string _hd_ObvavanCAN_validate = "";
    public const string _hd_ObvavanCAN_config = "";
    public const string _hd_ObvavanCAN_NodeMsgConfig = "";
    /// <summary>
    /// Every TRANSMIT_ and RECEIVE_ constant in this class equals 1, so they differ only by name
    /// and comparing one with another always gives equal.
    /// </summary>
    public const int TRANSMIT_NODE_ID_QUERY = 1;
    public const int TRANSMIT_NODE_LOCATE = 1;
    public const int RECEIVE_NODE_LOCATE = 1;
    public const int RECEIVE_NODE_ID_RESPONSE = 1;
    public const string _hd_ObvavanCAN_ChannelMsgConfig = "";
    public const int RECEIVE_CHANNEL_FADE = 1;
    public const int RECEIVE_CHANNEL_TIMED_OFF = 1;
    public const int RECEIVE_CHANNEL_BLINK_WARN = 1;
    public const int RECEIVE_CHANNEL_RELINQUISH = 1;
    public const int RECEIVE_CHANNEL_STATUS_QUERY = 1;
    public const int RECEIVE_CHANNEL_STATUS_RESPONSE = 1;
    public const int RECEIVE_CHANNEL_BLINK = 1;
    public const int TRANSMIT_CHANNEL_FADE = 1;
    public const int TRANSMIT_CHANNEL_TIMED_OFF = 1;
    public const int TRANSMIT_CHANNEL_BLINK_WARN = 1;
    public const int TRANSMIT_CHANNEL_RELINQUISH = 1;
    public const int TRANSMIT_CHANNEL_STATUS_QUERY = 1;
    public const int TRANSMIT_CHANNEL_STATUS_RESPONSE = 1;
    public const int TRANSMIT_CHANNEL_BLINK = 1;
    public const string _hd_ObvavanCAN_SystemMsgConfig = "";
    public const int TRANSMIT_SYSTEM_TIME_QUERY = 1;
    public const int RECEIVE_SYSTEM_TIME_QUERY = 1;
    public const int TRANSMIT_SYSTEM_TIME_RESPONSE = 1;
    public const int RECEIVE_SYSTEM_TIME_RESPONSE = 1;
    public const int TRANSMIT_SYSTEM_DATE_QUERY = 1;
    public const int RECEIVE_SYSTEM_DATE_QUERY = 1;
    public const int TRANSMIT_SYSTEM_DATE_RESPONSE = 1;
    public const int RECEIVE_SYSTEM_DATE_RESPONSE = 1;
    public const int TRANSMIT_SYSTEM_BEHAVIOR_QUERY = 1;
    public const int RECEIVE_SYSTEM_BEHAVIOR_QUERY = 1;
    public const int TRANSMIT_SYSTEM_BEHAVIOR_PUBLISH = 1;
    public const int RECEIVE_SYSTEM_BEHAVIOR_PUBLISH = 1;
    public const string _hd_ObvavanCAN_MemoryMsgConfig = "";
    public const int TRANSMIT_APP_MEMORY_TRANSFER_REQUEST = 1;
    public const int RECEIVE_APP_MEMORY_TRANSFER_REQUEST = 1;
    public const int TRANSMIT_APP_MEMORY_TRANSFER_ACK = 1;
    public const int RECEIVE_APP_MEMORY_TRANSFER_ACK = 1;
    public const int TRANSMIT_FILE_MEMORY_TRANSFER_REQUEST = 1;
    public const int RECEIVE_FILE_MEMORY_TRANSFER_REQUEST = 1;
    public const int TRANSMIT_FILE_MEMORY_TRANSFER_ACK = 1;
    public const int RECEIVE_FILE_MEMORY_TRANSFER_ACK = 1;
    public const int TRANSMIT_LOCAL_DEVICE_UPDATE_REQUEST = 1;
    public const int RECEIVE_LOCAL_DEVICE_UPDATE_REQUEST = 1;
    public const int TRANSMIT_LOCAL_DEVICE_UPDATE_ACK = 1;
    public const int RECEIVE_LOCAL_DEVICE_UPDATE_ACK = 1;
    public const int TRANSMIT_BLOCK_MEMORY_TRANSFER_REQUEST = 1;
    public const int RECEIVE_BLOCK_MEMORY_TRANSFER_REQUEST = 1;
    public const int TRANSMIT_BLOCK_MEMORY_TRANSFER_ACK = 1;
    public const int RECEIVE_BLOCK_MEMORY_TRANSFER_ACK = 1;
    public const int TRANSMIT_PROPERTY_WRITE = 1;
    public const int RECEIVE_PROPERTY_WRITE = 1;
    public const int TRANSMIT_PROPERTY_WRITE_ACK = 1;
    public const int RECEIVE_PROPERTY_WRITE_ACK = 1;
    public const int TRANSMIT_PROPERTY_QUERY = 1;
    public const int RECEIVE_PROPERTY_QUERY = 1;
    public const int TRANSMIT_PROPERTY_RESPONSE = 1;
    public const int RECEIVE_PROPERTY_RESPONSE = 1;
    public const string _hd_ObvavanCAN_GroupMsgConfig = "";
    public const int RECEIVE_GROUP_FADE = 1;
    public const int RECEIVE_GROUP_TIMED_OFF = 1;
    public const int RECEIVE_GROUP_BLINK_WARN = 1;
    public const int RECEIVE_GROUP_RELINQUISH = 1;
    public const int RECEIVE_GROUP_STATUS_QUERY = 1;
    public const int RECEIVE_GROUP_STATUS_RESPONSE = 1;
    public const int RECEIVE_GROUP_BLINK = 1;
    public const int TRANSMIT_GROUP_FADE = 1;
    public const int TRANSMIT_GROUP_TIMED_OFF = 1;
    public const int TRANSMIT_GROUP_BLINK_WARN = 1;
    public const int TRANSMIT_GROUP_RELINQUISH = 1;
    public const int TRANSMIT_GROUP_STATUS_QUERY = 1;
    public const int TRANSMIT_GROUP_STATUS_RESPONSE = 1;
    public const int TRANSMIT_GROUP_BLINK = 1;
    public const string _hd_ObvavanCAN_SensorMsgConfig = "";
    public const int TRANSMIT_INPUT_DEVICE_QUERY = 1;
    public const int RECEIVE_INPUT_DEVICE_QUERY = 1;
    public const int TRANSMIT_INPUT_DEVICE_PUBLISH = 1;
    public const int RECEIVE_INPUT_DEVICE_PUBLISH = 1;
    public const string _hd_ObvavanCAN_NetworkMsgConfig = "";
    public const int TRANSMIT_SUBNET_QUERY = 1;
    public const int RECEIVE_SUBNET_QUERY = 1;
    public const int TRANSMIT_SUBNET_PUBLISH = 1;
    public const int RECEIVE_SUBNET_PUBLISH = 1;
    public const string _hd_ObvavanCAN_PanelMsgConfig = "";
    /// <summary>
    /// swap16 text reverses the two low bytes of x: 0x1234 masks to 0x34 and shifts to 0x3400, then
    /// ORs in 0x12 from the right shift, giving 0x3412.
    /// </summary>
    public const string swap16 = "(x) ( (((x)&0xFF)<<8) | (((x)>>8)&0xFF) )";
    /// <summary>
    /// swap32 text reverses all four bytes, moving byte 0 to byte 3 and byte 3 to byte 0 and
    /// swapping the middle two, so 0x11223344 becomes 0x44332211.
    /// </summary>
    public const string swap32 = "(x) ( (((x)&0xFF)<<24) | (((x)>>24)&0xFF) | (((x)&0x0000FF00)<<8) | (((x)&0x00FF0000)>>8) )";
    /// <summary>
    /// The htonl and htons texts expand straight to the swaps, with no host byte-order test in the
    /// text.
    /// </summary>
    public const string ObvavanCAN_htonl = "(a) swap32(a)";
    public const string ObvavanCAN_htons = "(a) swap16(a)";
    /// <summary>
    /// Error codes are negative, from ERR_FAIL at -1 down to ERR_RESOURCE at -5, and SUCCESS is 0,
    /// so a result below zero marks an error.
    /// </summary>
    public const int ERR_RESOURCE = -5;
    public const int ERR_OPERATION = -4;
    public const int ERR_RANGE = -3;
    public const int ERR_DOMAIN = -2;
    public const int ERR_FAIL = -1;
    public const int SUCCESS = 0;
    public const int FAR_LEFT = 0;
    public const string BSP_IS_UNIT_TEST = "";
    public const string LumaCAN_FEATURE_API_PRIORITY_OVERIDE = "";
    /// <summary>
    /// ASSERT text calls cppAssert with the stringified expression and its source position only
    /// when the expression evaluates false.
    /// </summary>
    public const string ASSERT = "(expr) if(!(expr)) cppAssert(#expr, __LINE__, __FILE__)";
    /// <summary>
    /// The two queue depths, both config counts and LumaCAN_MESSAGE_SIZE all equal 128.
    /// </summary>
    public const int ObvavanCAN_TX_QUEUE_NUM = 128;
    public const int ObvavanCAN_RX_QUEUE_NUM = 128;
    public const int LumaCAN_REPLY_BAG_NUM = 4;
    public const int LumaCAN_DEFRAG_BAG_NUM = 4;
    public const string COMPILE_PACKED = "";
    public const int MAX_SUPPORTED_MULTICAST_ADDRESSES = 10;
    public const int CONFIG_CHANNEL_COUNT = 128;
    public const int CONFIG_GROUP_COUNT = 128;
    public const int LumaCAN_MESSAGE_SIZE = 128;
    public const int TX_HAL_CHANNEL_COUNT = 1;
    public const int TX_RESERVE_PRIORITY = 0;
    public const int TX_RESERVE_COUNT = 2;
    public const int TX_BUFFER_ABORT_LIMIT = 9;
    public const int L4_TIMEOUT = 100;
    public const int MAX_ITERATION = 3;
    public const string LC3 = "";
    /// <summary>
    /// Three message families are set to 1 (SYSTEM, MEMORY, CHANNEL) and five to 0 (NODE, GROUP,
    /// SENSOR, PANEL, NETWORK).
    /// </summary>
    public const int USING_NODE_MSG = 0;
    public const int USING_SYSTEM_MSG = 1;
    public const int USING_MEMORY_MSG = 1;
    public const int USING_CHANNEL_MSG = 1;
    public const int USING_GROUP_MSG = 0;
    public const int USING_SENSOR_MSG = 0;
    public const int USING_PANEL_MSG = 0;
    public const int USING_NETWORK_MSG = 0;
    public const int LAYER2_COUNT = 1;
    public const int VIRTUALLAYER2 = 0;
    public const int LAYER2_PORT_START = 1;
    /// <summary>
    /// These texts expand to argument-less calls of LockStack and UnlockStack.
    /// </summary>
    public const string OS_STACK_LOCK = "() LockStack()";
    public const string OS_STACK_UNLOCK = "() UnlockStack()";
    public const string CAN_RX_LAYER4_SIGNAL = "Layer4Signal";
    public const int RX_ACK_ENTRY_COUNT = 32;
    public const int TX_ACK_ENTRY_COUNT = 32;
    public const string TXACKTYPE = "uint16";
    public const int NETWORK_MSG_PRIORITY = 3;
    public const int LC3_ACK_NUMBER_LENGTH = 8;
    public const string LINK_MESSAGE = "(...)";
    public const string LINK_MESSAGE_1 = "(...)";
    public const int SAFETYCHECK = 1;
    public const int EXCLUDE_STREAMING = 0;
    /// <summary>
    /// These positive codes sit above SUCCESS, apart from the negative error range.
    /// </summary>
    public const int SUCCESS_DATA_PROCESSED = 1;
    public const int SUCCESS_NO_DATA_PROCESSED = 2;
    public const int OVERRIDE_ON = 1;
    public const int OVERRIDE_OFF = 0;
    /// <summary>
    /// BROADCAST_ADDRESS is 0xFF, the largest 8-bit value;
    /// LC3_DEFAULT_BROADCAST_ALL_SUBNETS_ALL_NODES below is 0xFFFF, the largest 16-bit value.
    /// </summary>
    public const int BROADCAST_ADDRESS = 255;
    public const int UNDEFINED_FLAGS = 0;
    /// <summary>
    /// The layer 5 limit of 121 is 2 less than this, the same count as positions MSG_NUM_INDEX 0
    /// and MSG_FLAG_INDEX 1 ahead of MSG_PAYLOAD_INDEX_0.
    /// </summary>
    public const int MAX_LC3_PAYLOAD_LAYER4 = 123;
    public const int MAX_LC3_PAYLOAD_LAYER5 = 121;
    /// <summary>
    /// Byte indices into a message: number at 0, flag byte at 1, then seven payload slots at 2
    /// through 8. This follows the same order as the messageNum and bitvector1 fields that lead
    /// several parameter structs.
    /// </summary>
    public const int MSG_NUM_INDEX = 0;
    public const int MSG_FLAG_INDEX = 1;
    public const int MSG_PAYLOAD_INDEX_0 = 2;
    public const int MSG_PAYLOAD_INDEX_1 = 3;
    public const int MSG_PAYLOAD_INDEX_2 = 4;
    public const int MSG_PAYLOAD_INDEX_3 = 5;
    public const int MSG_PAYLOAD_INDEX_4 = 6;
    public const int MSG_PAYLOAD_INDEX_5 = 7;
    public const int MSG_PAYLOAD_INDEX_6 = 8;
    /// <summary>
    /// BIT_0 to BIT_7 are bit positions, not masks; passed as bitpos to GET_BIT or SET_BIT, the
    /// mask is formed by 1 &lt;&lt; bitpos.
    /// </summary>
    public const int BIT_0 = 0;
    public const int BIT_1 = 1;
    public const int BIT_2 = 2;
    public const int BIT_3 = 3;
    public const int BIT_4 = 4;
    public const int BIT_5 = 5;
    public const int BIT_6 = 6;
    public const int BIT_7 = 7;
    /// <summary>
    /// GET_BIT text isolates one bit and shifts it down to 0 or 1: val 0b1010 with bitpos 3 gives
    /// 0b1000 &gt;&gt; 3 = 1. SET_BIT ORs the same mask into val in place.
    /// </summary>
    public const string GET_BIT = "(val,bitpos) ((val & (1 << bitpos))>> bitpos)";
    public const string SET_BIT = "(val,bitpos) ((val) |= (1 << (bitpos)))";
    public const int LC3_USE_CONFIGURED_ADDRESS_FULL = 0;
    public const int LC3_DEFAULT_BROADCAST_ALL_SUBNETS_ALL_NODES = 65535;
    public const string _hd_ObvavanCAN_StackProcess = "";
    public const string _hd_ObvavanCAN_Layer1 = "";
    public const string _hd_ObvavanCAN_Layer5_NodeMsg = "";
    /// <summary>
    /// Dispatch entry constants hold space-separated entry names as text, for example three node
    /// entries here, seven channel entries and twelve memory entries.
    /// </summary>
    public const string NODE_MSG_DISPATCH_ENTRY = "NODE_ID_QUERY_ENTRY                                      NODE_LOCATE_ENTRY                                     NODE_ID_RESPONSE_ENTRY";
    public const string _hd_ObvavanCAN_Layer5_ChannelMsg = "";
    public const string _hd_ObvavanCAN_Common = "";
    /// <summary>
    /// MSB_CHECK is 0x80 and MSB_BIT_MASK is 0x7F, complements within a byte: 0x85 &amp; 0x80 is
    /// nonzero, and 0x85 &amp; 0x7F leaves 0x05.
    /// </summary>
    public const int MSB_CHECK = 128;
    public const int MSB_BIT_MASK = 127;
    public const int Bit0_MASK = 1;
    /// <summary>
    /// MAX_CHANNEL_NUM and CHANNEL_OUT_OF_RANGE are both 32767, 0x7FFF, the largest 15-bit value.
    /// </summary>
    public const int MAX_CHANNEL_NUM = 32767;
    public const int MIN_CHANNEL_NUM = 0;
    public const int CHANNEL_OUT_OF_RANGE = 32767;
    /// <summary>
    /// MAX_GROUP_NUM is 65534, one below 0xFFFF; MIN_GROUP_NUM and GROUP_INVALID are both 0.
    /// </summary>
    public const int MAX_GROUP_NUM = 65534;
    public const int MIN_GROUP_NUM = 0;
    public const int GROUP_INVALID = 0;
    public const string CHANNEL_MSG_DISPATCH_ENTRY = "CHANNEL_FADE_DISPATCH_ENTRY                                          CHANNEL_TIMED_OFF_DISPATCH_ENTRY                                         CHANNEL_BLINK_WARN_DISPATCH_ENTRY                                         CHANNEL_RELINQUISH_DISPATCH_ENTRY                                         CHANNEL_STATUS_QUERY_DISPATCH_ENTRY                                         CHANNEL_STATUS_RESPONSE_DISPATCH_ENTRY                                         CHANNEL_BLINK_DISPATCH_ENTRY";
    public const string _hd_ObvavanCAN_Layer5_MemoryMsg = "";
    public const string MEMORY_MSG_DISPATCH_ENTRY = "APP_MEMORY_TRF_REQUEST_DISPATCH_ENTRY                                      APP_MEMORY_TRF_ACK_DISPATCH_ENTRY                                     FILE_MEMORY_TFR_REQUEST_DISPATCH_ENTRY                                     FILE_MEMORY_TRF_ACK_DISPATCH_ENTRY                                     LOCAL_DEVICE_UPDATE_REQUEST_DISPATCH_ENTRY                                     LOCAL_DEVICE_UPDATE_ACK_DISPATCH_ENTRY                                     MEMORY_BLOCK_TRANSFER_SEND_DISPATCH_ENTRY                                     MEMORY_BLOCK_TRANSFER_ACK_DISPATCH_ENTRY                                     PROPERTY_WRITE_DISPATCH_ENTRY                                     PROPERTY_WRITE_ACK_DISPATCH_ENTRY                                     PROPERTY_QUERY_DISPATCH_ENTRY                                     PROPERTY_RESPONSE_DISPATCH_ENTRY";
    public const string _hd_ObvavanCAN_Layer5_SystemMsg = "";
    public const string SYSTEM_MSG_DISPATCH_ENTRY = "SYSTEM_TIME_QUERY_ENTRY                                      SYSTEM_TIME_RESPONSE_ENTRY                                     SYSTEM_DATE_QUERY_ENTRY                                     SYSTEM_DATE_RESPONSE_ENTRY                                     SYSTEM_BEHAVIOR_QUERY_ENTRY                                     SYSTEM_BEHAVIOR_RESPONSE_ENTRY";
    public const string _hd_ObvavanCAN_Layer5_GroupMsg = "";
    public const string GROUP_MSG_DISPATCH_ENTRY = "GROUP_FADE_DISPATCH_ENTRY                                          GROUP_TIMED_OFF_DISPATCH_ENTRY                                         GROUP_BLINK_WARN_DISPATCH_ENTRY                                         GROUP_RELINQUISH_DISPATCH_ENTRY                                         GROUP_STATUS_QUERY_DISPATCH_ENTRY                                         GROUP_STATUS_RESPONSE_DISPATCH_ENTRY                                         GROUP_BLINK_DISPATCH_ENTRY";
    public const string _hd_ObvavanCAN_Layer5_SensorMsg = "";
    public const string SENSOR_MSG_DISPATCH_ENTRY = "OCCUPANCY_SENSOR_QUERY_ENTRY                                      OCCUPANCY_SENSOR_PUBLISH_ENTRY                                     PHOTOCELL_QUERY_ENTRY                                     PHOTOCELL_PUBLISH_ENTRY";
    public const string _hd_ObvavanCAN_Layer5_PanelMsg = "";
    public const string PANEL_MSG_DISPATCH_ENTRY = "BUTTON_STATUS_QUERY_ENTRY                                      BUTTON_STATUS_PUBLISH_ENTRY";
    public const string _hd_ObvavanCAN_Layer5_NetworkMsg = "";
    public const string NETWORK_MSG_DISPATCH_ENTRY = "SUBNET_QUERY_ENTRY                                      SUBNET_PUBLISH_ENTRY";
    /// <summary>
    /// The text defines an exported C function that forwards controlPtr and paramPtr to the
    /// Callbackinst member named by FUNCPTR when it is non-NULL, and otherwise returns LC3_SUCCESS.
    /// The string carries its own surrounding quotes and CR-LF breaks.
    /// </summary>
    public const string FUNCTION_CALLBACKINST = "\"(FUNC,PARAM,FUNCPTR) extern \"C\" Obvavan_CANErrorType FUNC(ObvavanCAN_ApplicationCallbackTypes *controlPtr, PARAM *paramPtr) \r\n{ \r\n    if (Callbackinst.FUNCPTR != NULL) \r\n        return (*Callbackinst.FUNCPTR)(controlPtr, paramPtr); \r\n    return LC3_SUCCESS; \r\n}\"";
    /// <summary>
    /// Same pattern for a parameterless void callback, which just returns when the pointer is NULL.
    /// </summary>
    public const string SIMPLEFUNCTION_CALLBACKINST = "\"(FUNC,FUNCPTR) extern \"C\" void FUNC(void) \r\n{ \r\n    if (Callbackinst.FUNCPTR != NULL) \r\n        return (*Callbackinst.FUNCPTR)(); \r\n    return; \r\n}\"";
}
