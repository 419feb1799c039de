' Stand-in for SQL Server over SQLite: the data reader.
' A column takes the .NET type of its declared column type (bit Boolean, int Int32, decimal/numeric/
' money Decimal, datetime/date DateTime, varchar/char/text String), or of the CAST(x AS type) that
' names it. A column with neither (an aggregate or an expression) reads numbers as Decimal and text
' in the date format as DateTime. NULL reads as DBNull.
Imports System.Collections

Namespace System.Data.SqlClient

    Public NotInheritable Class SqlDataReader
        Inherits DbDataReader

        Private ReadOnly cmdInner As SqliteCommand
        Private ReadOnly rdrInner As SqliteDataReader
        Private ReadOnly arrKinds() As Type
        ' The first row is read ahead, so that a column whose type only its values tell has a
        ' type before Read (DataTable.Load asks for it first).
        Private ReadOnly bolFirstRow As Boolean
        Private bolAhead As Boolean = True

        Friend Sub New(cmd As SqliteCommand, rdr As SqliteDataReader, dicCasts As Dictionary(Of String, String))
            cmdInner = cmd
            rdrInner = rdr
            ReDim arrKinds(rdr.FieldCount - 1)
            For i = 0 To rdr.FieldCount - 1
                Dim strType As String = rdr.GetDataTypeName(i).ToLowerInvariant()
                If {"integer", "real", "text", "blob", ""}.Contains(strType) Then
                    strType = ""
                    dicCasts.TryGetValue(rdr.GetName(i), strType)
                End If
                arrKinds(i) = TSql.KindOf(strType)
            Next
            bolFirstRow = rdr.Read()
        End Sub

        Public Overrides ReadOnly Property Depth As Integer
            Get
                Return 0
            End Get
        End Property

        Public Overrides ReadOnly Property FieldCount As Integer
            Get
                Return rdrInner.FieldCount
            End Get
        End Property

        Public Overrides ReadOnly Property HasRows As Boolean
            Get
                Return rdrInner.HasRows
            End Get
        End Property

        Public Overrides ReadOnly Property IsClosed As Boolean
            Get
                Return rdrInner.IsClosed
            End Get
        End Property

        Public Overrides ReadOnly Property RecordsAffected As Integer
            Get
                Return rdrInner.RecordsAffected
            End Get
        End Property

        Default Public Overloads Overrides ReadOnly Property Item(ordinal As Integer) As Object
            Get
                Return GetValue(ordinal)
            End Get
        End Property

        Default Public Overloads Overrides ReadOnly Property Item(name As String) As Object
            Get
                Return GetValue(GetOrdinal(name))
            End Get
        End Property

        Public Overrides Function Read() As Boolean
            Try
                If bolAhead Then
                    bolAhead = False
                    Return bolFirstRow
                End If
                Return rdrInner.Read()
            Catch ex As SqliteException
                Throw New SqlException(ex.Message, ex)
            End Try
        End Function

        Public Overrides Function NextResult() As Boolean
            Return rdrInner.NextResult()
        End Function

        ''' <summary>
        ''' Unlike SqlDataReader.Close, which leaves its SqlCommand usable, this stub also disposes
        ''' the command that produced the reader, so that command cannot be run again after the
        ''' reader is closed.
        ''' </summary>
        Public Overrides Sub Close()
            rdrInner.Close()
            cmdInner.Dispose()
        End Sub

        ''' <summary>
        ''' This stub always returns Nothing, while SqlDataReader.GetSchemaTable returns a DataTable
        ''' with one row of metadata per column, so code that reads the schema table gets a null
        ''' here.
        ''' </summary>
        Public Overrides Function GetSchemaTable() As DataTable
            Return Nothing
        End Function

        Public Overrides Function GetName(ordinal As Integer) As String
            Return rdrInner.GetName(ordinal)
        End Function

        Public Overrides Function GetOrdinal(name As String) As Integer
            For i = 0 To FieldCount - 1
                If String.Equals(GetName(i), name, StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Throw New IndexOutOfRangeException(name)
        End Function

        ''' <summary>
        ''' This gives the type name SQLite reports for the column, not the SQL Server type name
        ''' that SqlDataReader returns.
        ''' </summary>
        Public Overrides Function GetDataTypeName(ordinal As Integer) As String
            Return rdrInner.GetDataTypeName(ordinal)
        End Function

        Public Overrides Function GetFieldType(ordinal As Integer) As Type
            If arrKinds(ordinal) IsNot Nothing Then Return arrKinds(ordinal)
            Dim v As Object = If(bolFirstRow AndAlso Not rdrInner.IsDBNull(ordinal), GetValue(ordinal), Nothing)
            Return If(v Is Nothing, GetType(String), v.GetType())
        End Function

        Public Overrides Function IsDBNull(ordinal As Integer) As Boolean
            Return rdrInner.IsDBNull(ordinal)
        End Function

        Public Overrides Function GetValue(ordinal As Integer) As Object
            If rdrInner.IsDBNull(ordinal) Then Return DBNull.Value
            Dim v As Object = rdrInner.GetValue(ordinal)
            Dim k As Type = arrKinds(ordinal)
            If k Is Nothing Then
                If TypeOf v Is Long OrElse TypeOf v Is Double Then Return Convert.ToDecimal(v, CultureInfo.InvariantCulture)
                If TypeOf v Is String AndAlso TSql.IsDateText(CStr(v)) Then Return TSql.ParseDate(CStr(v))
                Return v
            End If
            If k Is GetType(Boolean) Then
                If TypeOf v Is String Then Return CStr(v) = "1" OrElse String.Equals(CStr(v), "true", StringComparison.OrdinalIgnoreCase)
                Return Convert.ToDouble(v, CultureInfo.InvariantCulture) <> 0
            End If
            If k Is GetType(Date) Then Return TSql.ParseDate(Convert.ToString(v, CultureInfo.InvariantCulture))
            Return Convert.ChangeType(v, k, CultureInfo.InvariantCulture)
        End Function

        Public Overrides Function GetValues(values() As Object) As Integer
            Dim n As Integer = Math.Min(values.Length, FieldCount)
            For i = 0 To n - 1
                values(i) = GetValue(i)
            Next
            Return n
        End Function

        ''' <summary>
        ''' The typed getters here convert whatever GetValue gives with VB conversions, so GetInt32
        ''' on a Decimal column succeeds, while SqlDataReader throws InvalidCastException when the
        ''' stored type does not match the getter.
        ''' </summary>
        Public Overrides Function GetBoolean(ordinal As Integer) As Boolean
            Return CBool(GetValue(ordinal))
        End Function

        Public Overrides Function GetByte(ordinal As Integer) As Byte
            Return CByte(GetValue(ordinal))
        End Function

        Public Overrides Function GetBytes(ordinal As Integer, dataOffset As Long, buffer() As Byte, bufferOffset As Integer, length As Integer) As Long
            Return rdrInner.GetBytes(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function

        ''' <summary>
        ''' SqlDataReader.GetChar throws NotSupportedException, while this stub returns the first
        ''' character of the column's text.
        ''' </summary>
        Public Overrides Function GetChar(ordinal As Integer) As Char
            Return CChar(GetString(ordinal))
        End Function

        Public Overrides Function GetChars(ordinal As Integer, dataOffset As Long, buffer() As Char, bufferOffset As Integer, length As Integer) As Long
            Return rdrInner.GetChars(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function

        Public Overrides Function GetDateTime(ordinal As Integer) As Date
            Return CDate(GetValue(ordinal))
        End Function

        Public Overrides Function GetDecimal(ordinal As Integer) As Decimal
            Return CDec(GetValue(ordinal))
        End Function

        Public Overrides Function GetDouble(ordinal As Integer) As Double
            Return CDbl(GetValue(ordinal))
        End Function

        Public Overrides Function GetFloat(ordinal As Integer) As Single
            Return CSng(GetValue(ordinal))
        End Function

        Public Overrides Function GetGuid(ordinal As Integer) As Guid
            Return Guid.Parse(GetString(ordinal))
        End Function

        Public Overrides Function GetInt16(ordinal As Integer) As Short
            Return CShort(GetValue(ordinal))
        End Function

        Public Overrides Function GetInt32(ordinal As Integer) As Integer
            Return CInt(GetValue(ordinal))
        End Function

        Public Overrides Function GetInt64(ordinal As Integer) As Long
            Return CLng(GetValue(ordinal))
        End Function

        Public Overrides Function GetString(ordinal As Integer) As String
            Return CStr(GetValue(ordinal))
        End Function

        Public Overrides Function GetEnumerator() As IEnumerator
            Return New DbEnumerator(Me)
        End Function
    End Class

End Namespace
