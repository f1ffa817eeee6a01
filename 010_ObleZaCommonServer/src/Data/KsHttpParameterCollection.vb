' Keeps an ordered list of KsHttpParameter objects on top of CollectionBase, and converts that
' list to and from a parameter string joined by '&'. Lookups by name compare lower-cased names and
' take the first match. Duplicates can be added, but only the earliest one is found, changed or
' removed by name. The typed GetValueOfItem and SetValueOfItem overloads go through the name
' indexer to the parameter's typed property, and SetValueOfItem can append through Add when the
' name is missing. Every member catches all exceptions and reports failure as False, Nothing or an
' empty string instead of throwing.
Namespace Data
''' <summary>
''' The loops and indexers cast each stored item to KsHttpParameter. Any other kind of item in the
''' list would make them throw, and the surrounding Catch turns that into a failure result.
''' </summary>
Public Class KsHttpParameterCollection
    Inherits CollectionBase

    ''' <summary>
    ''' Adds the object as given, with no check for an existing name. CollectionBase's validation
    ''' rejects Nothing, and the Catch turns that into False.
    ''' </summary>
    Public Function Add(ByVal Param As KsHttpParameter) As Boolean
        Try
            List.Add(Param)

            Return True
        Catch ex As Exception

            Return False
        End Try
    End Function
    ''' <summary>
    ''' Value is typed Object, so every SetValueOfItem overload can pass its boxed value through
    ''' here. An exception from the KsHttpParameter constructor also yields False.
    ''' </summary>
    Public Function Add(ByVal Name As String, ByVal Value As Object) As Boolean
        Try
            Dim p As New KsHttpParameter(Name, Value)

            List.Add(p)

            Return True
        Catch ex As Exception

            Return False
        End Try
    End Function
    ''' <summary>
    ''' Used by FromParamString for each piece of a parameter string. The new parameter is added
    ''' only when FromUrlStr reports success, so a rejected piece leaves the collection unchanged.
    ''' </summary>
    Public Function Add(ByVal ParamString As String) As Boolean
        Try
            Dim p As New KsHttpParameter

            If p.FromUrlStr(ParamString) Then
                List.Add(p)
            Else
                Return False
            End If

            Return True
        Catch ex As Exception

            Return False
        End Try
    End Function
    ''' <summary>
    ''' An index outside 0 to Count-1 makes RemoveAt throw, and that is reported as False.
    ''' </summary>
    Public Function Remove(ByVal Index As Integer) As Boolean
        Try
            List.RemoveAt(Index)

            Return True
        Catch ex As Exception

            Return False
        End Try
    End Function
    ''' <summary>
    ''' Removes only the first parameter whose name matches case-insensitively, and later duplicates
    ''' stay. The match is located first and removed after the loop, because removing inside the For
    ''' Each would break the running enumeration.
    ''' </summary>
    Public Function Remove(ByVal Name As String) As Boolean
        Try
            ' Preset so that a successful removal reaches the end of the function and returns
            ' True.
            Remove = True

            ' A Nothing name throws here, and the Catch returns False. ToLower uses the current
            ' culture's casing rules.
            Name = Name.ToLower

            Dim Found As KsHttpParameter = Nothing

            For Each Param As KsHttpParameter In List
                If Param.Name.ToLower = Name.ToLower Then
                    Found = Param
                    Exit For
                End If
            Next

            If Not Found Is Nothing Then
                List.Remove(Found)
            Else
                Return False
            End If
        Catch ex As Exception

            Return False
        End Try
    End Function
    ''' <summary>
    ''' CollectionBase throws when the object is Nothing or is not in the list, so both cases return
    ''' False. Matching is by object equality, not by name.
    ''' </summary>
    Public Function Remove(ByVal Param As KsHttpParameter) As Boolean
        Try
            List.Remove(Param)

            Return True
        Catch ex As Exception

            Return False
        End Try
    End Function
    ''' <summary>
    ''' An index that is out of range gives Nothing instead of an exception.
    ''' </summary>
    Default Public ReadOnly Property Param(ByVal Index As Integer) As KsHttpParameter
        Get
            Try
                Return List(Index)
            Catch ex As Exception

                Return Nothing
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Returns the first case-insensitive match, or Nothing. The Get and Set overloads below rely
    ''' on this Nothing to detect a missing name. A failed lookup, such as a Nothing Name, also
    ''' gives Nothing.
    ''' </summary>
    Default Public ReadOnly Property Param(ByVal Name As String) As KsHttpParameter
        Get
            Try
                Dim Result As KsHttpParameter = Nothing

                Name = Name.ToLower

                For Each Item As KsHttpParameter In List
                    If Item.Name.ToLower = Name.ToLower Then
                        Result = Item
                        Exit For
                    End If
                Next

                Return Result
            Catch ex As Exception

                Return Nothing
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Uses the same first-match rule as the name indexer, but enumerates Me rather than List over
    ''' the same items. A Nothing name ends in the Catch and returns False.
    ''' </summary>
    Public Function ContainsParam(ByVal ParamName As String) As Boolean
        Try
            Dim Result As Boolean = False

            ParamName = ParamName.ToLower

            For Each Param As KsHttpParameter In Me
                If Param.Name.ToLower = ParamName.ToLower Then
                    Result = True
                    Exit For
                End If
            Next

            Return Result
        Catch ex As Exception

            Return False
        End Try
    End Function
    ''' <summary>
    ''' Appends each parameter's ToUrlStr followed by '&amp;', then trims the end. For example,
    ''' parameters rendering as a=1 and b=2 give a=1&amp;b=2. TrimEnd removes every trailing
    ''' '&amp;', including any that ends the last parameter's own text. An empty collection gives an
    ''' empty string.
    ''' </summary>
    Public Function ToParamString() As String
        Try
            Dim c As New Text.StringBuilder

            For Each par As KsHttpParameter In Me
                c.Append(par.ToUrlStr & "&")
            Next

            Return c.ToString.TrimEnd("&")
        Catch ex As Exception

            Return String.Empty
        End Try
    End Function
    ''' <summary>
    ''' Builds the same text as the overload above, but reports failure through the return value.
    ''' Result is empty both on failure and for an empty collection, so only the Boolean tells the
    ''' two cases apart.
    ''' </summary>
    Public Function ToParamString(ByRef Result As String) As Boolean
        Try
            ToParamString = True

            Result = String.Empty

            Dim c As New Text.StringBuilder

            For Each par As KsHttpParameter In Me
                c.Append(par.ToUrlStr & "&")
            Next

            Result = c.ToString.TrimEnd("&")
        Catch ex As Exception

            Result = String.Empty

            Return False
        End Try
    End Function
    ''' <summary>
    ''' Clears first, so the old parameters are gone even if parsing then fails. A Nothing argument
    ''' empties the collection and returns False.
    ''' </summary>
    Public Function FromParamString(ByVal ParamString As String) As Boolean
        Try
            Me.Clear()

            For Each s As String In ParamString.Split("&")
                ' The result of Add is ignored, so pieces that FromUrlStr rejects, such as the
                ' empty piece in a=1&&b=2, are skipped silently and True is still returned.
                Me.Add(s)
            Next

            Return True
        Catch ex As Exception

            Return False
        End Try
    End Function
    ''' <summary>
    ''' Parses only what follows the first '?'. For example, /page?a=1&amp;b=2 passes a=1&amp;b=2
    ''' on, and a string without '?' is used whole. A trailing '?' passes an empty string.
    ''' </summary>
    Public Function FromUrlString(ByVal UrlString As String) As Boolean
        Try
            FromUrlString = True

            Dim Index As Integer = UrlString.IndexOf("?")

            If Index > -1 Then
                FromUrlString = FromParamString(UrlString.Substring(Index + 1))
            Else
                FromUrlString = FromParamString(UrlString)
            End If
        Catch ex As Exception

            Return False
        End Try
    End Function

    ''' <summary>
    ''' A missing name makes Param return Nothing, so reading ValueString throws. The Catch then
    ''' resets Value and returns False. Each typed overload below follows the same pattern, and a
    ''' throwing typed property also ends there.
    ''' </summary>
    Public Function GetValueOfItem(ByVal ItemName As String, ByRef Value As String) As Boolean
        Try
            Value = Me.Param(ItemName).ValueString

            Return True
        Catch ex As Exception
            Value = String.Empty

            Return False
        End Try
    End Function
    ''' <summary>
    ''' On a missing name or a failed read, Value becomes False and the call returns False.
    ''' </summary>
    Public Function GetValueOfItem(ByVal ItemName As String, ByRef Value As Boolean) As Boolean
        Try
            Value = Me.Param(ItemName).BoolVal

            Return True
        Catch ex As Exception
            Value = False

            Return False
        End Try
    End Function
    Public Function GetValueOfItem(ByVal ItemName As String, ByRef Value As Byte) As Boolean
        Try
            Value = Me.Param(ItemName).ByteVal

            Return True
        Catch ex As Exception
            Value = 0

            Return False
        End Try
    End Function
    Public Function GetValueOfItem(ByVal ItemName As String, ByRef Value As SByte) As Boolean
        Try
            Value = Me.Param(ItemName).SByteVal

            Return True
        Catch ex As Exception
            Value = 0

            Return False
        End Try
    End Function
    Public Function GetValueOfItem(ByVal ItemName As String, ByRef Value As Int16) As Boolean
        Try
            Value = Me.Param(ItemName).Int16Val

            Return True
        Catch ex As Exception
            Value = 0

            Return False
        End Try
    End Function
    Public Function GetValueOfItem(ByVal ItemName As String, ByRef Value As Int32) As Boolean
        Try
            Value = Me.Param(ItemName).Int32Val

            Return True
        Catch ex As Exception
            Value = 0

            Return False
        End Try
    End Function
    ''' <summary>
    ''' A failed read leaves Value at 0, which a caller can only tell apart from a real 0 by the
    ''' returned Boolean.
    ''' </summary>
    Public Function GetValueOfItem(ByVal ItemName As String, ByRef Value As Int64) As Boolean
        Try
            Value = Me.Param(ItemName).Int64Val

            Return True
        Catch ex As Exception
            Value = 0

            Return False
        End Try
    End Function
    Public Function GetValueOfItem(ByVal ItemName As String, ByRef Value As UInt16) As Boolean
        Try
            Value = Me.Param(ItemName).UInt16Val

            Return True
        Catch ex As Exception
            Value = 0

            Return False
        End Try
    End Function
    Public Function GetValueOfItem(ByVal ItemName As String, ByRef Value As UInt32) As Boolean
        Try
            Value = Me.Param(ItemName).UInt32Val

            Return True
        Catch ex As Exception
            Value = 0

            Return False
        End Try
    End Function
    Public Function GetValueOfItem(ByVal ItemName As String, ByRef Value As UInt64) As Boolean
        Try
            Value = Me.Param(ItemName).UInt64Val

            Return True
        Catch ex As Exception
            Value = 0

            Return False
        End Try
    End Function
    Public Function GetValueOfItem(ByVal ItemName As String, ByRef Value As Single) As Boolean
        Try
            Value = Me.Param(ItemName).SingleVal

            Return True
        Catch ex As Exception
            Value = 0

            Return False
        End Try
    End Function
    Public Function GetValueOfItem(ByVal ItemName As String, ByRef Value As Double) As Boolean
        Try
            Value = Me.Param(ItemName).DoubleVal

            Return True
        Catch ex As Exception
            Value = 0

            Return False
        End Try
    End Function
    Public Function GetValueOfItem(ByVal ItemName As String, ByRef Value As Decimal) As Boolean
        Try
            Value = Me.Param(ItemName).DecimalVal

            Return True
        Catch ex As Exception
            Value = 0

            Return False
        End Try
    End Function
    ''' <summary>
    ''' Nothing assigned to a DateTime is its default, DateTime.MinValue, so that is the value a
    ''' caller sees after a failed read.
    ''' </summary>
    Public Function GetValueOfItem(ByVal ItemName As String, ByRef Value As DateTime) As Boolean
        Try
            Value = Me.Param(ItemName).DateVal

            Return True
        Catch ex As Exception
            Value = Nothing

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Updates the first matching parameter in place. When the name is absent, it appends a new
    ''' parameter only if AddIfNeeded is True, and otherwise returns False with nothing changed.
    ''' </summary>
    Public Function SetValueOfItem(ByVal ItemName As String, ByVal Value As String, ByVal AddIfNeeded As Boolean) As Boolean
        Try
            Dim par As KsHttpParameter = Me.Param(ItemName)

            ' Param returns Nothing both for an absent name and for a lookup that failed, so both
            ' cases take this branch.
            If par Is Nothing Then
                If AddIfNeeded Then
                    Return Add(ItemName, Value)
                Else
                    Return False
                End If
            Else
                par.ValueString = Value

                Return True
            End If
        Catch ex As Exception

            Return False
        End Try
    End Function
    ''' <summary>
    ''' The Boolean is boxed and passed to Add(String, Object), so the new parameter is built by the
    ''' constructor. The BoolVal setter is used only when updating an existing parameter.
    ''' </summary>
    Public Function SetValueOfItem(ByVal ItemName As String, ByVal Value As Boolean, ByVal AddIfNeeded As Boolean) As Boolean
        Try
            Dim par As KsHttpParameter = Me.Param(ItemName)

            If par Is Nothing Then
                If AddIfNeeded Then
                    Return Add(ItemName, Value)
                Else
                    Return False
                End If
            Else
                par.BoolVal = Value

                Return True
            End If
        Catch ex As Exception

            Return False
        End Try
    End Function
    Public Function SetValueOfItem(ByVal ItemName As String, ByVal Value As Byte, ByVal AddIfNeeded As Boolean) As Boolean
        Try
            Dim par As KsHttpParameter = Me.Param(ItemName)

            If par Is Nothing Then
                If AddIfNeeded Then
                    Return Add(ItemName, Value)
                Else
                    Return False
                End If
            Else
                par.ByteVal = Value

                Return True
            End If
        Catch ex As Exception

            Return False
        End Try
    End Function
    Public Function SetValueOfItem(ByVal ItemName As String, ByVal Value As SByte, ByVal AddIfNeeded As Boolean) As Boolean
        Try
            Dim par As KsHttpParameter = Me.Param(ItemName)

            If par Is Nothing Then
                If AddIfNeeded Then
                    Return Add(ItemName, Value)
                Else
                    Return False
                End If
            Else
                par.SByteVal = Value

                Return True
            End If
        Catch ex As Exception

            Return False
        End Try
    End Function
    Public Function SetValueOfItem(ByVal ItemName As String, ByVal Value As Int16, ByVal AddIfNeeded As Boolean) As Boolean
        Try
            Dim par As KsHttpParameter = Me.Param(ItemName)

            If par Is Nothing Then
                If AddIfNeeded Then
                    Return Add(ItemName, Value)
                Else
                    Return False
                End If
            Else
                par.Int16Val = Value

                Return True
            End If
        Catch ex As Exception

            Return False
        End Try
    End Function
    ''' <summary>
    ''' With AddIfNeeded set, adding a name that is already present in a different case cannot
    ''' happen here, because the case-insensitive lookup finds it first and the existing parameter
    ''' is updated.
    ''' </summary>
    Public Function SetValueOfItem(ByVal ItemName As String, ByVal Value As Int32, ByVal AddIfNeeded As Boolean) As Boolean
        Try
            Dim par As KsHttpParameter = Me.Param(ItemName)

            If par Is Nothing Then
                If AddIfNeeded Then
                    Return Add(ItemName, Value)
                Else
                    Return False
                End If
            Else
                par.Int32Val = Value

                Return True
            End If
        Catch ex As Exception

            Return False
        End Try
    End Function
    Public Function SetValueOfItem(ByVal ItemName As String, ByVal Value As Int64, ByVal AddIfNeeded As Boolean) As Boolean
        Try
            Dim par As KsHttpParameter = Me.Param(ItemName)

            If par Is Nothing Then
                If AddIfNeeded Then
                    Return Add(ItemName, Value)
                Else
                    Return False
                End If
            Else
                par.Int64Val = Value

                Return True
            End If
        Catch ex As Exception

            Return False
        End Try
    End Function
    Public Function SetValueOfItem(ByVal ItemName As String, ByVal Value As UInt16, ByVal AddIfNeeded As Boolean) As Boolean
        Try
            Dim par As KsHttpParameter = Me.Param(ItemName)

            If par Is Nothing Then
                If AddIfNeeded Then
                    Return Add(ItemName, Value)
                Else
                    Return False
                End If
            Else
                par.UInt16Val = Value

                Return True
            End If
        Catch ex As Exception

            Return False
        End Try
    End Function
    Public Function SetValueOfItem(ByVal ItemName As String, ByVal Value As UInt32, ByVal AddIfNeeded As Boolean) As Boolean
        Try
            Dim par As KsHttpParameter = Me.Param(ItemName)

            If par Is Nothing Then
                If AddIfNeeded Then
                    Return Add(ItemName, Value)
                Else
                    Return False
                End If
            Else
                par.UInt32Val = Value

                Return True
            End If
        Catch ex As Exception

            Return False
        End Try
    End Function
    ''' <summary>
    ''' The UInt64 reaches Add as a boxed Object. Any conversion failure in the constructor or in
    ''' the UInt64Val setter is reported as False.
    ''' </summary>
    Public Function SetValueOfItem(ByVal ItemName As String, ByVal Value As UInt64, ByVal AddIfNeeded As Boolean) As Boolean
        Try
            Dim par As KsHttpParameter = Me.Param(ItemName)

            If par Is Nothing Then
                If AddIfNeeded Then
                    Return Add(ItemName, Value)
                Else
                    Return False
                End If
            Else
                par.UInt64Val = Value

                Return True
            End If
        Catch ex As Exception

            Return False
        End Try
    End Function
    Public Function SetValueOfItem(ByVal ItemName As String, ByVal Value As Single, ByVal AddIfNeeded As Boolean) As Boolean
        Try
            Dim par As KsHttpParameter = Me.Param(ItemName)

            If par Is Nothing Then
                If AddIfNeeded Then
                    Return Add(ItemName, Value)
                Else
                    Return False
                End If
            Else
                par.SingleVal = Value

                Return True
            End If
        Catch ex As Exception

            Return False
        End Try
    End Function
    Public Function SetValueOfItem(ByVal ItemName As String, ByVal Value As Double, ByVal AddIfNeeded As Boolean) As Boolean
        Try
            Dim par As KsHttpParameter = Me.Param(ItemName)

            If par Is Nothing Then
                If AddIfNeeded Then
                    Return Add(ItemName, Value)
                Else
                    Return False
                End If
            Else
                par.DoubleVal = Value

                Return True
            End If
        Catch ex As Exception

            Return False
        End Try
    End Function
    Public Function SetValueOfItem(ByVal ItemName As String, ByVal Value As Decimal, ByVal AddIfNeeded As Boolean) As Boolean
        Try
            Dim par As KsHttpParameter = Me.Param(ItemName)

            If par Is Nothing Then
                If AddIfNeeded Then
                    Return Add(ItemName, Value)
                Else
                    Return False
                End If
            Else
                par.DecimalVal = Value

                Return True
            End If
        Catch ex As Exception

            Return False
        End Try
    End Function
    ''' <summary>
    ''' On update, the DateVal setter handles the value. On add, the boxed DateTime goes to the
    ''' KsHttpParameter constructor, and the result of Add is returned unchanged.
    ''' </summary>
    Public Function SetValueOfItem(ByVal ItemName As String, ByVal Value As DateTime, ByVal AddIfNeeded As Boolean) As Boolean
        Try
            Dim par As KsHttpParameter = Me.Param(ItemName)

            If par Is Nothing Then
                If AddIfNeeded Then
                    Return Add(ItemName, Value)
                Else
                    Return False
                End If
            Else
                par.DateVal = Value

                Return True
            End If
        Catch ex As Exception

            Return False
        End Try
    End Function

End Class
End Namespace
