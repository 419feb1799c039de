Imports System.Text.RegularExpressions

''' <summary>
''' Groups the rows of a DataTable in memory.
''' </summary>
Public Class DataSetHelper

    ''' <summary>
    ''' A new table named strTableName with one row for each value of the strGroupBy columns, in
    ''' their order, over the rows of dtSource that strRowFilter keeps. strFieldList names the
    ''' columns of the new table: a plain column takes the group's value, "SUM(column) Alias" the
    ''' group's total.
    ''' </summary>
    Public Function SelectGroupByInto(ByVal strTableName As String, ByVal dtSource As DataTable, ByVal strFieldList As String,
                                      Optional ByVal strRowFilter As String = "", Optional ByVal strGroupBy As String = "") As DataTable
        Dim dtResult As New DataTable(strTableName)
        Dim lstSums As New List(Of String())
        For Each strField In strFieldList.Split(","c)
            Dim m As Match = Regex.Match(strField.Trim(), "^SUM\s*\(\s*(\w+)\s*\)\s+(?:AS\s+)?(\w+)$", RegexOptions.IgnoreCase)
            If m.Success Then
                dtResult.Columns.Add(m.Groups(2).Value, GetType(Decimal))
                lstSums.Add({m.Groups(1).Value, m.Groups(2).Value})
            Else
                dtResult.Columns.Add(strField.Trim(), dtSource.Columns(strField.Trim()).DataType)
            End If
        Next

        Dim arrGroupBy() As String = strGroupBy.Split(","c).Select(Function(s) s.Trim()).Where(Function(s) s <> "").ToArray()
        Dim dicGroups As New Dictionary(Of String, DataRow)
        For Each drSource As DataRow In dtSource.Select(strRowFilter, strGroupBy)
            Dim strKey As String = String.Join(ChrW(0), arrGroupBy.Select(Function(s) drSource(s).ToString()))
            Dim drGroup As DataRow = Nothing
            If Not dicGroups.TryGetValue(strKey, drGroup) Then
                drGroup = dtResult.NewRow()
                For Each dc As DataColumn In dtResult.Columns
                    drGroup(dc) = If(lstSums.Any(Function(a) a(1) = dc.ColumnName), CObj(0D), drSource(dc.ColumnName))
                Next
                dtResult.Rows.Add(drGroup)
                dicGroups.Add(strKey, drGroup)
            End If
            For Each arrSum In lstSums
                If Not IsDBNull(drSource(arrSum(0))) Then drGroup(arrSum(1)) = CDec(drGroup(arrSum(1))) + CDec(drSource(arrSum(0)))
            Next
        Next
        Return dtResult
    End Function

End Class
