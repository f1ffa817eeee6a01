#Region "Imports"

Option Explicit On
Option Strict On
Option Compare Binary

Imports System.Drawing
Imports System.Math

#End Region

#Region "Enums"

''' <summary>
''' Enumeration for control status values
''' </summary>
Public Enum QuavitoCcControlStates
    ''' <summary>
    ''' Normal state (no mouse over, no action, no focus)
    ''' </summary>
    Normal
    ''' <summary>
    ''' Control has focus or executes a action
    ''' </summary>
    Active
    ''' <summary>
    ''' Mouse is over the control
    ''' </summary>
    Hoverd
    ''' <summary>
    ''' Control has focus
    ''' </summary>
    Focused
End Enum

''' <summary>
''' Enumeration for button types
''' </summary>
Public Enum QuavitoCciButtonTypes
    ''' <summary>
    ''' Button is a normal button
    ''' </summary>
    Normal
    ''' <summary>
    ''' Button is a OK/Accept button
    ''' </summary>
    OK
    ''' <summary>
    ''' Button is a Delete button
    ''' </summary>
    Delete
    ''' <summary>
    ''' Members number from 0 in declaration order: Normal 0, OK 1, Delete 2, Moving 3. Inserting a
    ''' member earlier shifts every stored numeric value after it.
    ''' </summary>
    Moving

End Enum

#End Region

#Region "Structures"

''' <summary>
''' Structure holding all Colors for a button
''' </summary>
Public Structure QuavitoCcButtonColors
    ''' <summary>
    ''' Color for the background shadow start color when pressed
    ''' </summary>
    Public ButtonShadowStart As Color
    ''' <summary>
    ''' Color for the background shadow end color when pressed
    ''' </summary>
    Public ButtonShadowEnd As Color
    ''' <summary>
    ''' Color for the background start color on normal state
    ''' </summary>
    Public ButtonNormStart As Color
    ''' <summary>
    ''' Color for the background end color on normal state
    ''' </summary>
    Public ButtonNormEnd As Color
    ''' <summary>
    ''' Color for the background start color when hoverd
    ''' </summary>
    Public ButtonHvrdStart As Color
    ''' <summary>
    ''' Color for the background end color when hoverd
    ''' </summary>
    Public ButtonHvrdEnd As Color
    ''' <summary>
    ''' Color for the background start color when active
    ''' </summary>
    Public ButtonActvStart As Color
    ''' <summary>
    ''' Color for the background end color when active
    ''' </summary>
    Public ButtonActvEnd As Color
    ''' <summary>
    ''' Color for the background start color when disabled
    ''' </summary>
    Public ButtonDisAStart As Color
    ''' <summary>
    ''' Color for the background end color when disabled
    ''' </summary>
    Public ButtonDisAEnd As Color
    ''' <summary>
    ''' ForeColor on normal state
    ''' </summary>
    Public FontNormal As Color
    ''' <summary>
    ''' ForeColor when disabled
    ''' </summary>
    Public FontDisAbl As Color
    ''' <summary>
    ''' ForeColor when active
    ''' </summary>
    Public FontActive As Color
    ''' <summary>
    ''' ForeColor when hoverd
    ''' </summary>
    Public FontHovred As Color
End Structure

#End Region
