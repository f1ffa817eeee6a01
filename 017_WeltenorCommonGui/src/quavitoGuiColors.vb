' Holds the application's palette as private shared Color fields with hard-coded defaults and
' exposes them through read-only shared properties. GetButtonColors builds a color set for one
' button type. ReadFromFile can replace any of these fields at run time: it reads a text file line
' by line, GetColorOfLine parses each name = hex components line, and reflection writes the parsed
' color into the private shared field named by an underscore plus that key. The properties and
' GetButtonColors read the fields at call time, so ReadFromFile must run before colors are fetched
' if the overrides are to show.
Option Strict On
Option Explicit On

Imports System.IO

#Region "Public specialized structure for storing system colors"

#End Region

''' <summary>
''' Every member is Shared, so one palette exists for the whole application domain, and a change
''' made by ReadFromFile is seen by every later caller.
''' </summary>
Public Class quavitoGuiColors

#Region "Private Hard coded colors"
    ' ====================================================
    '   Section Hard coded color definitions
    ' ====================================================
    Private Shared _QuavitoBlue As Color = Color.FromArgb(12, 67, 122)
    ''' <summary>
    ''' None of these fields is ReadOnly, which lets ReadFromFile overwrite them by reflection. A
    ''' field's key in a color file is its name without the leading underscore, matched ignoring
    ''' case, so the line quavitogreen = 0,FF,0 would replace the value below with red 0, green 255,
    ''' blue 0.
    ''' </summary>
    Private Shared _QuavitoGreen As Color = Color.FromArgb(142, 189, 67)
    Private Shared _QuavitoBlack As Color = Color.FromArgb(0, 0, 0)
    Private Shared _QuavitoGray As Color = Color.FromArgb(197, 197, 197)
#End Region

#Region "Private colors controls"
    ' ======================================================
    '   Section Color definitions for controls - General
    ' ======================================================
    Private Shared _CtrlWindowBackgrnd As Color = Color.FromArgb(204, 204, 204)
    Private Shared _CtrlBorder As Color = Color.FromArgb(108, 106, 109) ' Button and textbox border
    Private Shared _CtrlBckgdStart As Color = Color.FromArgb(153, 153, 153)
    Private Shared _CtrlBckgdEnd As Color = Color.FromArgb(62, 68, 73)
    Private Shared _ctrlBckgdInp As Color = Color.FromArgb(255, 255, 255)
    ''' <summary>
    ''' A color file must use the field's name, not the property's name. The key CtrlNrmlStart
    ''' changes what CtrlNormalStart returns, while the key CtrlNormalStart matches no field and its
    ''' line is ignored.
    ''' </summary>
    Private Shared _CtrlNrmlStart As Color = Color.FromArgb(234, 234, 234)
    Private Shared _ctrlNrmlEnd As Color = Color.FromArgb(234, 234, 234)
    Private Shared _ctrlNrmlHvdStart As Color = Color.FromArgb(255, 255, 255)
    Private Shared _ctrlNrmlHvdEnd As Color = Color.FromArgb(214, 214, 214)
    Private Shared _ctrlActvStart As Color = Color.FromArgb(27, 154, 226)
    Private Shared _ctrlActvEnd As Color = Color.FromArgb(0, 99, 205)
    ''' <summary>
    ''' These equal the active colors above, so CtrlActiveHvrdStart and CtrlActiveHvrdEnd return the
    ''' same values as CtrlActiveStart and CtrlActiveEnd unless a file sets them apart.
    ''' </summary>
    Private Shared _ctrlActvHvdStart As Color = Color.FromArgb(27, 154, 226)
    Private Shared _ctrlActvHvdEnd As Color = Color.FromArgb(0, 99, 205)
    ''' <summary>
    ''' All four disabled colors are equal by default, so the disabled and disabled-hovered
    ''' properties return one single value until a file changes any of them.
    ''' </summary>
    Private Shared _ctrlDsblStart As Color = Color.FromArgb(234, 234, 234)
    Private Shared _ctrlDsblEnd As Color = Color.FromArgb(234, 234, 234)
    Private Shared _ctrlDsblHvdStart As Color = Color.FromArgb(234, 234, 234)
    Private Shared _ctrlDsblHvdEnd As Color = Color.FromArgb(234, 234, 234)
#End Region

#Region "Control component colors"
    ' =====================================================
    '   Section Color definitions for compent parts
    ' =====================================================
    ' Border
    Private Shared _ctrlShdw As Color = Color.FromArgb(108, 109, 110)
    Private Shared _ctrlItmInnrShdw As Color = Color.FromArgb(207, 207, 207)

    'combobox arrow colors
    Private Shared _ctrlItmCmbArrBckStart As Color = Color.FromArgb(227, 227, 227)
    ''' <summary>
    ''' These are exposed as CtrlItemComboArrowBckgdStart, CtrlItemComboArrowBckgdEnd and
    ''' CtrlItemComboArrow, but file keys use the shortened field names, such as
    ''' ctrlItmCmbArrBckStart.
    ''' </summary>
    Private Shared _ctrlItmCmbArrBckEnd As Color = Color.FromArgb(190, 190, 190)
    Private Shared _ctrlItmCmbArrow As Color = Color.FromArgb(112, 112, 112)
    ' Scrollbar colors
    Private Shared _ctrlItmScrbSlideStart As Color = Color.FromArgb(242, 242, 242)
    Private Shared _ctrlItmScrbSlideEnd As Color = Color.FromArgb(227, 227, 227)
    ''' <summary>
    ''' The Slide fields and the Sldr fields are separate groups, read through the properties named
    ''' ScrollBSlide and ScrollBSlider respectively.
    ''' </summary>
    Private Shared _ctrlItmScrbSldrBrdr As Color = Color.FromArgb(151, 151, 151)
    Private Shared _ctrlItmScrbSldrStart As Color = Color.FromArgb(245, 245, 245)
    Private Shared _ctrlItmScrbSldrEnd As Color = Color.FromArgb(192, 191, 196)

    ' ListBox colors
    Private Shared _ctrlItmLstSepLine As Color = Color.FromArgb(108, 106, 109)
    ''' <summary>
    ''' _ctrlItmLstLineDark and _CtrlItmLstLineHvd hold the same value, so by default a hovered line
    ''' gets the same color as a dark line.
    ''' </summary>
    Private Shared _ctrlItmLstLineDark As Color = Color.FromArgb(234, 234, 234)
    Private Shared _ctrlItmLstLineLight As Color = Color.FromArgb(255, 255, 255)
    Private Shared _CtrlItmLstLineHvd As Color = Color.FromArgb(234, 234, 234)
    Private Shared _ctrlItmLstLineSel As Color = Color.FromArgb(119, 141, 168)
    ''' <summary>
    ''' Font colors for light and dark lines are both the same by default. CtrlItemListFontLineLight
    ''' reads the Lght field and CtrlItemListFontLineDark reads the Dark field.
    ''' </summary>
    Private Shared _ctrlItmLstFntClrLght As Color = Color.FromArgb(0, 0, 0)
    Private Shared _ctrlItmLstFntClrDark As Color = Color.FromArgb(0, 0, 0)
    Private Shared _ctrlItmLstFntClrSel As Color = Color.FromArgb(255, 255, 255)
    ' Listbox title color
    Private Shared _ctrlItmLstFntClrTitle As Color = Color.FromArgb(0, 0, 0)
    Private Shared _ctrlItmLstFntClrHeader As Color = Color.FromArgb(255, 255, 255)
    Private Shared _ctrlItmLstFntClrFooter As Color = Color.FromArgb(255, 255, 255)
    Private Shared _ctrlItmLstTitleClrStart As Color = Color.FromArgb(255, 255, 255)
    Private Shared _ctrlItmLstTitleClrEnd As Color = Color.FromArgb(204, 204, 204)
    ''' <summary>
    ''' Header and footer start with identical start and end values, but each has its own fields, so
    ''' a file can change one without the other.
    ''' </summary>
    Private Shared _ctrlItmLstHdrClrStart As Color = Color.FromArgb(153, 153, 153)
    Private Shared _ctrlItmLstHdrClrEnd As Color = Color.FromArgb(58, 64, 69)
    Private Shared _ctrlItmLstFtrClrStart As Color = Color.FromArgb(153, 153, 153)
    Private Shared _ctrlItmLstFtrClrEnd As Color = Color.FromArgb(58, 64, 69)

#End Region

#Region "Control font colors"
    ' =====================================================
    '   Section Control font colors
    ' =====================================================
    Private Shared _ctrlFontNrml As Color = Color.FromArgb(0, 0, 0)
    Private Shared _ctrlFontNrmlHvd As Color = Color.FromArgb(0, 0, 0)
    Private Shared _ctrlFontActv As Color = Color.FromArgb(255, 255, 255)
    Private Shared _ctrlFontActvHvd As Color = Color.FromArgb(255, 255, 255)
    Private Shared _ctrlFontDsbl As Color = Color.FromArgb(153, 153, 153)
    ''' <summary>
    ''' Each hovered font color repeats its non-hovered counterpart, except in the disabled state,
    ''' where the hovered value differs from _ctrlFontDsbl.
    ''' </summary>
    Private Shared _ctrlFontDsblHvd As Color = Color.FromArgb(0, 0, 0)
#End Region

#Region "Private Button colors"

#Region "Buttons Colors Normal"
    ' =====================================================
    '   Button Colors Norm
    ' =====================================================
    'Border
    Private Shared _ButtonShadowStart_norm As Color = Color.FromArgb(108, 109, 110)
    ''' <summary>
    ''' Each of the four button families (normal, OK, delete and move) has the same ten body fields,
    ''' told apart by the suffix _norm, _OK, _Del or _Move. GetButtonColors copies one whole family
    ''' into its result.
    ''' </summary>
    Private Shared _ButtonShadowEnd_norm As Color = Color.FromArgb(108, 109, 110)
    'Body Normal
    Private Shared _ButtonNormStart_norm As Color = Color.FromArgb(153, 153, 153)
    Private Shared _ButtonNormEnd_norm As Color = Color.FromArgb(58, 64, 69)
    'Body Hovered
    Private Shared _ButtonHvrdStart_norm As Color = Color.FromArgb(153, 153, 153)
    Private Shared _ButtonHvrdEnd_norm As Color = Color.FromArgb(58, 64, 69)
    'Body Active
    Private Shared _ButtonActvStart_norm As Color = Color.FromArgb(58, 64, 69)
    Private Shared _ButtonActvEnd_norm As Color = Color.FromArgb(58, 64, 69)
    'Body Disabled
    Private Shared _ButtonDisAStart_norm As Color = Color.FromArgb(255, 255, 255)
    ''' <summary>
    ''' The disabled body colors have the same values in all four families.
    ''' </summary>
    Private Shared _ButtonDisAEnd_norm As Color = Color.FromArgb(204, 204, 204)
#End Region

#Region "Buttons Colors OK"

    ''' <summary>
    ''' File keys for this family end in _OK, for example ButtonNormStart_OK. The shadow colors
    ''' equal those of every other family by default.
    ''' </summary>
    Private Shared _ButtonShadowStart_OK As Color = Color.FromArgb(108, 109, 110)
    Private Shared _ButtonShadowEnd_OK As Color = Color.FromArgb(108, 109, 110)
    'Body Normal
    Private Shared _ButtonNormStart_OK As Color = Color.FromArgb(0, 132, 1)
    Private Shared _ButtonNormEnd_OK As Color = Color.FromArgb(0, 148, 0)
    'Body Hovered
    Private Shared _ButtonHvrdStart_OK As Color = Color.FromArgb(0, 132, 1)
    Private Shared _ButtonHvrdEnd_OK As Color = Color.FromArgb(0, 148, 0)
    'Body Active
    Private Shared _ButtonActvStart_OK As Color = Color.FromArgb(0, 148, 0)
    Private Shared _ButtonActvEnd_OK As Color = Color.FromArgb(0, 148, 0)
    'Body Disabled
    Private Shared _ButtonDisAStart_OK As Color = Color.FromArgb(255, 255, 255)
    Private Shared _ButtonDisAEnd_OK As Color = Color.FromArgb(204, 204, 204)

#End Region

#Region "Buttons Colors Delete"

    ''' <summary>
    ''' In this family, as in the normal and OK families, both active colors equal the normal body's
    ''' end color, giving a single-color active body. The move family instead has its own active
    ''' value.
    ''' </summary>
    Private Shared _ButtonShadowStart_Del As Color = Color.FromArgb(108, 109, 110)
    Private Shared _ButtonShadowEnd_Del As Color = Color.FromArgb(108, 109, 110)
    'Body Normal
    Private Shared _ButtonNormStart_Del As Color = Color.FromArgb(153, 0, 0)
    Private Shared _ButtonNormEnd_Del As Color = Color.FromArgb(204, 0, 0)
    'Body Hovered
    Private Shared _ButtonHvrdStart_Del As Color = Color.FromArgb(153, 0, 0)
    Private Shared _ButtonHvrdEnd_Del As Color = Color.FromArgb(204, 0, 0)
    'Body Active
    Private Shared _ButtonActvStart_Del As Color = Color.FromArgb(204, 0, 0)
    Private Shared _ButtonActvEnd_Del As Color = Color.FromArgb(204, 0, 0)
    'Body Disabled
    Private Shared _ButtonDisAStart_Del As Color = Color.FromArgb(255, 255, 255)
    Private Shared _ButtonDisAEnd_Del As Color = Color.FromArgb(204, 204, 204)

#End Region

#Region "Buttons Colors Move"

    'Border
    Private Shared _ButtonShadowStart_Move As Color = Color.FromArgb(108, 109, 110)
    ''' <summary>
    ''' File keys for this family end in _Move. As in every family, the hovered colors repeat the
    ''' normal body colors.
    ''' </summary>
    Private Shared _ButtonShadowEnd_Move As Color = Color.FromArgb(108, 109, 110)
    'Body Normal
    Private Shared _ButtonNormStart_Move As Color = Color.FromArgb(72, 154, 226)
    Private Shared _ButtonNormEnd_Move As Color = Color.FromArgb(8, 105, 207)
    'Body Hovered
    Private Shared _ButtonHvrdStart_Move As Color = Color.FromArgb(72, 154, 226)
    Private Shared _ButtonHvrdEnd_Move As Color = Color.FromArgb(8, 105, 207)
    'Body Active
    Private Shared _ButtonActvStart_Move As Color = Color.FromArgb(119, 141, 168)
    Private Shared _ButtonActvEnd_Move As Color = Color.FromArgb(119, 141, 168)
    'Body Disabled
    Private Shared _ButtonDisAStart_Move As Color = Color.FromArgb(255, 255, 255)
    Private Shared _ButtonDisAEnd_Move As Color = Color.FromArgb(204, 204, 204)

#End Region

#End Region

#Region "Button Font Colors"

#Region "Font Colors Normal"

    ''' <summary>
    ''' These are the button text colors for each family, copied by GetButtonColors into FontNormal,
    ''' FontDisAbl, FontActive and FontHovred. All four families start with identical values.
    ''' </summary>
    Private Shared _FontNormal_norm As Color = Color.FromArgb(255, 255, 255)
    Private Shared _FontDisAbl_norm As Color = Color.FromArgb(212, 212, 212)
    Private Shared _FontActive_norm As Color = Color.FromArgb(255, 255, 255)
    Private Shared _FontHovred_norm As Color = Color.FromArgb(255, 255, 255)

#End Region

#Region "Font Colors OK"

    Private Shared _FontNormal_OK As Color = Color.FromArgb(255, 255, 255)
    Private Shared _FontDisAbl_OK As Color = Color.FromArgb(212, 212, 212)
    Private Shared _FontActive_OK As Color = Color.FromArgb(255, 255, 255)
    Private Shared _FontHovred_OK As Color = Color.FromArgb(255, 255, 255)

#End Region

#Region "Font Colors Delete"

    Private Shared _FontNormal_Del As Color = Color.FromArgb(255, 255, 255)
    Private Shared _FontDisAbl_Del As Color = Color.FromArgb(212, 212, 212)
    Private Shared _FontActive_Del As Color = Color.FromArgb(255, 255, 255)
    Private Shared _FontHovred_Del As Color = Color.FromArgb(255, 255, 255)

#End Region

#Region "Font Colors Move"

    ''' <summary>
    ''' A file changes these with keys such as FontDisAbl_Move.
    ''' </summary>
    Private Shared _FontNormal_Move As Color = Color.FromArgb(255, 255, 255)
    Private Shared _FontDisAbl_Move As Color = Color.FromArgb(212, 212, 212)
    Private Shared _FontActive_Move As Color = Color.FromArgb(255, 255, 255)
    Private Shared _FontHovred_Move As Color = Color.FromArgb(255, 255, 255)

#End Region

#End Region

#Region "Others"
    ' Other colors not otherwise specified
    Private Shared _ctrlLabelDisplBack As Color = SystemColors.ControlDarkDark
    ''' <summary>
    ''' _ctrlLabelDisplBack above takes SystemColors.ControlDarkDark only once, when the shared
    ''' fields are initialized, so later system color changes are not picked up. Both label colors
    ''' can still be replaced through the file keys ctrlLabelDisplBack and ctrlLabelDisplFore.
    ''' </summary>
    Private Shared _ctrlLabelDisplFore As Color = Color.FromArgb(243, 243, 243)
#End Region

#Region "Public interface for accessing buttoncolor structure"
    ''' <summary>
    ''' Returns a new QuavitoCcButtonColors filled with the ten body colors and four font colors of
    ''' the family that matches ButtonType. Color is a structure, so the result holds copies: a
    ''' later ReadFromFile does not change a result already handed out, and changing the result does
    ''' not touch the shared fields.
    ''' </summary>
    Public Shared Function GetButtonColors(ByVal ButtonType As QuavitoCciButtonTypes) As QuavitoCcButtonColors
        Dim buttonColorStruct As New QuavitoCcButtonColors

        Select Case ButtonType
            Case QuavitoCciButtonTypes.Delete '  2=Delete buttons
                buttonColorStruct.ButtonActvEnd = _ButtonActvEnd_Del
                buttonColorStruct.ButtonActvStart = _ButtonActvStart_Del
                buttonColorStruct.ButtonDisAEnd = _ButtonDisAEnd_Del
                buttonColorStruct.ButtonDisAStart = _ButtonDisAStart_Del
                buttonColorStruct.ButtonHvrdEnd = _ButtonHvrdEnd_Del
                buttonColorStruct.ButtonHvrdStart = _ButtonHvrdStart_Del
                buttonColorStruct.ButtonNormEnd = _ButtonNormEnd_Del
                buttonColorStruct.ButtonNormStart = _ButtonNormStart_Del
                buttonColorStruct.ButtonShadowEnd = _ButtonShadowEnd_Del
                buttonColorStruct.ButtonShadowStart = _ButtonShadowStart_Del

                buttonColorStruct.FontActive = _FontActive_Del
                buttonColorStruct.FontDisAbl = _FontDisAbl_Del
                buttonColorStruct.FontHovred = _FontHovred_Del
                buttonColorStruct.FontNormal = _FontNormal_Del

            Case QuavitoCciButtonTypes.Moving ' 3=move action buttons
                buttonColorStruct.ButtonActvEnd = _ButtonActvEnd_Move
                buttonColorStruct.ButtonActvStart = _ButtonActvStart_Move
                buttonColorStruct.ButtonDisAEnd = _ButtonDisAEnd_Move
                buttonColorStruct.ButtonDisAStart = _ButtonDisAStart_Move
                buttonColorStruct.ButtonHvrdEnd = _ButtonHvrdEnd_Move
                buttonColorStruct.ButtonHvrdStart = _ButtonHvrdStart_Move
                buttonColorStruct.ButtonNormEnd = _ButtonNormEnd_Move
                buttonColorStruct.ButtonNormStart = _ButtonNormStart_Move
                buttonColorStruct.ButtonShadowEnd = _ButtonShadowEnd_Move
                buttonColorStruct.ButtonShadowStart = _ButtonShadowStart_Move

                buttonColorStruct.FontActive = _FontActive_Move
                buttonColorStruct.FontDisAbl = _FontDisAbl_Move
                buttonColorStruct.FontHovred = _FontHovred_Move
                buttonColorStruct.FontNormal = _FontNormal_Move

            Case QuavitoCciButtonTypes.Normal '0=normal buttons, searchbutton, updatebutton
                buttonColorStruct.ButtonActvEnd = _ButtonActvEnd_norm
                buttonColorStruct.ButtonActvStart = _ButtonActvStart_norm
                buttonColorStruct.ButtonDisAEnd = _ButtonDisAEnd_norm
                buttonColorStruct.ButtonDisAStart = _ButtonDisAStart_norm
                buttonColorStruct.ButtonHvrdEnd = _ButtonHvrdEnd_norm
                buttonColorStruct.ButtonHvrdStart = _ButtonHvrdStart_norm
                buttonColorStruct.ButtonNormEnd = _ButtonNormEnd_norm
                buttonColorStruct.ButtonNormStart = _ButtonNormStart_norm
                buttonColorStruct.ButtonShadowEnd = _ButtonShadowEnd_norm
                buttonColorStruct.ButtonShadowStart = _ButtonShadowStart_norm

                buttonColorStruct.FontActive = _FontActive_norm
                buttonColorStruct.FontDisAbl = _FontDisAbl_norm
                buttonColorStruct.FontHovred = _FontHovred_norm
                buttonColorStruct.FontNormal = _FontNormal_norm

            Case QuavitoCciButtonTypes.OK ' 1=Okee buttons
                buttonColorStruct.ButtonActvEnd = _ButtonActvEnd_OK
                buttonColorStruct.ButtonActvStart = _ButtonActvStart_OK
                buttonColorStruct.ButtonDisAEnd = _ButtonDisAEnd_OK
                buttonColorStruct.ButtonDisAStart = _ButtonDisAStart_OK
                buttonColorStruct.ButtonHvrdEnd = _ButtonHvrdEnd_OK
                buttonColorStruct.ButtonHvrdStart = _ButtonHvrdStart_OK
                buttonColorStruct.ButtonNormEnd = _ButtonNormEnd_OK
                buttonColorStruct.ButtonNormStart = _ButtonNormStart_OK
                buttonColorStruct.ButtonShadowEnd = _ButtonShadowEnd_OK
                buttonColorStruct.ButtonShadowStart = _ButtonShadowStart_OK

                buttonColorStruct.FontActive = _FontActive_OK
                buttonColorStruct.FontDisAbl = _FontDisAbl_OK
                buttonColorStruct.FontHovred = _FontHovred_OK
                buttonColorStruct.FontNormal = _FontNormal_OK

            ' Any other ButtonType value assigns nothing, so the caller gets the newly created
            ' object with whatever defaults its type gives its members.
            Case Else

        End Select

        Return buttonColorStruct

    End Function
#End Region

#Region "Public interface for accessing to color properties"

    ' =======================================
    '   Public interface to access colors
    ' =======================================
    Public Shared ReadOnly Property CtrlWindowBackground() As Color
        Get
            ' Each property returns its field's current value, so after ReadFromFile has applied a
            ' line, the property returns the color from the file instead of the initial value
            ' above.
            Return _CtrlWindowBackgrnd
        End Get
    End Property

    Public Shared ReadOnly Property CtrlBorder() As Color
        Get
            Return _CtrlBorder
        End Get
    End Property

    Public Shared ReadOnly Property CtrlBckgdStart() As Color
        Get
            Return _CtrlBckgdStart
        End Get
    End Property

    Public Shared ReadOnly Property CtrlBckgdEnd() As Color
        Get
            Return _CtrlBckgdEnd
        End Get
    End Property

    Public Shared ReadOnly Property CtrlBckgdInp() As Color
        Get
            Return _ctrlBckgdInp
        End Get
    End Property

    Public Shared ReadOnly Property CtrlNormalStart() As Color
        Get
            Return _CtrlNrmlStart
        End Get
    End Property

    Public Shared ReadOnly Property CtrlNormalEnd() As Color
        Get
            Return _ctrlNrmlEnd
        End Get
    End Property

    Public Shared ReadOnly Property CtrlNormalHvrdStart() As Color
        Get
            Return _ctrlNrmlHvdStart
        End Get
    End Property

    Public Shared ReadOnly Property CtrlNormalHvrdEnd() As Color
        Get
            Return _ctrlNrmlHvdEnd
        End Get
    End Property

    Public Shared ReadOnly Property CtrlActiveStart() As Color
        Get
            Return _ctrlActvStart
        End Get
    End Property

    Public Shared ReadOnly Property CtrlActiveEnd() As Color
        Get
            Return _ctrlActvEnd
        End Get
    End Property


    Public Shared ReadOnly Property CtrlActiveHvrdStart() As Color
        Get
            Return _ctrlActvHvdStart
        End Get
    End Property

    Public Shared ReadOnly Property CtrlActiveHvrdEnd() As Color
        Get
            Return _ctrlActvHvdEnd
        End Get
    End Property

    Public Shared ReadOnly Property CtrlDisabledStart() As Color
        Get
            Return _ctrlDsblStart
        End Get
    End Property

    Public Shared ReadOnly Property CtrlDisabledEnd() As Color
        Get
            Return _ctrlDsblEnd
        End Get
    End Property

    Public Shared ReadOnly Property CtrlDisabledHvrdStart() As Color
        Get
            Return _ctrlDsblHvdStart
        End Get
    End Property

    Public Shared ReadOnly Property CtrlDisabledHvrdEnd() As Color
        Get
            Return _ctrlDsblHvdEnd
        End Get
    End Property

    Public Shared ReadOnly Property CtrlShaddow() As Color
        Get
            Return _ctrlShdw
        End Get
    End Property

    Public Shared ReadOnly Property CtrlItemInnerShaddow() As Color
        Get
            Return _ctrlItmInnrShdw
        End Get
    End Property

    Public Shared ReadOnly Property CtrlItemComboArrowBckgdStart() As Color
        Get
            Return _ctrlItmCmbArrBckStart
        End Get
    End Property

    Public Shared ReadOnly Property CtrlItemComboArrowBckgdEnd() As Color
        Get
            Return _ctrlItmCmbArrBckEnd
        End Get
    End Property

    Public Shared ReadOnly Property CtrlItemComboArrow() As Color
        Get
            Return _ctrlItmCmbArrow
        End Get
    End Property

    Public Shared ReadOnly Property CtrlItemScrollBSlideStart() As Color
        Get
            Return _ctrlItmScrbSlideStart
        End Get
    End Property

    Public Shared ReadOnly Property CtrlItemScrollBSlideEnd() As Color
        Get
            Return _ctrlItmScrbSlideEnd
        End Get
    End Property

    Public Shared ReadOnly Property CtrlItemScrollBSliderBrdr() As Color
        Get
            Return _ctrlItmScrbSldrBrdr
        End Get
    End Property

    Public Shared ReadOnly Property CtrlItemScrollBSliderStart() As Color
        Get
            Return _ctrlItmScrbSldrStart
        End Get
    End Property

    Public Shared ReadOnly Property CtrlItemScrollBSliderEnd() As Color
        Get
            Return _ctrlItmScrbSldrEnd
        End Get
    End Property

    Public Shared ReadOnly Property CtrlItemListSepLine() As Color
        Get
            Return _ctrlItmLstSepLine
        End Get
    End Property

    Public Shared ReadOnly Property CtrlItemListLineDark() As Color
        Get
            Return _ctrlItmLstLineDark
        End Get
    End Property

    Public Shared ReadOnly Property CtrlItemListLineLight() As Color
        Get
            Return _ctrlItmLstLineLight
        End Get
    End Property

    Public Shared ReadOnly Property CtrlItemListLineHoovered() As Color
        Get
            Return _CtrlItmLstLineHvd
        End Get
    End Property

    Public Shared ReadOnly Property CtrlItemListLineSelected() As Color
        Get
            Return _ctrlItmLstLineSel
        End Get
    End Property

    Public Shared ReadOnly Property CtrlItemListFontLineDark() As Color
        Get
            Return _ctrlItmLstFntClrDark
        End Get
    End Property

    Public Shared ReadOnly Property CtrlItemListFontLineLight() As Color
        Get
            Return _ctrlItmLstFntClrLght
        End Get
    End Property

    Public Shared ReadOnly Property CtrlItemListFontLineSelected() As Color
        Get
            Return _ctrlItmLstFntClrSel
        End Get
    End Property

    ' for title of listbox

    Public Shared ReadOnly Property CtrlItemListFontTitle() As Color
        Get
            Return _ctrlItmLstFntClrTitle
        End Get
    End Property

    Public Shared ReadOnly Property CtrlItemListFontHeader() As Color
        Get
            Return _ctrlItmLstFntClrHeader
        End Get
    End Property

    Public Shared ReadOnly Property CtrlItemListFontFooter() As Color
        Get
            Return _ctrlItmLstFntClrFooter
        End Get
    End Property

    ' Next for background color of title of list

    Public Shared ReadOnly Property CtrlItemListTitleStart() As Color
        Get
            Return _ctrlItmLstTitleClrStart
        End Get
    End Property

    Public Shared ReadOnly Property CtrlItemListTitleEnd() As Color
        Get
            Return _ctrlItmLstTitleClrEnd
        End Get
    End Property

    Public Shared ReadOnly Property CtrlItemListHeaderStart() As Color
        Get
            Return _ctrlItmLstHdrClrStart
        End Get
    End Property

    Public Shared ReadOnly Property CtrlItemListHeaderEnd() As Color
        Get
            Return _ctrlItmLstHdrClrEnd
        End Get
    End Property

    Public Shared ReadOnly Property CtrlItemListFooterStart() As Color
        Get
            Return _ctrlItmLstFtrClrStart
        End Get
    End Property

    Public Shared ReadOnly Property CtrlItemListFooterEnd() As Color
        Get
            Return _ctrlItmLstFtrClrEnd
        End Get
    End Property

    Public Shared ReadOnly Property CtrlFontNormal() As Color
        Get
            Return _ctrlFontNrml
        End Get
    End Property

    Public Shared ReadOnly Property CtrlFontNormalHvrd() As Color
        Get
            Return _ctrlFontNrmlHvd
        End Get
    End Property

    Public Shared ReadOnly Property CtrlFontActive() As Color
        Get
            Return _ctrlFontActv
        End Get
    End Property

    Public Shared ReadOnly Property CtrlFontActiveHvrd() As Color
        Get
            Return _ctrlFontActvHvd
        End Get
    End Property

    Public Shared ReadOnly Property CtrlFontDisabled() As Color
        Get
            Return _ctrlFontDsbl
        End Get
    End Property

    Public Shared ReadOnly Property CtrlFontDisabledHvrd() As Color
        Get
            Return _ctrlFontDsblHvd
        End Get
    End Property

    ' =================================================================
    '   Colors for labels containing values that are 'ok' for use
    '   Use displback and displfore
    '   Both values are settable from file
    ' =================================================================
    Public Shared ReadOnly Property CtrlLabelDisplBack() As Color
        Get
            Return _ctrlLabelDisplBack
        End Get
    End Property

    Public Shared ReadOnly Property CtrlLabelDisplFore() As Color
        Get
            Return _ctrlLabelDisplFore
        End Get
    End Property
    ' =================================================================
    ' =================================================================

    Public Shared ReadOnly Property QuavitoBlack() As Color
        Get
            ' These four colors can be overwritten like the rest, through the keys QuavitoBlack,
            ' QuavitoBlue, QuavitoGray and QuavitoGreen.
            Return _QuavitoBlack
        End Get
    End Property

    Public Shared ReadOnly Property QuavitoBlue() As Color
        Get
            Return _QuavitoBlue
        End Get
    End Property

    Public Shared ReadOnly Property QuavitoGray() As Color
        Get
            Return _QuavitoGray
        End Get
    End Property

    Public Shared ReadOnly Property QuavitoGreen() As Color
        Get
            Return _QuavitoGreen
        End Get
    End Property

#End Region

#Region "Read from file"
    ''' <summary>
    ''' Applies color overrides from the text file Filename. It returns False only when the file is
    ''' missing or when opening or reading it throws. Lines that fail to parse or name no field are
    ''' skipped without changing the result, so True does not mean every line was applied. The file
    ''' is read as UTF-8, and fields not named in it keep their current values.
    ''' </summary>
    Public Shared Function ReadFromFile(ByVal Filename As String) As Boolean

        Dim result As Boolean = True

        Dim myFileStream As System.IO.FileStream = Nothing ' Access to the disk file
        Dim myStreamReader As System.IO.StreamReader = Nothing ' Access to the data in the file

        Try
            ' ** Control the existance of the FileInfo
            Dim myFileInfo As New System.IO.FileInfo(Filename)
            ' A missing file is reported as False before any stream is opened, so there is nothing
            ' to close.
            If myFileInfo.Exists = False Then
                result = False
            Else
                myFileStream = New System.IO.FileStream(Filename, _
                    System.IO.FileMode.Open, System.IO.FileAccess.Read)
                myStreamReader = New System.IO.StreamReader(myFileStream, _
            New System.Text.UTF8Encoding())

                ' ** Try to read a line and process if data found
                Dim line As String = Nothing
                Dim errinline As Boolean = False
                Dim errMessage As String = String.Empty
                Do
                    ' At the end of the file ReadLine returns Nothing. That Nothing is still
                    ' passed to GetColorOfLine, which treats it as an empty line, and only then
                    ' does Loop Until end the loop.
                    line = myStreamReader.ReadLine()
                    Dim newColor As Color = GetColorOfLine(line, errinline, errMessage)
                    ' errinline is True when the line parsed successfully, and errMessage then
                    ' holds the key read left of the equals sign. Both variables carry over from
                    ' line to line, but the key is used only after a successful parse.
                    If errinline = True Then
                        Try
                            ' Looks up the private shared field named by an underscore plus the
                            ' key, ignoring case; the key ctrlborder, for example, finds
                            ' _CtrlBorder.
                            Dim currentfield As System.Reflection.FieldInfo = _
                                GetType(quavitoGuiColors).GetField("_" & errMessage, _
                                            System.Reflection.BindingFlags.NonPublic _
                                            Or System.Reflection.BindingFlags.Static _
                                            Or System.Reflection.BindingFlags.IgnoreCase)

                            ' If the key matches no field, GetField returns Nothing and SetValue
                            ' throws here. The inner Catch swallows that exception, so an unknown
                            ' key skips only its own line and reading continues.
                            currentfield.SetValue(Nothing, newColor)
                        Catch ex As Exception
                            ' ** Undone
                        End Try
                    End If
                Loop Until line Is Nothing

            End If

        Catch exp As Exception
            ' Any failure while opening or reading the file lands here. Colors already set from
            ' earlier lines stay changed, because nothing is rolled back.
            result = False
        Finally
            ' Closing the reader also closes the underlying stream.
            If myStreamReader IsNot Nothing Then
                myStreamReader.Close()
                myStreamReader.Dispose()
                myStreamReader = Nothing
            End If
            ' ------------------------------------------
            ' FATAL: NEVER code::: Return OR throw ANYTHING inside a finally block
            ' ------------------------------------------
            If myFileStream IsNot Nothing AndAlso myFileStream.CanRead = True Then
                ' Once the reader has closed the stream, CanRead is False and this block is
                ' skipped. The block closes the stream only when the reader was never created, for
                ' example when creating it threw.
                myFileStream.Close()
                myFileStream.Dispose()
            End If
        End Try
        Return result

    End Function

    ''' <summary>
    ''' Parses one line of the form name = components, where any text after an apostrophe right of
    ''' the equals sign is a comment. Components are hexadecimal: three give R,G,B with full
    ''' opacity, and four give A,R,G,B. IsOk reports success, ColorName receives the trimmed text
    ''' left of the equals sign, and the return value is the parsed color, or Color.Empty on
    ''' failure.
    ''' </summary>
    Private Shared Function GetColorOfLine(ByVal DataLine As String, _
                                           ByRef IsOk As Boolean, _
                                           ByRef ColorName As String) As Color
        ' ** pre-condition: DataLine must be a string
        Dim resultColor As Color = Color.Empty
        Try
            IsOk = True
            ' Concatenating with String.Empty turns a Nothing line into an empty string, so Trim
            ' cannot throw at the end of the file.
            DataLine = (String.Empty & DataLine).Trim

            ' ** Test if the concerned line contains an equal in it
            ' ** and get the position of it in the line
            ' ** if an equal is found then we need to process the line
            ' ** else go to the next line if any and let the rest of the code
            ' ** undone
            Dim marker As Integer = DataLine.IndexOf("=")
            ' A line without an equals sign, including an empty or blank line, is not a color
            ' entry and sets IsOk to False.
            If marker > -1 Then

                ' ** set DataLine always right of equal
                ColorName = DataLine.Substring(0, marker).Trim
                ' Keeps only the text after the first equals sign. If the sign is the last
                ' character, this gives an empty string, which later splits into one component and
                ' fails.
                DataLine = DataLine.Substring(marker + 1, DataLine.Length - marker - 1)

                ' ** Test if the concerned line contains an ' in it (>= vb.net 2005)
                ' ** and get the position of it in the line
                ' ** if a ' is found then we need to trim the line after it
                ' ** Rest will be dis-regarded
                marker = DataLine.IndexOf("'")
                ' Only the text right of the equals sign is searched, so an apostrophe inside the
                ' name is not treated as the start of a comment.
                If marker > -1 Then
                    DataLine = DataLine.Substring(0, marker)
                End If

                ' ** Resolve the line into color components
                Dim colorComponents() As String = DataLine.Split(",".ToCharArray)
                ' The number of comma-separated parts minus three selects the case: three parts
                ' give 0, four parts give 1, and any other count, such as two or five, is
                ' rejected.
                Select Case colorComponents.Length - 3
                    Case 0
                        ' AllowHexSpecifier reads each part as hexadecimal without a 0x prefix, so
                        ' 6C,6A,6D becomes 108,106,109 with alpha 255. A part that is not
                        ' hexadecimal makes Parse throw, and a value above FF makes FromArgb
                        ' throw; both are caught below as a failed line.
                        resultColor = _
                         Color.FromArgb(Int32.Parse(colorComponents(0).Trim, Globalization.NumberStyles.AllowHexSpecifier), _
                          Int32.Parse((colorComponents(1).Trim), Globalization.NumberStyles.AllowHexSpecifier), _
                          Int32.Parse((colorComponents(2).Trim), Globalization.NumberStyles.AllowHexSpecifier))
                    ' With four parts the first one is alpha: 80,FF,0,0 becomes alpha 128, red
                    ' 255, green 0 and blue 0.
                    Case 1
                        resultColor = _
                        Color.FromArgb(Int32.Parse(colorComponents(0).Trim, Globalization.NumberStyles.AllowHexSpecifier), _
                         Int32.Parse((colorComponents(1).Trim), Globalization.NumberStyles.AllowHexSpecifier), _
                         Int32.Parse((colorComponents(2).Trim), Globalization.NumberStyles.AllowHexSpecifier), _
                         Int32.Parse((colorComponents(3).Trim), Globalization.NumberStyles.AllowHexSpecifier))
                    Case Else
                        IsOk = False
                End Select
            Else
                IsOk = False
            End If
        Catch ex As Exception
            ' Any parse or range exception marks the line as failed. resultColor is still
            ' Color.Empty at this point, because its assignment never completed.
            IsOk = False
        End Try
        Return resultColor
    End Function

#End Region

End Class
