#Region "Imports"

Option Explicit On
Option Strict On
Option Compare Binary


#End Region

''' <summary>
''' Defines the various Types of data that can be displayed in a ItemControl
''' </summary>
Public Enum quavitoCciListDataTypes
    ''' <summary>
    ''' Unknown is value 0, so it is the default of an unset field of this type.
    ''' </summary>
    Unknown
    Text
    [Date]
    Numeric
    [Object]
End Enum
