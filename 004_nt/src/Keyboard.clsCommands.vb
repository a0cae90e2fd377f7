' Holds the default key patterns for each user-interface command as comma-separated strings.
' clsDeviceKeys.IsCommand and clsPS2Keys.IsCommand compare these against the string built for a
' key event. Device patterns follow DeviceKeyString: B with the pressed braille keys (9 and 0 for
' the two extra keys, then the dots), D for display keys, W for joystick directions, S for
' function keys, R, and P with the number of routing keys pressed. Keyboard patterns are a quoted
' lowercase key name or character followed by the modifier letters s, c, a and w, in that order.
' InitAbstractionTables may overwrite these fields from a localized XML file.
Imports System.Windows.Forms

Partial Public Class Keyboard
    '-----------------------------------------------------------------------------------------------------------------------------
    '   clsCommands
    '-----------------------------------------------------------------------------------------------------------------------------

    Public Class clsCommands
        ''' <summary>
        ''' Parts must appear in the order the key strings are built, so "'home'sc" matches
        ''' Shift+Ctrl+Home, while "'home'cs" could never match.
        ''' </summary>
        Public Help As String = "B926,B9026,'f1'"

        ''' <summary>
        ''' Autoscroll uses this field to choose the key it synthesizes: only the exact value "D2"
        ''' makes it send D2, and anything else sends D5.
        ''' </summary>
        Public Scoll_Left As String = "D2"
        Public Scoll_Right As String = "D5"

        Public Menu_Open As String = "B935,B9035"
        Public Menu_Close As String = "B35,B935,B9035,B78,B978,B9078,D4"
        Public Menu_Prev As String = "B3,B93,B903,D1,W1,'up'"
        Public Menu_Next As String = "B6,B96,B906,D3,W3,'down'"
        Public Menu_MoveToParent As String = "B1,B91,B901,D13,W2,'left'"
        Public Menu_OpenChild As String = "B4,B94,B904,D46,W4,'right'"
        ''' <summary>
        ''' P1 means exactly one routing key at any position; the position itself is read separately
        ''' from the event.
        ''' </summary>
        Public Menu_ActivateItem As String = "B9,B90,D6,W5,P1,'return'"
        Public Menu_First As String = "B91237,B901237,'home','home'c"
        Public Menu_Last As String = "B94568,B904568,'end','end'c"

        ''' <summary>
        ''' "'tab's" is Tab with Shift, because PS2KeyString appends s after the quoted name.
        ''' </summary>
        Public Dialog_Prev As String = "B913,B9013,D13,W1,B3,B93,B903,D1,'tab's,'up'"
        Public Dialog_Next As String = "B946,B9046,D46,W3,B6,B96,B906,D3,'tab','down'"
        Public Button_Activate As String = "B9,B0,B90,D6,W5,P1,'return','space'"                                      'Shifted command C10 = enter or space depending on buttontype
        Public Button_ActivateDefaultButton As String = "B9,B90,D6,W5,'return'"
        Public Button_ActivateCancelButton As String = "B978,B9078,D4,'escape'"
        Public CheckBox_Toggle As String = "B0,B901,B91,B1,B904,B94,B4,W2,W4,P1,'left','right','space'"
        ''' <summary>
        ''' An empty pattern splits into one empty token, which can match only a device event whose
        ''' key string is also empty.
        ''' </summary>
        Public CheckBox_Check As String = ""
        Public CheckBox_Uncheck As String = ""

        Public List_Prev As String = "B1,B91,B901,D1,W2,'left'"                                                           'Shifted command C13 = C31 nach oben
        Public List_Next As String = "B4,B94,B904,D3,W4,'right'"                                                          'Shifted command C16 = C33 nach unten
        Public List_First As String = "B91237,B901237,'home','home'c"
        Public List_Last As String = "B94568,B904568,'end','end'c"

        Public Tree_Prev As String = "B93,B903,W1,D1,'up'"
        Public Tree_Next As String = "B96,B906,W3,D3,'down'"
        Public Tree_First As String = "B91237,B901237,'home','home'c"
        Public Tree_Last As String = "B94568,B904568,'end','end'c"
        Public Tree_MoveToParent As String = "B91,B901,W2,D4,'left','back'"
        Public Tree_OpenChild As String = "B94,B904,W4,'right'"
        Public Tree_ActivateItem As String = "B9,B90,W5,D6,P1,'return'"
        Public Tree_ToggleMarkingOfItem As String = "B0,B936,'space'"
        Public Tree_ClearMarkings As String = "B978,B9078,D4,'escape'"
        Public Tree_MarkPrev As String = "'up's"
        Public Tree_MarkNext As String = "'down's"
        Public Tree_MarkToFirst As String = "'home's,'home'sc"
        Public Tree_MarkToLast As String = "'end's,'end'sc"

        Public CopyToClipboard As String = "B9148,B90148,'c'c"
        Public PasteFromClipboard As String = "B912368,B9012368,'v'c"

        Public Char_Prev As String = "B91,B901,W2,'left'"
        Public Char_Next As String = "B94,B904,W4,'right'"
        Public Char_Current As String = "B914,B9014"
        Public Word_Prev As String = "B92,B902,'left'c"
        Public Word_Next As String = "B95,B905,'right'c"
        Public Word_Current As String = "B925,B9025"
        Public SpeakWholeText As String = "B9123456,B90123456"

        Public Del_CharPrev As String = "B917,B9017"
        Public Del_CharCurrent As String = "B9147,B90147,B947,B9047" 'Deleting the character under the cursor
        Public Del_WordLeft As String = "B927,B9027"
        Public Del_WordRight As String = "B957,B9057"
        Public Del_WordCurrent As String = "B9257,B90257"
        Public Del_MarkedBlock As String = "B97,B907"
        Public Delete As String = "'delete'"

        Public TextBox_BeginningOfText As String = "B9123,B90123,D12,'home'"
        Public TextBox_EndOfText As String = "B9456,B90456,D23,'end'"
        Public TextBox_DelToBeginning As String = "B91237,B901237"
        Public Review_BrlCode As String = ""
        ''' <summary>
        ''' "Bs" stands for B9 and B90 (and B0 in conversational style), because IsCommand rewrites
        ''' the pressed key string that way before comparing; "Bs17" therefore matches B917 and
        ''' B9017.
        ''' </summary>
        Public BackSpace As String = "Bs17,'back'"
        Public BackSpace_B7 As String = "B7"
        Public CarriageReturn As String = "Bs458,'return'"
        Public CarriageReturn_B8 As String = "B8"
        ''' <summary>
        ''' B7P1 is dot 7 held together with one routing key.
        ''' </summary>
        Public RoutingButtonDelete As String = "B7P1,B97P1,B907P1"
        Public TextBox_LinePrev As String = "W1,D1,'up'"
        Public TextBox_LineNext As String = "W3,D3,'down'"
        Public TextBox_LineLeft As String = "Bs12"
        Public TextBox_LineRight As String = "Bs45"

        Public MsgBox_Exit As String = "B9,B0,B90,B978,B9078,D4,D5,D6,W5,P1,'escape','return','space'"
        Public MsgBox_Navigate As String = "D2,D5,D12,D23"
        Public SpkSettingUp As String = "W4,D3"
        Public SpkSettingDown As String = "W2,D1"

        Public AbortSpeechOutput As String = "D16"
        ''' <summary>
        ''' Device key strings put D before S, so this pattern is display key 5 together with the
        ''' second S key.
        ''' </summary>
        Public AutoscrollStartStop As String = "D5S2"
    End Class
End Class
