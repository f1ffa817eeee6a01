Option Explicit On
Option Strict On
Imports System.Math
Imports System.Array
Imports System.Convert
''' <summary>
''' Enumeration of TIM-Tags
''' </summary>
''' <remarks></remarks>
''' <history>
''' 03.08.2008 Created - contains Tags pro cash instance (taxi)
''' </history>
<Serializable()> _
Public Enum TimTags As Byte
    ''' <summary>
    ''' TIM-Tag B0 
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_B0 = 176
    ''' <summary>
    ''' TIM-Tag B1
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_B1 = 177
    ''' <summary>
    ''' TIM-Tag B2 
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_B2 = 178
    ''' <summary>
    ''' TIM-Tag B3 
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_B3 = 179
    ''' <summary>
    ''' TIM-Tag B4 
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_B4 = 180
    ''' <summary>
    ''' TIM-Tag B5 
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_B5 = 181
    ''' <summary>
    ''' TIM-Tag B6 
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_B6 = 182
    ''' <summary>
    ''' TIM-Tag B7 
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_B7 = 183
    ''' <summary>
    ''' TIM-Tag B8 
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_B8 = 184
    ''' <summary>
    ''' TIM-Tag B9 
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_B9 = 185
    ''' <summary>
    ''' TIM-Tag BA 
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_BA = 186
    ''' <summary>
    ''' TIM-Tag BB 
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_BB = 187
    ''' <summary>
    ''' TIM-Tag BC 
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_BC = 188
    ''' <summary>
    ''' TIM-Tag BD 
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_BD = 189
    ''' <summary>
    ''' TIM-Tag BE 
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_BE = 190
    ''' <summary>
    ''' TIM-Tag BF 
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_BF = 191
    ''' <summary>
    ''' TIM-Tag CD 
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_CD = 205
    ''' <summary>
    ''' TIM-Tag D2 
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_D2 = 210
    ''' <summary>
    ''' TIM-Tag D3 
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_D3 = 211
    ''' <summary>
    ''' TIM-Tag D4 
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_D4 = 212
    ''' <summary>
    ''' TIM-Tag D7 
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_D7 = 215
    ''' <summary>
    ''' TIM-Tag D8 
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_D8 = 216
    ''' <summary>
    ''' TIM-Tag D9 
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_D9 = 217
    ''' <summary>
    ''' TIM-Tag DA 
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_DA = 218
    ''' <summary>
    ''' TIM-Tag DB 
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_DB = 219
    ''' <summary>
    ''' TIM-Tag DC 
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_DC = 220
    ''' <summary>
    ''' TIM-Tag DD 
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_DD = 221
    ''' <summary>
    ''' TIM-Tag DE 
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_DE = 222
    ''' <summary>
    ''' TIM-Tag DF 
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_DF = 223
    ''' <summary>
    ''' TIM-Tag E2 
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_E2 = 226
    ''' <summary>
    ''' TIM-Tag E3 
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_E3 = 227
    ''' <summary>
    ''' TIM-Tag E4 
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_E4 = 228
    ''' <summary>
    ''' TIM-Tag E5 
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_E5 = 229
    ''' <summary>
    ''' TIM-Tag E6 
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_E6 = 230
    ''' <summary>
    ''' TIM-Tag E7 
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_E7 = 231
    ''' <summary>
    ''' TIM-Tag E8 
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_E8 = 232
    ''' <summary>
    ''' TIM-Tag E9 
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_E9 = 233
    ''' <summary>
    ''' TIM-Tag EA 
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_EA = 234
    ''' <summary>
    ''' TIM-Tag EB 
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_EB = 235
    ''' <summary>
    ''' TIM-Tag EC 
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_EC = 236
    ''' <summary>
    ''' TIM-Tag ED 
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_ED = 237
    ''' <summary>
    ''' TIM-Tag EE 
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_EE = 238
    ''' <summary>
    ''' TIM-Tag EF 
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_EF = 239
    ''' <summary>
    ''' TIM-Tag F1 
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_F1 = 241
    ''' <summary>
    ''' TIM-Tag F2 
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_F2 = 242
    ''' <summary>
    ''' TIM-Tag F3 
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_F3 = 243
    ''' <summary>
    ''' TIM-Tag F4 
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_F4 = 244
    ''' <summary>
    ''' TIM-Tag F5 
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_F5 = 245
    ''' <summary>
    ''' TIM-Tag F6 
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_F6 = 246
    ''' <summary>
    ''' TIM-Tag F7 
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_F7 = 247
    ''' <summary>
    ''' TIM-Tag F8 
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_F8 = 248
    ''' <summary>
    ''' TIM-Tag F9 
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_F9 = 249
    ''' <summary>
    ''' TIM-Tag FA 
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_FA = 250
    ''' <summary>
    ''' TIM-Tag FB 
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_FB = 251
    ''' <summary>
    ''' TIM-Tag FC 
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_FC = 252
    ''' <summary>
    ''' TIM-Tag FD 
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_FD = 253
    ''' <summary>
    ''' TIM-Tag FE 
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_FE = 254
    ''' <summary>
    ''' TIM-Tag FF 
    ''' </summary>
    ''' <remarks></remarks>
    QUAVITO_TAG_FF = 255
    ''' <summary>
    ''' Value 0 is the enum's default. Clear sets the tag byte to 0, so a cleared object reads back
    ''' as this member. No other member uses 0, because the listed tags run from 176 (0xB0) to 255
    ''' (0xFF). Each member name ends in the hex form of its value, e.g. QUAVITO_TAG_CD = 205 =
    ''' 0xCD. The enum is declared As Byte, so every member must stay within 0..255 to match the
    ''' one-byte tag field of a record.
    ''' </summary>
    QUAVITO_TAG_FREE = 0
End Enum
