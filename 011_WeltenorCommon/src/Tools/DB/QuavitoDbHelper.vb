' Reads results back from SQL Server stored-procedure calls and checks which databases a server
' holds. The return-code readers scan a parameter collection for the parameter marked ReturnValue.
' The output-value readers first resolve a name through GetParam or GetParamP, which accept a name
' with or without the leading at-sign and reject pure input parameters. They then convert the
' value to the caller's type and report SQL NULL through a separate flag. The database checks list
' the server's databases through the connection schema and compare names in lower case, and every
' reader reports failure through a Boolean instead of throwing.
Imports System.Data
Imports System.Data.SqlClient

Namespace Tools.DB

''' <summary>
''' The S-suffixed members and the Integer-out GetSpReturnCode are Shared. The GetParamValue family,
''' the other GetSpReturnCode overloads and the database checks need an instance of the helper.
''' </summary>
Public Class QuavitoDbHelper


#Region "Functions to get the result of Stored Procedures"

    ''' <summary>
    ''' Synchronized on an instance method locks the helper object for the call, so callers sharing
    ''' one instance run one at a time. The Shared members lock the class type instead.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
    Public Function GetSpReturnCode(ByVal Params As SqlClient.SqlParameterCollection) As Integer

        ' Passes a literal False as the ByRef flag, so the validity result is discarded. A return
        ' of 0 then cannot be told apart from a missing or unreadable return value.
        Return GetSpReturnCode(Params, False)

    End Function

    ''' <summary>
    ''' Returns the stored procedure's return code. IsValid is True only when a ReturnValue
    ''' parameter was found and its value converted to Integer; otherwise the result is 0 with
    ''' IsValid False.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
    Public Function GetSpReturnCode(ByVal Params As SqlClient.SqlParameterCollection, _
                                    ByRef IsValid As Boolean) As Integer

        Dim sp As SqlClient.SqlParameter

        Try

            ' Reset validity of code retrieval.
            IsValid = False

            ' Only the first parameter with ReturnValue direction counts, because Return exits on
            ' it. If the loop ends without a match, the function falls through and yields the
            ' Integer default 0.
            For Each sp In Params

                If sp.Direction = ParameterDirection.ReturnValue Then
                    ' IsValid is set before the conversion. If CInt throws, for example on DBNull
                    ' when no value was delivered, the Catch puts it back to False.
                    IsValid = True
                    Return CInt(sp.Value)
                End If

            Next

        Catch ex As Exception
            ' The exception is swallowed and the function returns 0.
            IsValid = False
        End Try

    End Function

    ''' <summary>
    ''' Does the same search with the roles swapped: the Boolean result tells whether a code was
    ''' read, and ReturnCode carries it. ReturnCode is left untouched when no ReturnValue parameter
    ''' exists, so its value after a False result is whatever the caller passed in.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
    Public Shared Function GetSpReturnCode(ByVal Params As SqlClient.SqlParameterCollection, _
                                           ByRef ReturnCode As Integer) As Boolean

        Dim sp As SqlClient.SqlParameter

        Try

            ' Reset validity of code retrieval.
            GetSpReturnCode = False

            For Each sp In Params

                If sp.Direction = ParameterDirection.ReturnValue Then

                    ' Set True before the conversion. A failing CInt jumps to the Catch, which
                    ' turns the result back to False and leaves ReturnCode unassigned.
                    GetSpReturnCode = True

                    ReturnCode = CInt(sp.Value)

                    ' Stops at the first ReturnValue parameter, matching the Integer-returning
                    ' overloads.
                    Exit For

                End If

            Next

        Catch ex As Exception
            GetSpReturnCode = False
        End Try

    End Function

    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
    Public Shared Function GetSpReturnCodeS(ByVal Params As SqlClient.SqlParameterCollection) As Integer

        ' Discards the validity flag like the instance overload does, so 0 comes back for a
        ' missing, null or non-numeric return value.
        Return GetSpReturnCodeS(Params, False)

    End Function

    ''' <summary>
    ''' Shared twin of the instance IsValid overload with the same rules; the lock is taken on the
    ''' class type instead of an object.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
    Public Shared Function GetSpReturnCodeS(ByVal Params As SqlClient.SqlParameterCollection, _
                                            ByRef IsValid As Boolean) As Integer

        Dim sp As SqlClient.SqlParameter

        Try

            ' Reset validity of code retrieval.
            IsValid = False

            For Each sp In Params

                If sp.Direction = ParameterDirection.ReturnValue Then
                    IsValid = True
                    Return CInt(sp.Value)
                End If

            Next

        Catch ex As Exception
            IsValid = False
        End Try

    End Function

    ''' <summary>
    ''' Shared twin of the Boolean-returning overload above. For example, a ReturnValue parameter
    ''' holding 5 gives True with ReturnCode 5, while one holding DBNull gives False and ReturnCode
    ''' keeps the caller's value.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
    Public Shared Function GetSpReturnCodeS(ByVal Params As SqlClient.SqlParameterCollection, _
                                            ByRef ReturnCode As Integer) As Boolean

        Dim sp As SqlClient.SqlParameter

        Try

            ' Reset validity of code retrieval.
            GetSpReturnCodeS = False

            For Each sp In Params

                If sp.Direction = ParameterDirection.ReturnValue Then

                    GetSpReturnCodeS = True

                    ReturnCode = CInt(sp.Value)

                    Exit For

                End If

            Next

        Catch ex As Exception
            GetSpReturnCodeS = False
        End Try

    End Function

#End Region


#Region "Functions to get the output parameter values of Stored Procedures"


    ''' <summary>
    ''' Reads a named output, input-output or return-value parameter as Int16. It returns False when
    ''' no such parameter resolves or the conversion fails, and in both cases Value and IsNull keep
    ''' whatever the caller passed in. A null value gives True with IsNull True, and Value is not
    ''' written.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
    Public Shared Function GetParamValueS(ByVal Params As SqlClient.SqlParameterCollection, _
                                          ByVal ParamName As String, _
                                          ByRef Value As Int16, _
                                          ByRef IsNull As Boolean) As Boolean
        Dim p As SqlClient.SqlParameter

        Try
            ' The function name doubles as the result variable. It starts True so that the null
            ' and success branches can return it unchanged; only the Catch lowers it.
            GetParamValueS = True

            ' The name lookup tolerates a missing at-sign; see GetParam.
            p = GetParam(Params, ParamName)
            If p Is Nothing Then
                Return False
            End If

            ' An unset Value is Nothing and a SQL NULL arrives as DBNull.Value; both set IsNull to
            ' True. Any other value sets IsNull to False once it has converted.
            If p.Value Is Nothing OrElse p.Value Is DBNull.Value Then
                IsNull = True
            Else
                ' CType on an Object uses the Visual Basic runtime conversion, so a boxed Int32 of
                ' 7 becomes 7. A value of 40000 exceeds the Int16 range, throws OverflowException
                ' and ends in the Catch with a False result.
                Value = CType(p.Value, Int16)
                IsNull = False
            End If
            Return GetParamValueS
        Catch ex As Exception
            GetParamValueS = False
        End Try
    End Function

    ''' <summary>
    ''' Int32 version of the reader above, with identical name resolution, null and failure rules.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
    Public Shared Function GetParamValueS(ByVal Params As SqlClient.SqlParameterCollection, _
                                          ByVal ParamName As String, _
                                          ByRef Value As Int32, _
                                          ByRef IsNull As Boolean) As Boolean
        Dim p As SqlClient.SqlParameter

        Try
            GetParamValueS = True

            p = GetParam(Params, ParamName)
            If p Is Nothing Then
                Return False
            End If

            If p.Value Is Nothing OrElse p.Value Is DBNull.Value Then
                IsNull = True
            Else
                ' A boxed Int64 beyond the Int32 range, such as 3000000000, overflows here and
                ' yields False.
                Value = CType(p.Value, Int32)
                IsNull = False
            End If
            Return GetParamValueS
        Catch ex As Exception
            GetParamValueS = False
        End Try
    End Function

    ''' <summary>
    ''' Int64 version, with the same rules.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
    Public Shared Function GetParamValueS(ByVal Params As SqlClient.SqlParameterCollection, _
                                          ByVal ParamName As String, _
                                          ByRef Value As Int64, _
                                          ByRef IsNull As Boolean) As Boolean
        Dim p As SqlClient.SqlParameter

        Try
            GetParamValueS = True

            p = GetParam(Params, ParamName)
            If p Is Nothing Then
                Return False
            End If

            If p.Value Is Nothing OrElse p.Value Is DBNull.Value Then
                IsNull = True
            Else
                Value = CType(p.Value, Int64)
                IsNull = False
            End If
            Return GetParamValueS
        Catch ex As Exception
            GetParamValueS = False
        End Try
    End Function

    ''' <summary>
    ''' Single version, with the same rules.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
    Public Shared Function GetParamValueS(ByVal Params As SqlClient.SqlParameterCollection, _
                                          ByVal ParamName As String, _
                                          ByRef Value As Single, _
                                          ByRef IsNull As Boolean) As Boolean
        Dim p As SqlClient.SqlParameter

        Try
            GetParamValueS = True

            p = GetParam(Params, ParamName)
            If p Is Nothing Then
                Return False
            End If

            If p.Value Is Nothing OrElse p.Value Is DBNull.Value Then
                IsNull = True
            Else
                ' Narrowing a Double or Decimal to Single can lose precision without raising an
                ' error.
                Value = CType(p.Value, Single)
                IsNull = False
            End If
            Return GetParamValueS
        Catch ex As Exception
            GetParamValueS = False
        End Try
    End Function

    ''' <summary>
    ''' Double version, with the same rules.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
    Public Shared Function GetParamValueS(ByVal Params As SqlClient.SqlParameterCollection, _
                                          ByVal ParamName As String, _
                                          ByRef Value As Double, _
                                          ByRef IsNull As Boolean) As Boolean
        Dim p As SqlClient.SqlParameter

        Try
            GetParamValueS = True

            p = GetParam(Params, ParamName)
            If p Is Nothing Then
                Return False
            End If

            If p.Value Is Nothing OrElse p.Value Is DBNull.Value Then
                IsNull = True
            Else
                Value = CType(p.Value, Double)
                IsNull = False
            End If
            Return GetParamValueS
        Catch ex As Exception
            GetParamValueS = False
        End Try
    End Function

    ''' <summary>
    ''' Decimal version, with the same rules.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
    Public Shared Function GetParamValueS(ByVal Params As SqlClient.SqlParameterCollection, _
                                          ByVal ParamName As String, _
                                          ByRef Value As Decimal, _
                                          ByRef IsNull As Boolean) As Boolean
        Dim p As SqlClient.SqlParameter

        Try
            GetParamValueS = True

            p = GetParam(Params, ParamName)
            If p Is Nothing Then
                Return False
            End If

            If p.Value Is Nothing OrElse p.Value Is DBNull.Value Then
                IsNull = True
            Else
                Value = CType(p.Value, Decimal)
                IsNull = False
            End If
            Return GetParamValueS
        Catch ex As Exception
            GetParamValueS = False
        End Try
    End Function

    ''' <summary>
    ''' Boolean version, with the same rules.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
    Public Shared Function GetParamValueS(ByVal Params As SqlClient.SqlParameterCollection, _
                                          ByVal ParamName As String, _
                                          ByRef Value As Boolean, _
                                          ByRef IsNull As Boolean) As Boolean
        Dim p As SqlClient.SqlParameter

        Try
            GetParamValueS = True

            p = GetParam(Params, ParamName)
            If p Is Nothing Then
                Return False
            End If

            If p.Value Is Nothing OrElse p.Value Is DBNull.Value Then
                IsNull = True
            Else
                ' The runtime conversion maps a numeric 0 to False and any other number to True,
                ' so both bit and integer outputs read successfully.
                Value = CType(p.Value, Boolean)
                IsNull = False
            End If
            Return GetParamValueS
        Catch ex As Exception
            GetParamValueS = False
        End Try
    End Function

    ''' <summary>
    ''' String version, with the same rules.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
    Public Shared Function GetParamValueS(ByVal Params As SqlClient.SqlParameterCollection, _
                                          ByVal ParamName As String, _
                                          ByRef Value As String, _
                                          ByRef IsNull As Boolean) As Boolean
        Dim p As SqlClient.SqlParameter

        Try
            GetParamValueS = True

            p = GetParam(Params, ParamName)
            If p Is Nothing Then
                Return False
            End If

            If p.Value Is Nothing OrElse p.Value Is DBNull.Value Then
                IsNull = True
            Else
                ' Non-string values are turned into their text form here, so a numeric output of
                ' 12 reads back as the string "12" instead of failing.
                Value = CType(p.Value, String)
                IsNull = False
            End If
            Return GetParamValueS
        Catch ex As Exception
            GetParamValueS = False
        End Try
    End Function

    ''' <summary>
    ''' Date version, with the same rules.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
    Public Shared Function GetParamValueS(ByVal Params As SqlClient.SqlParameterCollection, _
                                          ByVal ParamName As String, _
                                          ByRef Value As Date, _
                                          ByRef IsNull As Boolean) As Boolean
        Dim p As SqlClient.SqlParameter

        Try
            GetParamValueS = True

            p = GetParam(Params, ParamName)
            If p Is Nothing Then
                Return False
            End If

            If p.Value Is Nothing OrElse p.Value Is DBNull.Value Then
                IsNull = True
            Else
                ' A string value is parsed as a date; text that does not parse throws and yields
                ' False.
                Value = CType(p.Value, Date)
                IsNull = False
            End If
            Return GetParamValueS
        Catch ex As Exception
            GetParamValueS = False
        End Try
    End Function

#End Region


#Region "Get a parameter from the stored procedure"

    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
    Private Shared Function GetParam(ByVal Params As SqlClient.SqlParameterCollection, _
                               ByVal ParamName As String) As SqlClient.SqlParameter

        Try
            ' Nothing is the result for every path that does not return early, including a found
            ' parameter whose direction is Input.
            GetParam = Nothing

            If Not ParamName.StartsWith("@") Then
                If Not Params.Contains(ParamName) Then
                    ' Reassigning the ByVal argument changes only the local copy, not the caller's
                    ' string.
                    ParamName = "@" & ParamName
                    If Params.Contains(ParamName) Then
                        If Params(ParamName).Direction <> ParameterDirection.Input Then
                            Return Params(ParamName)
                        End If
                    End If
                Else
                    ' An exact match on the bare name wins, so the at-sign form is not tried even
                    ' when this bare-named parameter turns out to be Input.
                    If Params(ParamName).Direction <> ParameterDirection.Input Then
                        Return Params(ParamName)
                    End If
                End If
            Else
                If Params.Contains(ParamName) Then
                    If Params(ParamName).Direction <> ParameterDirection.Input Then
                        Return Params(ParamName)
                    End If
                End If
            End If

        Catch ex As Exception
            ' A Nothing Params or ParamName throws on first use and lands here, so callers get
            ' Nothing instead of an exception.
            GetParam = Nothing
        End Try

    End Function

#End Region


#Region "Functions to get the output parameter values of Stored Procedures"


    ''' <summary>
    ''' Instance counterpart of the Int16 GetParamValueS with the same contract. The lookup goes
    ''' through GetParamP, and this method is not synchronized itself.
    ''' </summary>
    Public Function GetParamValue(ByVal Params As SqlClient.SqlParameterCollection, _
                                          ByVal ParamName As String, _
                                          ByRef Value As Int16, _
                                          ByRef IsNull As Boolean) As Boolean
        Dim p As SqlClient.SqlParameter

        Try
            GetParamValue = True

            ' GetParamP holds the instance lock only for the lookup; reading and converting the
            ' value happen after the lock is released.
            p = GetParamP(Params, ParamName)
            If p Is Nothing Then
                Return False
            End If

            If p.Value Is Nothing OrElse p.Value Is DBNull.Value Then
                IsNull = True
            Else
                Value = CType(p.Value, Int16)
                IsNull = False
            End If
            Return GetParamValue
        Catch ex As Exception
            GetParamValue = False
        End Try
    End Function

    ''' <summary>
    ''' Int32 instance version, with the same rules as the Int16 one.
    ''' </summary>
    Public Function GetParamValue(ByVal Params As SqlClient.SqlParameterCollection, _
                                          ByVal ParamName As String, _
                                          ByRef Value As Int32, _
                                          ByRef IsNull As Boolean) As Boolean
        Dim p As SqlClient.SqlParameter

        Try
            GetParamValue = True

            p = GetParamP(Params, ParamName)
            If p Is Nothing Then
                Return False
            End If

            If p.Value Is Nothing OrElse p.Value Is DBNull.Value Then
                IsNull = True
            Else
                Value = CType(p.Value, Int32)
                IsNull = False
            End If
            Return GetParamValue
        Catch ex As Exception
            GetParamValue = False
        End Try
    End Function

    ''' <summary>
    ''' Int64 instance version, with the same rules.
    ''' </summary>
    Public Function GetParamValue(ByVal Params As SqlClient.SqlParameterCollection, _
                                          ByVal ParamName As String, _
                                          ByRef Value As Int64, _
                                          ByRef IsNull As Boolean) As Boolean
        Dim p As SqlClient.SqlParameter

        Try
            GetParamValue = True

            p = GetParamP(Params, ParamName)
            If p Is Nothing Then
                Return False
            End If

            If p.Value Is Nothing OrElse p.Value Is DBNull.Value Then
                IsNull = True
            Else
                Value = CType(p.Value, Int64)
                IsNull = False
            End If
            Return GetParamValue
        Catch ex As Exception
            GetParamValue = False
        End Try
    End Function

    ''' <summary>
    ''' Single instance version, with the same rules.
    ''' </summary>
    Public Function GetParamValue(ByVal Params As SqlClient.SqlParameterCollection, _
                                          ByVal ParamName As String, _
                                          ByRef Value As Single, _
                                          ByRef IsNull As Boolean) As Boolean
        Dim p As SqlClient.SqlParameter

        Try
            GetParamValue = True

            p = GetParamP(Params, ParamName)
            If p Is Nothing Then
                Return False
            End If

            If p.Value Is Nothing OrElse p.Value Is DBNull.Value Then
                IsNull = True
            Else
                Value = CType(p.Value, Single)
                IsNull = False
            End If
            Return GetParamValue
        Catch ex As Exception
            GetParamValue = False
        End Try
    End Function

    ''' <summary>
    ''' Double instance version, with the same rules.
    ''' </summary>
    Public Function GetParamValue(ByVal Params As SqlClient.SqlParameterCollection, _
                                          ByVal ParamName As String, _
                                          ByRef Value As Double, _
                                          ByRef IsNull As Boolean) As Boolean
        Dim p As SqlClient.SqlParameter

        Try
            GetParamValue = True

            p = GetParamP(Params, ParamName)
            If p Is Nothing Then
                Return False
            End If

            If p.Value Is Nothing OrElse p.Value Is DBNull.Value Then
                IsNull = True
            Else
                Value = CType(p.Value, Double)
                IsNull = False
            End If
            Return GetParamValue
        Catch ex As Exception
            GetParamValue = False
        End Try
    End Function

    ''' <summary>
    ''' Decimal instance version, with the same rules.
    ''' </summary>
    Public Function GetParamValue(ByVal Params As SqlClient.SqlParameterCollection, _
                                          ByVal ParamName As String, _
                                          ByRef Value As Decimal, _
                                          ByRef IsNull As Boolean) As Boolean
        Dim p As SqlClient.SqlParameter

        Try
            GetParamValue = True

            p = GetParamP(Params, ParamName)
            If p Is Nothing Then
                Return False
            End If

            If p.Value Is Nothing OrElse p.Value Is DBNull.Value Then
                IsNull = True
            Else
                Value = CType(p.Value, Decimal)
                IsNull = False
            End If
            Return GetParamValue
        Catch ex As Exception
            GetParamValue = False
        End Try
    End Function

    ''' <summary>
    ''' Boolean instance version, with the same rules.
    ''' </summary>
    Public Function GetParamValue(ByVal Params As SqlClient.SqlParameterCollection, _
                                          ByVal ParamName As String, _
                                          ByRef Value As Boolean, _
                                          ByRef IsNull As Boolean) As Boolean
        Dim p As SqlClient.SqlParameter

        Try
            GetParamValue = True

            p = GetParamP(Params, ParamName)
            If p Is Nothing Then
                Return False
            End If

            If p.Value Is Nothing OrElse p.Value Is DBNull.Value Then
                IsNull = True
            Else
                Value = CType(p.Value, Boolean)
                IsNull = False
            End If
            Return GetParamValue
        Catch ex As Exception
            GetParamValue = False
        End Try
    End Function

    ''' <summary>
    ''' String instance version; non-string values are converted to text as in the Shared reader.
    ''' </summary>
    Public Function GetParamValue(ByVal Params As SqlClient.SqlParameterCollection, _
                                          ByVal ParamName As String, _
                                          ByRef Value As String, _
                                          ByRef IsNull As Boolean) As Boolean
        Dim p As SqlClient.SqlParameter

        Try
            GetParamValue = True

            p = GetParamP(Params, ParamName)
            If p Is Nothing Then
                Return False
            End If

            If p.Value Is Nothing OrElse p.Value Is DBNull.Value Then
                IsNull = True
            Else
                Value = CType(p.Value, String)
                IsNull = False
            End If
            Return GetParamValue
        Catch ex As Exception
            GetParamValue = False
        End Try
    End Function

    ''' <summary>
    ''' Date instance version, with the same rules.
    ''' </summary>
    Public Function GetParamValue(ByVal Params As SqlClient.SqlParameterCollection, _
                                          ByVal ParamName As String, _
                                          ByRef Value As Date, _
                                          ByRef IsNull As Boolean) As Boolean
        Dim p As SqlClient.SqlParameter

        Try
            GetParamValue = True

            p = GetParamP(Params, ParamName)
            If p Is Nothing Then
                Return False
            End If

            If p.Value Is Nothing OrElse p.Value Is DBNull.Value Then
                IsNull = True
            Else
                Value = CType(p.Value, Date)
                IsNull = False
            End If
            Return GetParamValue
        Catch ex As Exception
            GetParamValue = False
        End Try
    End Function

#End Region


#Region "Datbase exist information functions"

    ''' <summary>
    ''' Functions to test if the database "DbeName" exists
    ''' </summary>
    Public Function DbExists(ByRef CNN As SqlClient.SqlConnection, _
                             ByVal DbName As String) As Boolean
        ' Passes a literal False for IsOk, so a failed schema query and a missing database both
        ' come back as False.
        Return DbExists(CNN, DbName, False)
    End Function

    ''' <summary>
    ''' Functions to test if the database "DbeName" exists
    ''' </summary>
    ''' <param name="IsOk">True if OK</param>
    Public Function DbExists(ByRef CNN As SqlClient.SqlConnection, _
                             ByVal DbName As String, _
                             ByRef IsOk As Boolean) As Boolean
        Dim schema As DataTable
        Dim dbVal As String
        Dim row As DataRow

        Try
            ' IsOk separates a query that ran and found nothing (IsOk True, result False) from one
            ' that failed (IsOk False).
            IsOk = True
            DbExists = False

            ' The target is lowered once here and each server name is lowered in the loop, so the
            ' match ignores case: "Sales" matches a server entry "SALES". A Nothing DbName throws
            ' here and yields False with IsOk False.
            DbName = DbName.ToLower()
            schema = Nothing
            dbVal = String.Empty

            'Get all databases from the server
            schema = CNN.GetSchema("databases")
            ' GetSchema needs an open connection, and a closed one throws and is reported through
            ' IsOk. Each row of the databases collection carries the name in DATABASE_NAME.
            For Each row In schema.Rows				'Check on every database
                If row("DATABASE_NAME") IsNot DBNull.Value Then
                    ' A name that cannot convert to String is treated as empty and skipped, so one
                    ' bad row does not abort the scan.
                    Try
                        dbVal = CType(row("DATABASE_NAME"), String)
                    Catch tryEx As Exception
                        dbVal = String.Empty
                    End Try
                    If Not String.IsNullOrEmpty(dbVal) Then
                        If dbVal.ToLower.Equals(DbName) Then
                            DbExists = True
                            ' Stops at the first match, so later rows are not read.
                            Exit For
                        End If
                    End If
                End If
            Next row

        Catch ex As Exception
            IsOk = False
            DbExists = False
        End Try

    End Function

    ''' <summary>
    ''' Functions to test if the databases of a client exist
    ''' </summary>
    ''' <param name="StdDb">Standard database if true</param>
    ''' <param name="DataPrev">Previous data database if true</param>
    ''' <param name="DataActl">Actual data database if true</param>
    ''' <param name="DataNext">Next data database if true</param>
    ''' <returns>True if OK</returns>
    Public Function DbsOfCltExists(ByRef CNN As SqlClient.SqlConnection, _
                                   ByVal ClntID As Integer, _
                                   ByVal WorkYear As Integer, _
                                   ByRef StdDb As Boolean, _
                                   ByRef DataPrev As Boolean, _
                                   ByRef DataActl As Boolean, _
                                   ByRef DataNext As Boolean) As Boolean
        Dim schema As DataTable
        Dim dbVal As String
        Dim row As DataRow
        Dim StdDbName As String
        Dim DataPrevDbName As String
        Dim DataActlDbName As String
        Dim DataNextDbName As String

        Try
            ' True here only means the check ran. The four ByRef flags report which databases were
            ' found, so all four False with a True result means none exist.
            DbsOfCltExists = True


            ' A negative id returns before the flags are reset, so they keep the caller's values.
            If ClntID < 0 Then
                Return False
            End If

            ' Names are lower-cased to match the lower-cased server names; id 42 gives
            ' "clt00000042". The id is zero-padded to eight digits, but a longer id keeps all its
            ' digits, so 123456789 gives "clt123456789".
            StdDbName = ("Clt" & ClntID.ToString("00000000")).ToLower
            ' Data databases append an underscore and a four-digit year. Id 42 with WorkYear 150
            ' gives "cd00000042_0149", "cd00000042_0150" and "cd00000042_0151" for the previous,
            ' actual and next databases.
            DataPrevDbName = ("CD" & ClntID.ToString("00000000") & (WorkYear - 1).ToString("\_0000")).ToLower
            DataActlDbName = ("CD" & ClntID.ToString("00000000") & WorkYear.ToString("\_0000")).ToLower
            DataNextDbName = ("CD" & ClntID.ToString("00000000") & (WorkYear + 1).ToString("\_0000")).ToLower

            ' Cleared before the scan, so a flag can only be True if its name was seen during this
            ' call.
            StdDb = False
            DataPrev = False
            DataActl = False
            DataNext = False

            schema = Nothing
            dbVal = String.Empty

            'Get all databases from the server
            schema = CNN.GetSchema("databases")

            ' One pass over the server list serves all four checks.
            For Each row In schema.Rows				'Check on every database
                If row("DATABASE_NAME") IsNot DBNull.Value Then
                    Try
                        dbVal = CType(row("DATABASE_NAME"), String)
                    Catch tryEx As Exception
                        dbVal = String.Empty
                    End Try
                    ' Lowering here lets the Equals calls below compare directly against the
                    ' lower-cased target names.
                    dbVal = dbVal.ToLower

                    If Not String.IsNullOrEmpty(dbVal) Then
                        ' Each flag latches: once a row has matched, later rows cannot reset it.
                        ' There is no early exit, so every row is visited even after all four
                        ' flags are True.
                        If Not StdDb Then
                            StdDb = dbVal.Equals(StdDbName)
                        End If
                        If Not DataPrev Then
                            DataPrev = dbVal.Equals(DataPrevDbName)
                        End If
                        If Not DataActl Then
                            DataActl = dbVal.Equals(DataActlDbName)
                        End If
                        If Not DataNext Then
                            DataNext = dbVal.Equals(DataNextDbName)
                        End If
                    End If
                End If
            Next row

        Catch ex As Exception
            ' Flags set before the failure keep their values, so they may reflect a partial scan.
            DbsOfCltExists = False
        End Try

    End Function

    ''' <summary>
    ''' Get all databases from the server
    ''' </summary>
    Public Function GetDataBases(ByRef CNN As SqlClient.SqlConnection, _
                                 ByRef DbColl As Microsoft.VisualBasic.Collection) As Boolean
        Dim schema As DataTable
        Dim dbVal As String
        Dim row As DataRow


        Try
            GetDataBases = True

            ' DbColl is replaced, not cleared, so a collection the caller passed in is left as it
            ' was and the caller's variable now points to the new one.
            DbColl = New Microsoft.VisualBasic.Collection

            schema = Nothing
            dbVal = String.Empty

            'Get all databases from the server
            schema = CNN.GetSchema("databases")
            ' Names are added in the order the schema returns them and keep their original case.
            ' The collection is keyed by position only, starting at 1, so duplicate names would
            ' both be kept.
            For Each row In schema.Rows				'Check on every database
                If row("DATABASE_NAME") IsNot DBNull.Value Then
                    Try
                        dbVal = CType(row("DATABASE_NAME"), String)
                    Catch tryEx As Exception
                        dbVal = String.Empty
                    End Try
                    If Not String.IsNullOrEmpty(dbVal) Then
                        DbColl.Add(dbVal)
                    End If
                End If
            Next row

        Catch ex As Exception
            GetDataBases = False
            ' A failure discards any names already added and hands back an empty collection
            ' alongside the False result.
            DbColl = New Microsoft.VisualBasic.Collection
        Finally
            ' Ensures the caller never receives Nothing, whichever path was taken.
            If DbColl Is Nothing Then
                DbColl = New Microsoft.VisualBasic.Collection
            End If
        End Try

    End Function

#End Region


#Region "Get a parameter from the stored procedure"

    ''' <summary>
    ''' Instance copy of GetParam with the same name resolution and direction rules. It locks the
    ''' helper instance instead of the class type, so it does not wait on the Shared readers.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
    Private Function GetParamP(ByVal Params As SqlClient.SqlParameterCollection, _
                               ByVal ParamName As String) As SqlClient.SqlParameter

        Try
            GetParamP = Nothing

            If Not ParamName.StartsWith("@") Then
                If Not Params.Contains(ParamName) Then
                    ParamName = "@" & ParamName
                    If Params.Contains(ParamName) Then
                        If Params(ParamName).Direction <> ParameterDirection.Input Then
                            Return Params(ParamName)
                        End If
                    End If
                Else
                    If Params(ParamName).Direction <> ParameterDirection.Input Then
                        Return Params(ParamName)
                    End If
                End If
            Else
                If Params.Contains(ParamName) Then
                    If Params(ParamName).Direction <> ParameterDirection.Input Then
                        Return Params(ParamName)
                    End If
                End If
            End If

        Catch ex As Exception
            GetParamP = Nothing
        End Try

    End Function

#End Region

End Class

End Namespace
