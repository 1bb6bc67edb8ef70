' Numbers device types 1 to 27 in sequence, with 6 named Reserved. No member has the value 0, so a
' zero byte converted to t_devtype matches no name.
Option Strict On
Option Explicit On


''' <summary>
''' The underlying type is Integer, so under Option Strict On a Byte value needs an explicit
''' conversion to this enum.
''' </summary>
Public Enum t_devtype
    _400_CP_Station = 1
    _404_CP_Station = 2
    _408_CP_Station = 3
    _804_CP_Station = 4
    _808_CP_Station = 5
    Reserved = 6
    D8000_Button_Entry_Station = 7
    D8000_Remote_Station = 8
    D8000_LCD_Station = 9
    D4200_LCD_Station = 10
    Contact_Closure_Station = 11
    D4200_Entry_Station = 12
    D8000_Slider_Station = 13
    RS_232 = 14
    A_V_Interface_Station = 15
    D4200_Ceiling_I_R_Receiver_Station = 16
    D8000_Ceiling_I_R_Receiver_Station = 17
    NPC_Node = 18
    D4200_Room_Combine_Station = 19
    Scheduler_Station = 20
    Z_Max_Digital_Switch_Entry_Station = 21
    Z_Max_Control_Module = 22
    Mecho_Shade = 23
    D4006 = 24
    D4104 = 25
    D4106 = 26
    D4206 = 27

End Enum
