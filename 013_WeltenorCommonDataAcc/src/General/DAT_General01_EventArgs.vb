' Defines the event-argument classes a data-access layer passes to its handlers: a base with a
' Cancel flag, and subclasses for progress, plain messages, message-box requests, exceptions and
' connection-state changes. Each subclass takes its data through overloaded constructors, keeps it
' in private fields and exposes it read-only. Cancel and the writable members Result, Reaction and
' TryReConnect let a handler send an answer back through the same object. Constructors concatenate
' string arguments with String.Empty, so a Nothing argument is stored as an empty string. The
' progress class also records which values it was given in a flag mask, which its ToString reads.
Imports Weltenor.Check

Namespace General
<Serializable _
, QuavitoCodeInfo("Jan Muster", "2009-11-14", "1.0.0")> _
Public Class QuavitoDataAccBaseEventArgs
    Inherits System.EventArgs

    ''' <summary>
    ''' Defaults to False, and only the Cancel setter changes it.
    ''' </summary>
    Private mBooCancel As Boolean = False

    Public Sub New()

    End Sub

    Public Property Cancel() As Boolean
        Get
            Return mBooCancel
        End Get
        Set(ByVal Value As Boolean)
            mBooCancel = Value
        End Set
    End Property

End Class


<Serializable _
, QuavitoCodeInfo("Jan Muster", "2009-11-14", "1.0.0")> _
Public Class QuavitoDataAccProgressEventArgs
    Inherits QuavitoDataAccBaseEventArgs

    Private mDecMin As Decimal = Decimal.Zero
    Private mDecMax As Decimal = Decimal.Zero
    Private mDecCurr As Decimal = Decimal.Zero
    Private mStrUnit As String = String.Empty
    Private mBooCancel As Boolean = False
    ''' <summary>
    ''' Records which constructor values are meaningful. The parameterless constructor leaves it at
    ''' NoProps, each other constructor sets it, and ToString reads it to choose the text layout.
    ''' </summary>
    Private mEnmUsed As UsedProps = UsedProps.NoProps
    ''' <summary>
    '''   Flags for used properties
    ''' </summary>
    <Flags()> _
    Public Enum UsedProps As Integer
        ''' <summary>
        ''' The 2 ^ n expressions are Double values that become the Integer constants 1, 2, 4, 8, 16
        ''' and 32. Each is a single bit, so members combine with Or. No constructor sets IsPercent
        ''' or Formated; those reach ToString only through its UseProps argument.
        ''' </summary>
        NoProps = 0
        Current = 2 ^ 0
        Maximum = 2 ^ 1
        Minimum = 2 ^ 2
        Unit = 2 ^ 3
        IsPercent = 2 ^ 4
        Formated = 2 ^ 5
    End Enum

    Public Sub New()

    End Sub

    Public Sub New(ByVal Crnt As Decimal)
        mDecCurr = Crnt
        mEnmUsed = UsedProps.Current
    End Sub

    Public Sub New(ByVal Crnt As Decimal, ByVal Max As Decimal)
        mDecCurr = Crnt
        mDecMax = Max
        mEnmUsed = UsedProps.Current Or UsedProps.Maximum
    End Sub

    Public Sub New(ByVal Crnt As Decimal, ByVal Max As Decimal, ByVal Min As Decimal)
        mDecCurr = Crnt
        mDecMax = Max
        mDecMin = Min
        ' Min and Max are swapped when given in the wrong order, so Max 10 with Min 20 is stored
        ' as Min 10, Max 20.
        If mDecMax < mDecMin Then
            Dim TmpDec As Decimal = mDecMin
            mDecMin = mDecMax
            mDecMax = TmpDec
        End If
        mEnmUsed = UsedProps.Current Or UsedProps.Maximum Or UsedProps.Minimum
    End Sub

    Public Sub New(ByVal Crnt As Decimal, ByVal Max As Decimal, ByVal Min As Decimal, ByVal Unt As String)
        mDecCurr = Crnt
        mDecMax = Max
        mDecMin = Min
        If mDecMax < mDecMin Then
            Dim TmpDec As Decimal = mDecMin
            mDecMin = mDecMax
            mDecMax = TmpDec
        End If
        ' Concatenating with String.Empty turns a Nothing argument into an empty string, so Trim
        ' cannot fail on it.
        mStrUnit = (String.Empty & Unt).Trim()
        ' The Unit flag is set even when the trimmed unit is empty.
        mEnmUsed = UsedProps.Current Or UsedProps.Maximum Or UsedProps.Minimum Or UsedProps.Unit
    End Sub

    Public ReadOnly Property CurrentVal() As System.Decimal
        Get
            Return mDecCurr
        End Get
    End Property

    Public ReadOnly Property MaximumVal() As System.Decimal
        Get
            Return mDecMax
        End Get
    End Property

    Public ReadOnly Property MinimumVal() As System.Decimal
        Get
            Return mDecMin
        End Get
    End Property

    Public ReadOnly Property Unit() As System.String
        Get
            Return mStrUnit
        End Get
    End Property

    ''' <summary>
    '''   Returns the used mask for the used property values
    ''' </summary>
    Public ReadOnly Property UsedProperties() As UsedProps
        Get
            Return mEnmUsed
        End Get
    End Property

    Public Function GetPercentValue() As Decimal

        Dim DecPrct As Decimal
        Dim DecRange As Decimal

        Try

            ' The offset of the current value from Min is divided by the width of the range.
            ' With Min 0, Max 200 and Current 50 the result is 25. With Min 100, Max 200 and
            ' Current 150 the result is 50.
            DecRange = Math.Abs(mDecMax - mDecMin)
            ' A zero range would divide by zero, so 100 is used instead. The result then equals
            ' the distance from Min: Min 5, Max 5 and Current 30 give 25.
            If DecRange = 0 Then
                DecRange = 100
            End If
            ' Math.Abs makes a Current below Min count like one above it, so Min 100, Max 200 and
            ' Current 50 give 50. Values outside the range can exceed 100.
            DecPrct = (Math.Abs(mDecCurr - mDecMin) * 100) / DecRange

            Return DecPrct

        Catch exp As System.Exception
            ' Any exception is turned into 0 instead of propagating, including an overflow when a
            ' huge difference is multiplied by 100.
            Return 0D
        End Try

    End Function

    ''' <summary>
    ''' The values shown follow the stored mask mEnmUsed; the percent and formatted flags may also come from UseProps.
    ''' </summary>
    Public Overloads Function ToString(ByVal UseProps As UsedProps _
                                       , ByVal Seperator As String) As String

        Dim BooPrct As Boolean
        Dim BooMax As Boolean
        Dim BooMin As Boolean
        Dim BooUnt As Boolean
        Dim StrFrmt As String
        Dim StrSep As String
        Dim StrText As String

        StrSep = (String.Empty & Seperator)
        StrFrmt = ""
        StrText = ""

        ' A Nothing or empty separator becomes "/". The three-value layout below tests the
        ' original argument instead, and then uses " < ".
        If StrSep.Length = 0 Then
            StrSep = "/"
        End If

        ' Formated in either mask switches to grouped two-decimal output, so 1234.5 shows as
        ' 1,234.50 with the current culture's separators. Without it the empty format gives
        ' Decimal's default text.
        If ((mEnmUsed Or UseProps) And UsedProps.Formated) = UsedProps.Formated Then
            StrFrmt = "#,##0.00"
        End If

        ' With nothing recorded, the base ToString is used and a percent or format request in
        ' UseProps is ignored.
        If mEnmUsed = UsedProps.NoProps Then
            StrText = MyBase.ToString
        Else

            BooUnt = ((mEnmUsed And UsedProps.Unit) = UsedProps.Unit)
            BooMax = ((mEnmUsed And UsedProps.Maximum) = UsedProps.Maximum)
            BooMin = ((mEnmUsed And UsedProps.Minimum) = UsedProps.Minimum)
            ' UseProps can add only percent and format; unit, maximum and minimum come from the
            ' stored mask alone.
            BooPrct = (((mEnmUsed Or UseProps) And UsedProps.IsPercent) = UsedProps.IsPercent)

            If BooPrct Then
                'Prozentwert
                Dim DecPrct As Decimal = GetPercentValue()
                ' Min 0, Max 200 and Current 50 print as "25.00 %". The unit is not appended in
                ' this branch.
                StrText = DecPrct.ToString("0.00") & " %"
            Else

                If BooMax Then
                    If BooMin Then
                        If (Seperator Is Nothing) OrElse (Seperator.Length = 0) Then
                            ' Min 0, Current 3 and Max 10 with no separator give "0 < 3 < 10";
                            ' with "|" they give "0 | 3 | 10".
                            StrText = mDecMin.ToString(StrFrmt) & " < " & mDecCurr.ToString(StrFrmt) & " < " & mDecMax.ToString(StrFrmt)
                        Else
                            StrText = mDecMin.ToString(StrFrmt) & " " & StrSep & " " & mDecCurr.ToString(StrFrmt) & " " & StrSep & " " & mDecMax.ToString(StrFrmt)
                        End If
                    Else
                        ' Current and Max alone always use StrSep, so no separator gives "3 / 10".
                        StrText = mDecCurr.ToString(StrFrmt) & " " & StrSep & " " & mDecMax.ToString(StrFrmt)
                    End If
                Else
                    StrText = mDecCurr.ToString(StrFrmt)
                End If

                If BooUnt Then
                    'Einheit anhängen
                    StrText &= (" " & mStrUnit.Trim)
                End If

            End If

        End If

        Return StrText
    End Function

End Class


<Serializable _
, QuavitoCodeInfo("Jan Muster", "2009-11-14", "1.0.0")> _
Public Class QuavitoDataAccMessageEventArgs
    Inherits QuavitoDataAccBaseEventArgs

    Private mStrMsg As String = String.Empty
    ''' <summary>
    ''' Stays 0 unless the two-argument constructor sets it, and this code gives the number no fixed
    ''' meaning.
    ''' </summary>
    Private mIntType As Integer = 0

    Public Sub New()

    End Sub

    Public Sub New(ByVal Msg As String)
        mStrMsg = String.Empty & Msg
    End Sub

    Public Sub New(ByVal Msg As String, ByVal MsgType As Integer)
        mStrMsg = String.Empty & Msg
        mIntType = MsgType
    End Sub

    Public ReadOnly Property Message() As System.String
        Get
            Return mStrMsg
        End Get
    End Property

    Public ReadOnly Property MessageType() As System.Int32
        Get
            Return mIntType
        End Get
    End Property

End Class


<Serializable _
, QuavitoCodeInfo("Jan Muster", "2009-11-14", "1.0.0")> _
Public Class QuavitoDataAccMsgBoxEventArgs
    Inherits QuavitoDataAccBaseEventArgs

    Private mStrPrompt As String = String.Empty
    ''' <summary>
    ''' Constructors without eButtons leave this at 0, which MsgBoxStyle reads as OkOnly.
    ''' </summary>
    Private mEnmButtons As MsgBoxStyle
    Private mStrTitle As String = String.Empty
    ''' <summary>
    ''' Starts at 0, a value no MsgBoxResult member has, until a handler assigns Result.
    ''' </summary>
    Private mEnmResult As MsgBoxResult

    Public Sub New()

    End Sub

    Public Sub New(ByVal sPrompt As String)
        mStrPrompt = (String.Empty & sPrompt).Trim()
    End Sub

    Public Sub New(ByVal sPrompt As String, ByVal sTitle As String)
        mStrPrompt = (String.Empty & sPrompt).Trim()
        mStrTitle = (String.Empty & sTitle).Trim()
    End Sub

    Public Sub New(ByVal sPrompt As String, ByVal eButtons As MsgBoxStyle)
        mStrPrompt = (String.Empty & sPrompt).Trim()
        mEnmButtons = eButtons
    End Sub

    Public Sub New(ByVal sPrompt As String, ByVal sTitle As String, ByVal eButtons As MsgBoxStyle)
        mStrPrompt = (String.Empty & sPrompt).Trim()
        mStrTitle = (String.Empty & sTitle).Trim()
        mEnmButtons = eButtons
    End Sub

    Public ReadOnly Property Prompt() As System.String
        Get
            Return mStrPrompt
        End Get
    End Property

    Public ReadOnly Property Title() As System.String
        Get
            Return mStrTitle
        End Get
    End Property

    Public ReadOnly Property Buttons() As MsgBoxStyle
        Get
            Return mEnmButtons
        End Get
    End Property

    Public Property Result() As MsgBoxResult
        Get
            Return mEnmResult
        End Get
        Set(ByVal Value As MsgBoxResult)
            mEnmResult = Value
        End Set
    End Property

End Class


<Serializable _
, QuavitoCodeInfo("Jan Muster", "2009-11-14", "1.0.0")> _
Public Class QuavitoDataAccExceptionEventArgs
    Inherits QuavitoDataAccBaseEventArgs

    ''' <summary>
    ''' Fields not passed to a constructor stay Nothing, unlike the other classes' strings, which
    ''' start empty. String fields that are passed in are trimmed and never Nothing.
    ''' </summary>
    Private mExecpt As System.Exception
    Private mStrFunction As String
    Private mStrMsg As String
    Private mstrParamVals As String
    Private mStrModul As String
    ''' <summary>
    ''' Writable through Reaction so a handler can return a number to the raiser, and 0 until set.
    ''' </summary>
    Private mIntReact As Integer

    Public Sub New()

    End Sub

    Public Sub New(ByVal Execpt As Exception)
        mExecpt = Execpt
    End Sub

    Public Sub New(ByVal Execpt As Exception, ByVal Msg As String)
        mExecpt = Execpt
        mStrMsg = (String.Empty & Msg).Trim()
    End Sub

    Public Sub New(ByVal Execpt As Exception, ByVal Msg As String, ByVal Fctn As String)
        mExecpt = Execpt
        mStrMsg = (String.Empty & Msg).Trim()
        mStrFunction = (String.Empty & Fctn).Trim()
    End Sub

    Public Sub New(ByVal Execpt As Exception, ByVal Msg As String, ByVal Fctn As String, ByVal PrmVals As String)
        mExecpt = Execpt
        mStrMsg = (String.Empty & Msg).Trim()
        mStrFunction = (String.Empty & Fctn).Trim()
        mstrParamVals = (String.Empty & PrmVals).Trim()
    End Sub

    Public Sub New(ByVal Execpt As Exception, ByVal Msg As String, ByVal Fctn As String, ByVal PrmVals As String, ByVal Mdl As String)
        mExecpt = Execpt
        mStrMsg = (String.Empty & Msg).Trim()
        mStrFunction = (String.Empty & Fctn).Trim()
        mstrParamVals = (String.Empty & PrmVals).Trim()
        mStrModul = (String.Empty & Mdl).Trim()
    End Sub

    Public ReadOnly Property Execption() As System.Exception
        Get
            Return mExecpt
        End Get
    End Property

    Public ReadOnly Property Message() As System.String
        Get
            Return mStrMsg
        End Get
    End Property

    Public ReadOnly Property [Function]() As System.String
        Get
            Return mStrFunction
        End Get
    End Property

    Public ReadOnly Property ParameterValues() As System.String
        Get
            Return mstrParamVals
        End Get
    End Property

    Public ReadOnly Property Modul() As System.String
        Get
            Return mStrModul
        End Get
    End Property

    Public Property Reaction() As System.Int32
        Get
            Return mIntReact
        End Get
        Set(ByVal Value As Int32)
            mIntReact = Value
        End Set
    End Property

End Class

<Serializable _
, QuavitoCodeInfo("Jan Muster", "2009-11-14", "1.0.0")> _
Public Class QuavitoDataAccConnStateChangeEventArgs
    Inherits QuavitoDataAccBaseEventArgs

    Private mBooConn As Boolean
    ''' <summary>
    ''' No constructor takes this value, so it stays False unless a handler sets TryReConnect.
    ''' </summary>
    Private mBooReConn As Boolean
    Private mStrMsg As String = String.Empty

    Public Sub New()

    End Sub

    Public Sub New(ByVal ConnState As Boolean)
        mBooConn = ConnState
    End Sub

    Public Sub New(ByVal ConnState As Boolean, ByVal Msg As String)
        mBooConn = ConnState
        mStrMsg = (String.Empty & Msg).Trim()
    End Sub

    Public ReadOnly Property IsConnected() As Boolean
        Get
            Return mBooConn
        End Get
    End Property

    Public ReadOnly Property Message() As System.String
        Get
            Return mStrMsg
        End Get
    End Property


    Public Property TryReConnect() As System.Boolean
        Get
            Return mBooReConn
        End Get
        Set(ByVal value As Boolean)
            mBooReConn = value
        End Set
    End Property

End Class
End Namespace
