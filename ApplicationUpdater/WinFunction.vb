''' <summary>
''' Copies database rows into the public fields of any object by reflection, pairing the field at
''' position j of GetFields() with reader column j, for both SQL Server Compact and SQL Server
''' readers. Fields whose names start with "J_" are excluded both from that copy and from a
''' column-name list built from the same field types. A nested formatter plugs into String.Format to
''' print integers in another number base.
''' </summary>
Public Class WinFunction

  ''' <summary>
  ''' The reader must already be on a row. Columns are matched by position, not by name, so the
  ''' select's column order must follow the order in which GetFields returns the object's public
  ''' fields.
  ''' </summary>
  Public Sub p_SetDataFromSqlCeReader(ByVal objData As Object, ByVal SqlCeReader As SqlServerCe.SqlCeDataReader)
    Dim objProps() As System.Reflection.FieldInfo = objData.GetType().GetFields()

    For j As Integer = 0 To (objProps.Length - 1)
      Dim p As System.Reflection.FieldInfo = objProps(j)

      ' A "J_" field is skipped, but j still advances, so column j is skipped along with it rather
      ' than going to the next field.
      If p.Name.StartsWith("J_") = False Then
        ' Stops once the fields run past the reader's columns. For example, with five fields and
        ' three columns, fields 3 and 4 keep their current values.
        If j >= SqlCeReader.FieldCount Then Exit For
        Select Case True
          Case p.FieldType Is GetType(System.String)
            If SqlCeReader.IsDBNull(j) Then
              p.SetValue(objData, String.Empty)
            Else
              p.SetValue(objData, Convert.ToString(SqlCeReader.Item(j)))
            End If
          Case p.FieldType Is GetType(System.Int32)
            If SqlCeReader.IsDBNull(j) Then
              p.SetValue(objData, 0)
            Else
              p.SetValue(objData, Convert.ToInt32(SqlCeReader.Item(j)))
            End If
          Case p.FieldType Is GetType(System.Single)
            If SqlCeReader.IsDBNull(j) Then
              p.SetValue(objData, 0)
            Else
              p.SetValue(objData, SqlCeReader.Item(j))
            End If
          Case p.FieldType Is GetType(System.Boolean)
            If SqlCeReader.IsDBNull(j) Then
              p.SetValue(objData, False)
            Else
              p.SetValue(objData, Convert.ToBoolean(SqlCeReader.Item(j)))
            End If
          Case p.FieldType Is GetType(System.DateTime)
            If SqlCeReader.IsDBNull(j) Then
              ' A NULL date becomes 1 January 1900, parsed from the text using the current
              ' culture's date rules.
              p.SetValue(objData, Convert.ToDateTime("1/1/1900"))
            Else
              p.SetValue(objData, Convert.ToDateTime(SqlCeReader.Item(j)))
            End If
          Case p.FieldType Is GetType(System.Byte)
            If SqlCeReader.IsDBNull(j) Then
              p.SetValue(objData, CByte(0))
            Else
              p.SetValue(objData, Convert.ToByte(SqlCeReader.Item(j)))
            End If
          Case p.FieldType Is GetType(System.Decimal)
            If SqlCeReader.IsDBNull(j) Then
              p.SetValue(objData, 0D)
            Else
              p.SetValue(objData, Convert.ToDecimal(SqlCeReader.Item(j)))
            End If
          Case p.FieldType Is GetType(System.Double)
            If SqlCeReader.IsDBNull(j) Then
              p.SetValue(objData, 0)
            Else
              p.SetValue(objData, Convert.ToDouble(SqlCeReader.Item(j)))
            End If
          ' Fields of any other type, such as arrays or ArrayList, are left as they were.
          Case Else
        End Select
      End If
    Next
  End Sub

  ''' <summary>
  ''' Does the same field-by-position copy as the overload above, but for a SqlDataReader. Its null
  ''' defaults and skip rules match that overload.
  ''' </summary>
  Public Sub p_SetDataFromSqlCeReader(ByVal objData As Object, ByVal sqlReader As SqlClient.SqlDataReader)
    Dim objProps() As System.Reflection.FieldInfo = objData.GetType().GetFields()

    For j As Integer = 0 To (objProps.Length - 1)
      Dim p As System.Reflection.FieldInfo = objProps(j)
      If p.Name.StartsWith("J_") = False Then
        If j >= sqlReader.FieldCount Then Exit For
        Select Case True
          Case p.FieldType Is GetType(System.String)
            If sqlReader.IsDBNull(j) Then
              p.SetValue(objData, String.Empty)
            Else
              p.SetValue(objData, Convert.ToString(sqlReader.Item(j)))
            End If
          Case p.FieldType Is GetType(System.Int32)
            If sqlReader.IsDBNull(j) Then
              p.SetValue(objData, 0)
            Else
              p.SetValue(objData, Convert.ToInt32(sqlReader.Item(j)))
            End If
          Case p.FieldType Is GetType(System.Single)
            If sqlReader.IsDBNull(j) Then
              p.SetValue(objData, 0)
            Else
              p.SetValue(objData, sqlReader.Item(j))
            End If
          Case p.FieldType Is GetType(System.Boolean)
            If sqlReader.IsDBNull(j) Then
              p.SetValue(objData, False)
            Else
              p.SetValue(objData, Convert.ToBoolean(sqlReader.Item(j)))
            End If
          Case p.FieldType Is GetType(System.DateTime)
            If sqlReader.IsDBNull(j) Then
              p.SetValue(objData, Convert.ToDateTime("1/1/1900"))
            Else
              p.SetValue(objData, Convert.ToDateTime(sqlReader.Item(j)))
            End If
          Case p.FieldType Is GetType(System.Byte)
            If sqlReader.IsDBNull(j) Then
              p.SetValue(objData, CByte(0))
            Else
              p.SetValue(objData, Convert.ToByte(sqlReader.Item(j)))
            End If
          Case p.FieldType Is GetType(System.Decimal)
            If sqlReader.IsDBNull(j) Then
              p.SetValue(objData, 0D)
            Else
              p.SetValue(objData, Convert.ToDecimal(sqlReader.Item(j)))
            End If
          Case p.FieldType Is GetType(System.Double)
            If sqlReader.IsDBNull(j) Then
              p.SetValue(objData, 0)
            Else
              p.SetValue(objData, Convert.ToDouble(sqlReader.Item(j)))
            End If
          Case Else
        End Select
      End If
    Next
  End Sub
  ''' <summary>
  ''' Builds the column list for a SQL statement from the same public fields, leaving out "J_"
  ''' fields and fields of types not listed. The returned text always starts with a space.
  ''' </summary>
  Private Function GetFieldList(ByVal objData As Object, ByVal strStartWith As String) As String
    Dim strFieldList As String = String.Empty
    Dim objProps() As System.Reflection.FieldInfo = objData.GetType().GetFields()

    For i As Integer = 0 To (objProps.Length - 1)
      Dim p As System.Reflection.FieldInfo = objProps(i)
      If p.FieldType IsNot GetType(System.Collections.ArrayList) Then
        If p.FieldType Is GetType(System.String) OrElse
           p.FieldType Is GetType(System.Int32) OrElse
           p.FieldType Is GetType(System.Single) OrElse
           p.FieldType Is GetType(System.Boolean) OrElse
           p.FieldType Is GetType(System.DateTime) OrElse
           p.FieldType Is GetType(System.Byte) OrElse
           p.FieldType Is GetType(System.Decimal) OrElse
           p.FieldType Is GetType(System.Byte()) OrElse
           p.FieldType Is GetType(System.Double()) Then
          If p.Name.StartsWith("J_") = False Then
            If strFieldList <> String.Empty Then strFieldList += ", "
            strFieldList += p.Name
          End If
        End If
      End If
    Next
    ' A prefix is put before every name by adding it to the first name and then replacing each ",
    ' " separator. For example, fields Id and Name with prefix "t." give " t.Id, t.Name", while no
    ' prefix gives " Id, Name". With no matching fields, the result is " " followed by the prefix.
    If strStartWith = String.Empty Then
      Return " " & strFieldList
    Else
      Return " " & strStartWith & strFieldList.Replace(", ", ", " & strStartWith)
    End If
  End Function


  ''' <summary>
  ''' Serves as both the IFormatProvider and the ICustomFormatter, so an instance can be passed
  ''' straight to String.Format.
  ''' </summary>
  Public Class BaseFormatter
    Implements IFormatProvider, ICustomFormatter
    Public Function GetFormat(ByVal fFormat As Type) As Object Implements IFormatProvider.GetFormat
      ' String.Format asks for ICustomFormatter; returning Me sends every placeholder through
      ' Format below.
      If fFormat Is GetType(ICustomFormatter) Then Return Me
      Return Nothing
    End Function

    Public Function Format(ByVal fFormat As String, ByVal arg As Object, ByVal provider As IFormatProvider) As String Implements ICustomFormatter.Format
      Dim numbase As Integer
      If fFormat Is Nothing Then
        If TypeOf arg Is IFormattable Then
          Return DirectCast(arg, IFormattable).ToString(fFormat, provider)
        Else
          Return arg.ToString()
        End If
      Else
        ' Formats without a leading "B", and a missing format, go to the value's own
        ' IFormattable.ToString or plain ToString.
        If fFormat.StartsWith("B") = False Then
          If TypeOf arg Is IFormattable Then
            Return DirectCast(arg, IFormattable).ToString(fFormat, provider)
          Else
            Return arg.ToString()
          End If
        Else
          ' Trim removes "B" from both ends, leaving the base digits. For example, "{0:B2}" with
          ' 10 gives "2", and the result is "1010".
          fFormat = fFormat.Trim("B"c)
          numbase = Convert.ToInt32(fFormat)
          ' The value must convert to Integer. Convert.ToString accepts only bases 2, 8, 10 and
          ' 16, so "B16" with 255 gives "ff", while "B3" throws.
          Return Convert.ToString(CType(arg, Integer), numbase)
        End If
      End If
    End Function

  End Class

End Class
