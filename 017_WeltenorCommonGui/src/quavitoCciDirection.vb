#Region "Imports"

Option Explicit On
Option Strict On
Option Compare Binary

Imports System.Drawing
Imports System.Math

#End Region

#Region "Enums"

''' <summary>
''' Direction like scroll or sort
''' </summary>
Public Enum quavitoCciDirection
    ''' <summary>
    ''' No is value 0, so it is the default of an unset field of this type.
    ''' </summary>
    No
    Up
    Right
    Down
    Left
End Enum

#End Region
