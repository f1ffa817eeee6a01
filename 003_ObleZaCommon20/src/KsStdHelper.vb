Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Text

Public Class KsStdHelper

#Region "  Error Handler"

    ''' <summary>String den Fehlerfunktionen zurÃ¼ck liefern</summary>
    Public Shared ReadOnly Property ErrorString() As String
        Get
            ' Fixed marker returned by ToBase32String when encoding fails. Callers compare
            ' against this property, so changing the text changes what they detect.
            Return "##FEHLER##"
        End Get
    End Property

#End Region

#Region "  String Functions"

    ''' <summary>Alle ZeilenumbrÃ¼che durch sichtbare Zellenendezeiten ersetzen</summary>
    ''' <param name="Message">Zu behandelnde Exeption als Zeichenfolge (String)</param>
    ''' <returns>Ersetzte Zeichenfolge</returns>
    ''' <remarks>Alle ZeilenumbrÃ¼che werden durch sichbaten Zeilenendezeiten ersetzt. So werden Zeilenumbrueche, wie bei TabellenÃ¼berschrittenden ZeilenumbrÃ¼chen erkannt.</remarks>
    Public Shared Function GetErrMsgToLine(ByVal Message As String) As String
        Dim RetVal As String = String.Empty


        Try
            'zeilenumbrueche entfernen
            RetVal = Message.Replace(vbCr, "")
            RetVal = RetVal.Replace(vbLf, "<CrLf>")
        Catch ex As Exception
            ' A Nothing message ends up here, so this text is returned instead of an
            ' exception.
            RetVal = "MESSAGE CONVERSION ERROR! (1)"
        End Try

        Return RetVal
    End Function
    Public Shared Function GetErrMsgToLine(ByVal Excpt As Exception) As String
        Dim RetVal As String = String.Empty

        If Excpt Is Nothing Then
            Return String.Empty
        End If

        Try
            ' The message is flattened before the type name is prepended. The outer call has
            ' no line breaks left to replace; the result reads "[IOException] -> text".
            RetVal = GetErrMsgToLine("[" & Excpt.GetType.Name & "] -> " & GetErrMsgToLine(Excpt.Message))
        Catch ex As Exception
            RetVal = "MESSAGE CONVERSION ERROR! (2)"
        End Try

        Return RetVal
    End Function
    Public Shared Function GetErrMsgToLine(ByVal Excpt As Exception, ByVal Source As String) As String
        Dim RetVal As String = String.Empty

        If Excpt Is Nothing Then
            Return String.Empty
        End If

        Try
            RetVal = GetErrMsgToLine("[" & Excpt.GetType.Name & "] -> " & GetErrMsgToLine(Excpt.Message))

            ' A non-empty source always ends with ": " before being prepended; an empty or
            ' Nothing source adds nothing.
            If Not String.IsNullOrEmpty(Source) AndAlso Not Source.EndsWith(": ") Then Source &= ": "
            RetVal = Source & RetVal
        Catch ex As Exception
            RetVal = "MESSAGE CONVERSION ERROR! (2)"
        End Try

        Return RetVal
    End Function
    ''' <summary>
    ''' Walks the InnerException chain recursively and joins the levels with " // ". It uses the
    ''' full type name, unlike GetErrMsgToLine. A Nothing exception gives an empty string.
    ''' </summary>
    Public Shared Function MakeExceptTree(ByVal Excpt As System.Exception) As String
        Try
            Dim RetVal As String = "[" & Excpt.GetType.ToString & "]->" & GetErrMsgToLine(Excpt.Message)
            If Excpt.InnerException IsNot Nothing Then
                RetVal &= " // " & KsStdHelper.MakeExceptTree(Excpt.InnerException)
            End If
            Return RetVal
        Catch ex As Exception
            Return String.Empty
        End Try

    End Function

    ''' <summary>Version aus einem String parsen</summary>
    ''' <param name="Data">zu parsender Quellstring</param>
    ''' <returns>ausgewerteter Versionsstring oder neue Versionsobjekt</returns>
    Public Shared Function ParseVersionString(ByVal Data As String) As Version
        Dim RetVal As Version
        Try
            Dim VerArr() As String = Data.Trim.Split(".".ToCharArray)
            Dim Verdata(3) As Integer
            For i As Integer = 1 To VerArr.GetUpperBound(0) + 1
                If i < 5 Then Verdata(i - 1) = Integer.Parse(VerArr(i - 1))
            Next
            RetVal = New Version(Verdata(0), Verdata(1), Verdata(2), Verdata(3))
        Catch ex As Exception
            ' Nothing, blank or non-numeric input, or any part the Version constructor
            ' rejects, yields version 0.0.
            RetVal = New Version()
        End Try
        Return RetVal
    End Function

#End Region

#Region "  Function Source, Class Name"

    ''' <summary>Funktionsnamen ermitteln</summary>
    ''' <returns>Fehlertext</returns>
    ''' <remarks>Gibt den Namen der Funktion zurÃ¼ck, aus der die Funktion aufgerufen wurde.</remarks>
    Public Shared Function GetSourceName() As String
        Try

            ' Memberinfo Ã¼ber die aufrufende Funktion ermitteln
            Dim MemberInfo As System.Reflection.MethodBase = New Diagnostics.StackTrace().GetFrame(1).GetMethod

            Return (MemberInfo.DeclaringType.Name & "." & MemberInfo.Name)
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function
    ''' <summary>Funktionsnamen ermitteln</summary>
    ''' <returns>Fehlertext</returns>
    ''' <remarks>Gibt den Namen der Funktion zurÃ¼ck, aus der die Funktion aufgerufen wurde.</remarks>
    Public Shared Function GetSourceName(ByVal Extension As String) As String
        Try

            ' Memberinfo Ã¼ber die aufrufende Funktion ermitteln
            Dim MemberInfo As System.Reflection.MethodBase = New Diagnostics.StackTrace().GetFrame(1).GetMethod
            Dim Source As String = MemberInfo.DeclaringType.Name & "." & MemberInfo.Name

            ' An empty or Nothing extension returns the plain "Type.Method" form.
            If String.IsNullOrEmpty(Extension) Then Return Source

            'Kennzeichnung anstze verbessern
            If Not Extension.StartsWith("[") Then Extension = "[" & Extension
            If Not Extension.StartsWith(".") Then Extension = "." & Extension
            If Not Extension.EndsWith("]") Then Extension &= "]"

            Return Source & Extension
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

#End Region

#Region "  Designmode"

    ''' <summary>ZÃ¼rckgibt ob Komponente gerade im Entwurfsmodus ausgefÃ¼hrt wird</summary>
    ''' <param name="Component">Zu testende Komponente -> Me</param>
    ''' <returns>Ob Entwurfsmodus aktiv ist</returns>
    ''' <remarks>Me</remarks>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Shared Function IsDesignMode(ByVal Component As IComponent) As Boolean
        Try
            ' A component without a site counts as not in design mode. A Nothing component
            ' also returns False through the Catch.
            Return (Not Component.Site Is Nothing AndAlso Component.Site.DesignMode = True)
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

#Region "  Bool/String Convert"

    ''' <summary>Werte-Konvertierung</summary>
    ''' <returns>String ZÃ¼rckgeben</returns>
    ''' <remarks>Als True = "1" </remarks>
    Public Shared Function StringToBool(ByVal Value As String) As Boolean
        Try
            ' The comparison is exact and case-sensitive: only "1" is True, " 1" and "true"
            ' are False, and Nothing gives False.
            Return Value.Equals("1")
        Catch ex As Exception
            Return False
        End Try
    End Function
    Public Shared Function StringToBool(ByVal Value As String, ByVal TrueString As String) As Boolean
        Try
            ' A blank or whitespace-only TrueString falls back to "1". Value itself is not
            ' trimmed before comparing.
            If String.IsNullOrEmpty((String.Empty & TrueString).Trim) Then TrueString = "1"
            Return Value.Equals(TrueString)
        Catch ex As Exception
            Return False
        End Try
    End Function
    Public Shared Function BoolToString(ByVal Value As Boolean) As String
        Try
            If Value Then Return "1"
            Return "0"
        Catch ex As Exception
            Return "0"
        End Try
    End Function
    Public Shared Function BoolToString(ByVal Value As Boolean, ByVal TrueString As String, ByVal FalseString As String) As String
        Try
            ' Blank texts fall back to "1" and "0", so the result is never empty.
            If String.IsNullOrEmpty((String.Empty & TrueString).Trim) Then TrueString = "1"
            If String.IsNullOrEmpty((String.Empty & FalseString).Trim) Then FalseString = "0"
            If Value Then Return TrueString
            Return FalseString
        Catch ex As Exception
            If String.IsNullOrEmpty((String.Empty & FalseString).Trim) Then FalseString = "0"
            Return (FalseString)
        End Try
    End Function

#End Region

#Region "  Flag Functions"

    ''' <summary>Bool-"Flag" in Flag-Variable setzten</summary>
    ''' <param name="Flags">Variable, die die Bitcodierung enthÃ¤lt (ByRef)</param>
    ''' <param name="Mask">Mask der Bitkennung (zB "FlagVar And Const.FlgTopMost")</param>
    ''' <param name="State">Zustand des Flags (True = Flag setzten, False = Flag lÃ¶schen)</param>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Shared Sub FlgHandle(ByRef Flags As Integer, ByVal Mask As Integer, ByVal State As Boolean)
        If State = True Then
            ' Sets every bit of the mask. Flags 5 with mask 2 become 7, and clearing mask 4
            ' from 5 leaves 1.
            Flags = Flags Or Mask
        Else
            Flags = Flags And Not Mask
        End If
    End Sub
    ''' <summary>Bool-"Flag" in Flag-Variable setzten</summary>
    ''' <param name="Flags">Variable, die die Bitcodierung enthÃ¤lt (ByRef)</param>
    ''' <param name="FlgNbr">Nummer des Bit-Flag-Bereiches (0 bis max. 31)</param>
    ''' <param name="State">Zustand des Flags (True = Flag setzten, False = Flag lÃ¶schen)</param>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Shared Function FlgHandle(ByRef Flags As Integer, ByVal FlgNbr As Byte, ByVal State As Boolean) As Boolean
        ' Bit numbers above 31 leave Flags unchanged; otherwise the mask is 2 to the power of
        ' FlgNbr, e.g. bit 3 gives 8.
        If FlgNbr > 31 Then Return False
        Dim Mask As Integer = 1 << FlgNbr
        If State = True Then
            Flags = Flags Or Mask
        Else
            Flags = Flags And Not Mask
        End If
        Return True
    End Function
    ''' <summary>Bool-"Flag" in Flag-Variable setzten</summary>
    ''' <param name="Flags">Variable in der die Flag-Bereiche codiert sind</param>
    ''' <param name="Mask">Mask des gesuchten Bit-Bereiches</param>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Shared Function FlgState(ByVal Flags As Integer, ByVal Mask As Integer) As Boolean
        ' True only when every bit of the mask is set: flags 5 with mask 5 is True, with mask
        ' 7 is False. A mask of 0 always gives True.
        Return (Flags And Mask) = Mask
    End Function
    ''' <summary>Status eines Bool-"Flag" in Flag-Variable abrufen</summary>
    ''' <param name="Flags">Variable in der die Flag-Bereiche codiert sind</param>
    ''' <param name="FlgNbr">Nummer des Bit-Flag-Bereiches (0 bis max. 31)</param>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Shared Function FlgState(ByVal Flags As Integer, ByVal FlgNbr As Byte) As Boolean
        ' Bit numbers above 31 report False instead of failing.
        If FlgNbr > 31 Then Return False
        Dim Mask As Integer = 1 << FlgNbr
        Return (Flags And Mask) = Mask
    End Function

    ''' <summary>Bool-"Flag" in Flag-Variable setzten</summary>
    ''' <param name="Flags">Variable, die die Bitcodierung enthÃ¤lt (ByRef)</param>
    ''' <param name="Mask">Mask der Bitkennung (zB "FlagVar And Const.FlgTopMost")</param>
    ''' <param name="State">Zustand des Flags (True = Flag setzten, False = Flag lÃ¶schen)</param>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Shared Sub FlgHandle(ByRef Flags As Short, ByVal Mask As Short, ByVal State As Boolean)
        If State = True Then
            Flags = CShort(Flags Or Mask)
        Else
            Flags = CShort(Flags And Not Mask)
        End If
    End Sub
    ''' <summary>Bool-"Flag" in Flag-Variable setzten</summary>
    ''' <param name="Flags">Variable, die die Bitcodierung enthÃ¤lt (ByRef)</param>
    ''' <param name="FlgNbr">Nummer des Bit-Flag-Bereiches (0 bis max. 15)</param>
    ''' <param name="State">Zustand des Flags (True = Flag setzten, False = Flag lÃ¶schen)</param>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Shared Function FlgHandle(ByRef Flags As Short, ByVal FlgNbr As Byte, ByVal State As Boolean) As Boolean
        ' Short flags hold bits 0 to 15; higher numbers leave Flags unchanged.
        If FlgNbr > 15 Then Return False
        Dim Mask As Short = CShort(1) << FlgNbr
        If State = True Then
            Flags = CShort(Flags Or Mask)
        Else
            Flags = CShort(Flags And Not Mask)
        End If
    End Function
    ''' <summary>Bool-"Flag" in Flag-Variable setzten</summary>
    ''' <param name="Flags">Variable in der die Flag-Bereiche codiert sind</param>
    ''' <param name="Mask">Mask des gesuchten Bit-Bereiches</param>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Shared Function FlgState(ByVal Flags As Short, ByVal Mask As Short) As Boolean
        Return (Flags And Mask) = Mask
    End Function
    ''' <summary>Bool-"Flag" in Flag-Variable setzten</summary>
    ''' <param name="Flags">Variable in der die Flag-Bereiche codiert sind</param>
    ''' <param name="FlgNbr">Nummer des Bit-Flag-Bereiches (0 bis max. 15)</param>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Shared Function FlgState(ByVal Flags As Short, ByVal FlgNbr As Byte) As Boolean
        ' Bit numbers above 15 report False for Short flags.
        If FlgNbr > 15 Then Return False
        Dim Mask As Short = CShort(2 ^ FlgNbr)
        Return (Flags And Mask) = Mask
    End Function


    ''' <summary>Bool-"Flag" in Flag-Variable setzten</summary>
    ''' <param name="Flags">Variable, die die Bitcodierung enthÃ¤lt (ByRef)</param>
    ''' <param name="Mask">Mask der Bitkennung (zB "FlagVar And Const.FlgTopMost")</param>
    ''' <param name="State">Zustand des Flags (True = Flag setzten, False = Flag lÃ¶schen)</param>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Shared Sub FlgHandle(ByRef Flags As Long, ByVal Mask As Long, ByVal State As Boolean)
        If State = True Then
            Flags = Flags Or Mask
        Else
            Flags = Flags And Not Mask
        End If
    End Sub
    ''' <summary>Bool-"Flag" in Flag-Variable setzten</summary>
    ''' <param name="Flags">Variable, die die Bitcodierung enthÃ¤lt (ByRef)</param>
    ''' <param name="FlgNbr">Nummer des Bit-Flag-Bereiches (0 bis max. 63)</param>
    ''' <param name="State">Zustand des Flags (True = Flag setzten, False = Flag lÃ¶schen)</param>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Shared Function FlgHandle(ByRef Flags As Long, ByVal FlgNbr As Byte, ByVal State As Boolean) As Boolean
        ' Long flags hold bits 0 to 63; higher numbers leave Flags unchanged.
        If FlgNbr > 63 Then Return False
        Dim Mask As Long = 1L << FlgNbr
        If State = True Then
            Flags = Flags Or Mask
        Else
            Flags = Flags And Not Mask
        End If
    End Function
    ''' <summary>Bool-"Flag" in Flag-Variable setzten</summary>
    ''' <param name="Flags">Variable in der die Flag-Bereiche codiert sind</param>
    ''' <param name="Mask">Mask des gesuchten Bit-Bereiches</param>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Shared Function FlgState(ByVal Flags As Long, ByVal Mask As Long) As Boolean
        Return (Flags And Mask) = Mask
    End Function
    ''' <summary>Bool-"Flag" in Flag-Variable setzten</summary>
    ''' <param name="Flags">Variable in der die Flag-Bereiche codiert sind</param>
    ''' <param name="FlgNbr">Nummer des Bit-Flag-Bereiches (0 bis max. 63)</param>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Shared Function FlgState(ByVal Flags As Long, ByVal FlgNbr As Byte) As Boolean
        ' Bit numbers above 63 report False for Long flags.
        If FlgNbr > 63 Then Return False
        Dim Mask As Long = 1L << FlgNbr
        Return (Flags And Mask) = Mask
    End Function

#End Region

#Region "  Conversion Base32"

    'Constants for BASE32 encoding/decoding
    Private Const cBASE32charsNrm As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZ234567"
    Private Const cBASE32charsHEX As String = "0123456789ABCDEFGHIJKLMNOPQRSTUV"
    Private Const cBASE32Pad As String = "="

    ''' <summary>Wandelt die zB Bytes eines Console-Args ($args) in einen Standard-String um</summary>
    ''' <param name="Data">Bytes (A-Z, 2-7) die umgewandelt werden sollen</param>
    ''' <returns>Umgewandeltes String, der durch Padding immer ein Vielfaches von 8 ist</returns>
    ''' <remarks>Standard-Base-32-Alphabet (ohne Padding; siehe RFC 4648; Kapitel 6; Spalte 2. (http://tools.ietf.org/html/rfc4648#section-6))</remarks>
    Public Shared Function ToBase32String(ByVal Data() As Byte) As String
        ' These overloads pass the whole array starting at its lower bound, with the standard
        ' alphabet unless AsHex is given, no grouping when GroupLen is 0, and the default
        ' separator.
        Return ToBase32String(Data, Data.GetLowerBound(0), Data.Length, False, 0, "")
    End Function
    ''' <summary>Wandelt die zB Bytes eines Console-Args ($args) in einen Standard-String um</summary>
    ''' <param name="Data">Bytes (A-Z, 2-7) die umgewandelt werden sollen</param>
    ''' <returns>Umgewandeltes String, der durch Padding immer ein Vielfaches von 8 ist</returns>
    ''' <remarks>Standard-Base-32-Alphabet (ohne Padding; siehe RFC 4648; Kapitel 6; Spalte 2. (http://tools.ietf.org/html/rfc4648#section-6))</remarks>
    Public Shared Function ToBase32String(ByVal Data() As Byte, ByVal GroupLen As Integer) As String
        Return ToBase32String(Data, Data.GetLowerBound(0), Data.Length, False, GroupLen, "")
    End Function
    ''' <summary>Wandelt die zB Bytes eines Console-Args ($args) in einen Standard-String um</summary>
    ''' <param name="Data">Bytes (A-Z, 2-7) die umgewandelt werden sollen</param>
    ''' <returns>Umgewandeltes String, der durch Padding immer ein Vielfaches von 8 ist</returns>
    ''' <remarks>Standard-Base-32-Alphabet (ohne Padding; siehe RFC 4648; Kapitel 6; Spalte 2. (http://tools.ietf.org/html/rfc4648#section-6))</remarks>
    Public Shared Function ToBase32String(ByVal Data() As Byte, ByVal GroupLen As Integer, ByVal GroupSep As String) As String
        Return ToBase32String(Data, Data.GetLowerBound(0), Data.Length, False, GroupLen, GroupSep)
    End Function
    ''' <summary>Wandelt zu konvertierende Bytes eines Arrays in einen Standard-String um</summary>
    ''' <param name="Data">Array mit den Bytes die umgewandelt werden sollen (Grundzeichen: A-Z, 2-7)</param>
    ''' <param name="Offset">Start-Index innerhalb des Arrays (b.z. 0)</param>
    ''' <param name="Length">Anzahl der zu verarbeitenden Bytes (innerhalb des Arrays ab StartIndex) (bitte aufpassen, dass Offset + Len nicht das Array sprengen)</param>
    ''' <returns>Umgewandeltes String, der durch Padding immer ein Vielfaches von 8 ist</returns>
    ''' <remarks>Standard-Base-32-Alphabet (ohne Padding; siehe RFC 4648; Kapitel 6; Spalte 2. (http://tools.ietf.org/html/rfc4648#section-6))</remarks>
    Public Shared Function ToBase32String(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Length As Integer) As String
        Return ToBase32String(Data, Offset, Length, False, 0, "")
    End Function
    ''' <summary>Wandelt zu konvertierende Bytes eines Arrays in einen Standard-String um</summary>
    ''' <param name="Data">Array mit den Bytes die umgewandelt werden sollen (Grundzeichen: A-Z, 2-7)</param>
    ''' <param name="Offset">Start-Index innerhalb des Arrays (b.z. 0)</param>
    ''' <param name="Length">Anzahl der zu verarbeitenden Bytes (innerhalb des Arrays ab StartIndex) (bitte aufpassen, dass Offset + Len nicht das Array sprengen)</param>
    ''' <returns>Umgewandeltes String, der durch Padding immer ein Vielfaches von 8 ist</returns>
    ''' <remarks>Standard-Base-32-Alphabet (ohne Padding; siehe RFC 4648; Kapitel 6; Spalte 2. (http://tools.ietf.org/html/rfc4648#section-6))</remarks>
    Public Shared Function ToBase32String(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Length As Integer, ByVal GroupLen As Integer) As String
        Return ToBase32String(Data, Offset, Length, False, GroupLen, "")
    End Function
    ''' <summary>Wandelt zu konvertierende Bytes eines Arrays in einen Standard-String um</summary>
    ''' <param name="Data">Array mit den Bytes die umgewandelt werden sollen (Grundzeichen: A-Z, 2-7)</param>
    ''' <param name="Offset">Start-Index innerhalb des Arrays (b.z. 0)</param>
    ''' <param name="Length">Anzahl der zu verarbeitenden Bytes (innerhalb des Arrays ab StartIndex) (bitte aufpassen, dass Offset + Len nicht das Array sprengen)</param>
    ''' <returns>Umgewandeltes String, der durch Padding immer ein Vielfaches von 8 ist</returns>
    ''' <remarks>Standard-Base-32-Alphabet (ohne Padding; siehe RFC 4648; Kapitel 6; Spalte 2. (http://tools.ietf.org/html/rfc4648#section-6))</remarks>
    Public Shared Function ToBase32String(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Length As Integer, ByVal GroupLen As Integer, ByVal GroupSep As String) As String
        Return ToBase32String(Data, Offset, Length, False, GroupLen, GroupSep)
    End Function
    ''' <summary>Wandelt die zB Bytes eines Console-Args ($args) in einen Standard-String um</summary>
    ''' <param name="Data">Bytes (0-9, A-Z / 0-7, A-Z), die umgewandelt werden sollen</param>
    ''' <param name="AsHex">Gibt an, ob die Hex-Variante der DAten erwartet wird (0-9, A-Z) - (ohne Padding; siehe RFC 4648; Kapitel 7; Spalte 4. (http://tools.ietf.org/html/rfc4648#section-7))</param>
    ''' <returns>Umgewandeltes String, der durch Padding immer ein Vielfaches von 8 ist (Standard: A-Z, 2-7 / Hex: 0-9, A-Z)</returns>
    Public Shared Function ToBase32String(ByVal Data() As Byte, ByVal AsHex As Boolean) As String
        Return ToBase32String(Data, Data.GetLowerBound(0), Data.Length, AsHex, 0, "")
    End Function
    ''' <summary>Wandelt die zB Bytes eines Console-Args ($args) in einen Standard-String um</summary>
    ''' <param name="Data">Bytes (0-9, A-Z / 0-7, A-Z), die umgewandelt werden sollen</param>
    ''' <param name="AsHex">Gibt an, ob die Hex-Variante der DAten erwartet wird (0-9, A-Z) - (ohne Padding; siehe RFC 4648; Kapitel 7; Spalte 4. (http://tools.ietf.org/html/rfc4648#section-7))</param>
    ''' <returns>Umgewandeltes String, der durch Padding immer ein Vielfaches von 8 ist (Standard: A-Z, 2-7 / Hex: 0-9, A-Z)</returns>
    Public Shared Function ToBase32String(ByVal Data() As Byte, ByVal AsHex As Boolean, ByVal GroupLen As Integer) As String
        Return ToBase32String(Data, Data.GetLowerBound(0), Data.Length, AsHex, GroupLen, "")
    End Function
    ''' <summary>Wandelt die zB Bytes eines Console-Args ($args) in einen Standard-String um</summary>
    ''' <param name="Data">Bytes (0-9, A-Z / 0-7, A-Z), die umgewandelt werden sollen</param>
    ''' <param name="AsHex">Gibt an, ob die Hex-Variante der DAten erwartet wird (0-9, A-Z) - (ohne Padding; siehe RFC 4648; Kapitel 7; Spalte 4. (http://tools.ietf.org/html/rfc4648#section-7))</param>
    ''' <returns>Umgewandeltes String, der durch Padding immer ein Vielfaches von 8 ist (Standard: A-Z, 2-7 / Hex: 0-9, A-Z)</returns>
    Public Shared Function ToBase32String(ByVal Data() As Byte, ByVal AsHex As Boolean, ByVal GroupLen As Integer, ByVal GroupSep As String) As String
        Return ToBase32String(Data, Data.GetLowerBound(0), Data.Length, AsHex, GroupLen, GroupSep)
    End Function
    ''' <summary>Wandelt zu konvertierende Bytes eines Arrays in einen Standard-String um</summary>
    ''' <param name="Data">Array mit den Bytes die umgewandelt werden sollen (Grundzeichen: 0-9, A-Z / 0-7, A-Z)</param>
    ''' <param name="Offset">Start-Index innerhalb des Arrays (b.z. 0)</param>
    ''' <param name="Length">Anzahl der zu verarbeitenden Bytes (innerhalb des Arrays ab StartIndex) (bitte aufpassen, dass Offset + Len nicht das Array sprengen)</param>
    ''' <param name="AsHex">Gibt an, ob die Hex-Variante der DAten erwartet wird (0-9, A-Z) - (ohne Padding; siehe RFC 4648; Kapitel 7; Spalte 4. (http://tools.ietf.org/html/rfc4648#section-7))</param>
    ''' <returns>Umgewandeltes String, der durch Padding immer ein Vielfaches von 8 ist (Standard: A-Z, 2-7 / Hex: 0-9, A-Z)</returns>
    Public Shared Function ToBase32String(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Length As Integer, ByVal AsHex As Boolean, ByVal GroupLen As Integer, ByVal GroupSep As String) As String
        Try
            Dim Str As String = String.Empty
            ' Empty input or zero length gives an empty string rather than padding.
            If (Length = 0) Or (Data Is Nothing) Or ((Data IsNot Nothing) AndAlso (Data.Length = 0)) Then Return String.Empty
            Dim Chars As String = cBASE32charsNrm
            ' Both alphabets have 32 characters and share the same bit layout. Only the
            ' character chosen for each 5-bit value differs, so encoder and decoder must be
            ' called with the same AsHex.
            If AsHex Then Chars = cBASE32charsHEX
            Dim DataByte5List As New List(Of Long)
            Dim i As Integer = Offset
            Dim b As Long = 0
            Dim DataByte5Count As Integer = 0
            Do While i < Offset + Length
                b = 0
                DataByte5Count = 0
                Do While (i < Offset + Length) And (DataByte5Count < 5)
                    ' Up to 5 bytes (40 bits) are packed big-endian into one Long, first byte
                    ' highest. A Long is needed because 40 bits do not fit into an Integer.
                    b = b << 8
                    b += Data(i)
                    i += 1
                    DataByte5Count += 1
                Loop
                ' A short last group is shifted left so its first byte still sits in bits
                ' 39..32. The missing bytes become zero bits, and the character loop can
                ' always read from the top.
                b = b << (8 * (5 - DataByte5Count))
                DataByte5List.Add(b)
            Loop
            For Each DataByte5 As Long In DataByte5List
                For j As Integer = 0 To 8 - 1
                    ' Character j takes bits (39 - 5j) down to (35 - 5j). j = 0 reads the top
                    ' five bits, and every group of 5 bytes yields exactly 8 characters.
                    Str &= Chars((DataByte5 >> (((7 - j)) * 5)) And &H1F)
                Next
            Next
            'Aufbereiten / Filler / Pad
            Dim ByteCount As Integer = CInt(Math.Ceiling(((Length Mod 5) * 8) / 5))
            ' Remainders map to significant characters: 1 byte gives 2, 2 give 4 (3.2 rounded
            ' up), 3 give 5 (4.8), 4 give 7 (6.4). Remainder 0 means the last group was full,
            ' so all 8 characters stay and no padding follows.
            If ByteCount = 0 Then ByteCount = 8
            ' Cut the characters that came only from the zero fill, then pad with "=" so the
            ' length stays a multiple of 8. One byte 0x66 gives "MY======".
            Str = Str.Substring(0, Str.Length - (8 - ByteCount))
            Str &= New String(CChar(cBASE32Pad), 8 - ByteCount)
            'Zeichen gruppieren
            If (GroupLen > 0) And (GroupLen < Str.Length) Then
                GroupSep = String.Empty & GroupSep
                ' Only the first character of the separator is used. A blank separator, or one
                ' that is "=" or an alphabet character, is replaced by a space so
                ' FromBase32String can strip it without touching data.
                If String.IsNullOrEmpty(GroupSep) Then
                    GroupSep = " "
                ElseIf (Chars & "=").Contains(GroupSep.Substring(0, 1)) Then
                    GroupSep = " "
                Else
                    GroupSep = GroupSep.Substring(0, 1)
                End If

                Dim newStrB As New StringBuilder
                Dim i2 As Integer = 0
                ' Full groups are joined by the separator, and a shorter rest is appended
                ' after one more separator. 8 characters with GroupLen 3 give "ABC DEF GH".
                Do While (Str.Length - i2) >= GroupLen
                    newStrB.Append((Str.Substring(i2, GroupLen)))
                    i2 += GroupLen
                    If ((Str.Length - i2) >= GroupLen) Then
                        newStrB.Append(GroupSep)
                    ElseIf ((Str.Length - i2) > 0) Then
                        newStrB.Append(GroupSep & Str.Substring(i2))
                    End If
                Loop
                Str = newStrB.ToString
            End If
            'Rückgabe-String erzeugen und Konvertieren
            Return Str
        Catch ex As Exception
            ' Failures are not thrown. Callers must compare the result with ErrorString to
            ' detect them.
            Return KsStdHelper.ErrorString
        End Try
    End Function
    ''' <summary>Wandelt einen Standard-String in ein Bytes-Array um</summary>
    ''' <param name="Data">Standard-Base-32-String (zB Bytes einer Kommandozeile ($args) der durch die Base32-Aufbereitung (siehe FuncBase32ToBase32) gekommen ist)</param>
    ''' <returns>Array mit gewandelten Bytes (A-Z, 2-7)</returns>
    Public Shared Function FromBase32String(ByVal Data As String) As Byte()
        Return FromBase32String(Data, False, "")
    End Function
    ''' <summary>Wandelt einen Standard-String in ein Bytes-Array um</summary>
    ''' <param name="Data">Standard-Base-32-String (zB Bytes einer Kommandozeile ($args) der durch die Base32-Aufbereitung (siehe FuncBase32ToBase32) gekommen ist)</param>
    ''' <returns>Array mit gewandelten Bytes (A-Z, 2-7)</returns>
    Public Shared Function FromBase32String(ByVal Data As String, ByVal GroupSep As String) As Byte()
        Return FromBase32String(Data, False, GroupSep)
    End Function
    ''' <summary>Wandelt ein Stantartstring in die ursprünglichen Bytes um</summary>
    ''' <param name="Data">Standard-Base-32-String (evl. vergleichbar mit Bytes einer Kommandozeile ($args))</param>
    ''' <param name="AsHex">Gibt an, ob die Hex-Variante der DAten zu erwarten ist (0-9, A-Z) - (ohne Padding; siehe RFC 4648; Kapitel 7; Spalte 4. (http://tools.ietf.org/html/rfc4648#section-7))</param>
    ''' <returns>Array mit gewandelten Bytes (A-Z, 2-7) bzw. (0-9, A-Z)</returns>
    ''' <remarks>Standard-Base-32-Alphabet (ohne Padding; siehe RFC 4648; Kapitel 6; Spalte 2. (http://tools.ietf.org/html/rfc4648#section-6))</remarks>
    Public Shared Function FromBase32String(ByVal Data As String, ByVal AsHex As Boolean) As Byte()
        Return FromBase32String(Data, AsHex, "")
    End Function
    ''' <summary>Wandelt ein StandardString in die ursprünglichen Bytes um</summary>
    ''' <param name="Data">Standard-Base-32-String (evl. vergleichbar mit Bytes einer Kommandozeile ($args))</param>
    ''' <param name="AsHex">Gibt an, ob die Hex-Variante der DAten zu erwarten ist (0-9, A-Z) - (ohne Padding; siehe RFC 4648; Kapitel 7; Spalte 4. (http://tools.ietf.org/html/rfc4648#section-7))</param>
    ''' <returns>Array mit gewandelten Bytes (A-Z, 2-7) bzw. (0-9, A-Z)</returns>
    ''' <remarks>Standard-Base-32-Alphabet (ohne Padding; siehe RFC 4648; Kapitel 6; Spalte 2. (http://tools.ietf.org/html/rfc4648#section-6))</remarks>
    Public Shared Function FromBase32String(ByVal Data As String, ByVal AsHex As Boolean, ByVal GroupSep As String) As Byte()
        Try
            Dim StrByteList As New List(Of Byte)
            Dim DataByte5List As New List(Of Long)
            Dim Chars As String = cBASE32charsNrm
            If AsHex Then Chars = cBASE32charsHEX
            'Parameter-Strings aufbereiten
            Data = String.Empty & Data
            Data = Data.Replace(vbCr, "")
            Data = Data.Replace(vbLf, "")
            ' Padding is taken off before decoding. Its length is recomputed from the
            ' remaining character count at the end.
            Data = Data.TrimEnd(cBASE32Pad.ToCharArray)
            GroupSep = String.Empty & GroupSep
            If GroupSep.Length > 1 Then GroupSep = GroupSep.Substring(0, 1)
            ' The separator is removed only when it is neither "=" nor a character of the
            ' alphabet. Otherwise data characters would be deleted. This matches the encoder,
            ' which never emits such a separator.
            If (Not String.IsNullOrEmpty(GroupSep)) And (Not ("=" & Chars).Contains(GroupSep)) Then Data = Data.Replace(GroupSep, "")
            Data = Data.TrimEnd(cBASE32Pad.ToCharArray)
            ' Empty or all-padding input gives an empty array, not Nothing.
            If Data.Length = 0 Then Return New Byte(-1) {}
            Dim i As Integer = 0
            Dim b As Long = 0
            Dim DataByteCount As Integer = 0
            Do While i < Data.Length
                b = 0
                DataByteCount = 0
                Do While (i < Data.Length) And (DataByteCount < 8)
                    ' Each character adds 5 bits, the first character landing highest. Its
                    ' value is its position in the chosen alphabet, so decoding must use the
                    ' same alphabet as encoding.
                    b = b << 5
                    Dim Idx As Integer = Chars.IndexOf(Data.Chars(i))
                    If Idx < 0 Then Throw New FormatException()
                    b = b Or Idx
                    i += 1
                    DataByteCount += 1
                Loop
                ' Like the encoder, a short last group is shifted left so its first character
                ' sits in bits 39..35. Extraction can then always take 5 bytes from the top.
                b = b << (5 * (8 - DataByteCount))
                DataByte5List.Add(b)
            Loop
            For Each DataByte5 As Long In DataByte5List
                For j As Integer = 0 To 5 - 1
                    ' Byte j is bits (39 - 8j) down to (32 - 8j) of the 40-bit group.
                    StrByteList.Add(CByte(((DataByte5 >> (((4 - j)) * 8)) And &HFF)))
                Next
            Next
            'Abschneiden von Padding
            Dim ByteCount As Integer = CInt(Math.Floor(Data.Length * 5 / 8))
            Dim SpareCount As Integer = StrByteList.Count - ByteCount
            StrByteList.RemoveRange(StrByteList.Count - SpareCount, SpareCount)
            'Ausgabe
            Return StrByteList.ToArray
        Catch ex As Exception
            ' Any failure also gives an empty array, so callers cannot tell a failed decode
            ' from empty input.
            Return New Byte(-1) {}
        End Try
    End Function


#End Region


End Class
