Namespace FENRIZALib

    ''' <summary>
    ''' Null-safe conversions. Nothing, DBNull and text that does not convert give the type's
    ''' empty value (0, False, Date.MinValue, "") instead of an exception.
    ''' </summary>
    Public Module Conversion

        Public Const cZERO As Decimal = 0D

        Private Function IsNullValue(o As Object) As Boolean
            Return o Is Nothing OrElse TypeOf o Is DBNull
        End Function

        Public Function CIntFromObj(o As Object) As Integer
            If IsNullValue(o) Then Return 0
            If TypeOf o Is Boolean Then Return If(CBool(o), 1, 0)
            Try
                Return CInt(o)
            Catch
                Return 0
            End Try
        End Function

        Public Function CLngFromObj(o As Object) As Long
            If IsNullValue(o) Then Return 0
            Try
                Return CLng(o)
            Catch
                Return 0
            End Try
        End Function

        Public Function CDecFromObj(o As Object) As Decimal
            If IsNullValue(o) Then Return 0D
            Try
                Return CDec(o)
            Catch
                Return 0D
            End Try
        End Function

        Public Function CDateFromObj(o As Object) As Date
            If IsNullValue(o) Then Return Date.MinValue
            Try
                Return CDate(o)
            Catch
                Return Date.MinValue
            End Try
        End Function

        ''' <summary>
        ''' True for a True Boolean, a non-zero number, and the texts "true", "yes", "on" or a
        ''' non-zero number (case and surrounding blanks ignored). Everything else is False.
        ''' </summary>
        Public Function CBoolFromObj(o As Object) As Boolean
            If IsNullValue(o) Then Return False
            If TypeOf o Is Boolean Then Return CBool(o)
            If TypeOf o Is String OrElse TypeOf o Is Char Then
                Dim s As String = o.ToString.Trim.ToLower
                Select Case s
                    Case "true", "yes", "on"
                        Return True
                End Select
                Dim d As Decimal
                If Decimal.TryParse(s, Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, d) Then Return d <> 0D
                Return False
            End If
            Try
                Return CDec(o) <> 0D
            Catch
                Return False
            End Try
        End Function

        Public Function CStrFromObj(o As Object) As String
            If IsNullValue(o) Then Return ""
            Return o.ToString
        End Function

        Public Function StringFromObject(o As Object) As String
            Return CStrFromObj(o)
        End Function

        ''' <summary>
        ''' Converts a value (usually text) to the type t. Nothing, DBNull and blank text give the
        ''' type's empty value. Text that does not convert throws.
        ''' </summary>
        Public Function FilterDBNull(t As Type, value As Object) As Object
            Dim lbBlank As Boolean = IsNullValue(value) OrElse (TypeOf value Is String AndAlso CStr(value).Trim = "")
            If t Is GetType(String) Then
                If IsNullValue(value) Then Return ""
                Return value.ToString
            End If
            If lbBlank Then
                If t.IsValueType Then Return Activator.CreateInstance(t)
                Return Nothing
            End If
            If t Is GetType(Boolean) Then Return CBoolFromObj(value)
            Return Convert.ChangeType(value, t, Globalization.CultureInfo.CurrentCulture)
        End Function

        ''' <summary>The given day in the month of d; a day past the month's end gives its last day.</summary>
        Public Function GetDayOfMonth(d As Date, day As Integer) As Date
            Dim liDay As Integer = Math.Max(1, Math.Min(day, Date.DaysInMonth(d.Year, d.Month)))
            Return New Date(d.Year, d.Month, liDay)
        End Function

        ''' <summary>
        ''' Converts a query field value to the type its FieldType names (String, int, decimal,
        ''' date …). A value that does not convert is kept as given.
        ''' </summary>
        Public Function StringToTypedObject(TypeName As String, value As Object) As Object
            If IsNullValue(value) Then Return value
            Try
                Select Case ConvertStringToDBType(TypeName)
                    Case DbType.Int32
                        Return CInt(value)
                    Case DbType.Int64
                        Return CLng(value)
                    Case DbType.Int16
                        Return CShort(value)
                    Case DbType.Decimal, DbType.Currency
                        Return CDec(value)
                    Case DbType.Double
                        Return CDbl(value)
                    Case DbType.Boolean
                        Return CBoolFromObj(value)
                    Case DbType.DateTime, DbType.Date
                        Return CDate(value)
                    Case Else
                        Return value.ToString
                End Select
            Catch
                Return value
            End Try
        End Function

        Public Function ConvertStringToDBType(TypeName As String) As DbType
            Select Case StringUtils.GetString(TypeName).Trim.ToLower
                Case "int", "integer", "int32", "system.int32"
                    Return DbType.Int32
                Case "bigint", "long", "int64", "system.int64"
                    Return DbType.Int64
                Case "smallint", "short", "int16", "system.int16"
                    Return DbType.Int16
                Case "decimal", "numeric", "system.decimal"
                    Return DbType.Decimal
                Case "money", "currency"
                    Return DbType.Currency
                Case "float", "double", "real", "system.double"
                    Return DbType.Double
                Case "bit", "bool", "boolean", "system.boolean"
                    Return DbType.Boolean
                Case "datetime", "system.datetime"
                    Return DbType.DateTime
                Case "date"
                    Return DbType.Date
                Case "nvarchar", "nchar", "ntext"
                    Return DbType.String
                Case Else
                    Return DbType.AnsiString
            End Select
        End Function

        Public Function ReadFully(s As Stream) As Byte()
            Using ms As New MemoryStream()
                s.CopyTo(ms)
                Return ms.ToArray()
            End Using
        End Function

    End Module

End Namespace
