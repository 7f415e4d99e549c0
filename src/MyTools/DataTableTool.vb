' Combines two DataTables into one result table in several ways. The two Join overloads copy both
' inputs into a scratch DataSet and link them with a DataRelation built from the key columns'
' names. They then concatenate each parent row's cells with each related child row's cells, and
' the six-argument overload can also keep unmatched rows from either side. MergeDataTable and
' myJoinMethod instead match rows by comparing key values and build string-typed columns, with
' myJoinMethod using DataSetToArrayList to gather the left key values before scanning the right
' table. The class has no fields, so no state is kept between calls.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Collections
Namespace MyTools
Public Class DataTableTool

    ''' <summary>
    ''' Inner join: each First row is paired with every Second row whose key columns equal its own,
    ''' and First rows with no match are dropped. FJC and SJC supply only column names; they must
    ''' have the same length and pairwise matching data types, as DataRelation requires.
    ''' </summary>
    Public Function Join(ByVal First As DataTable, ByVal Second As DataTable, ByVal FJC() As DataColumn, ByVal SJC() As DataColumn) As DataTable
        Dim RtDt As New DataTable("Join")
        ' A DataTable can belong to only one DataSet, so copies are added rather than the caller's
        ' tables, and disposing the DataSet leaves the inputs untouched.
        Using ds As New DataSet
            With ds.Tables
                .AddRange(New DataTable() {First.Copy, Second.Copy})
            End With
            Dim FDc(0 To FJC.Length - 1) As DataColumn
            For Idx As Integer = 0 To FDc.Length - 1
                FDc(Idx) = ds.Tables(0).Columns(FJC(Idx).ColumnName)
            Next
            Dim SDc(0 To SJC.Length - 1) As DataColumn
            For Idx As Integer = 0 To SDc.Length - 1
                SDc(Idx) = ds.Tables(1).Columns(SJC(Idx).ColumnName)
            Next
            ' createConstraints is False, so no unique constraint is put on First's key columns;
            ' duplicate keys on either side are allowed and yield one output row per matching
            ' pair.
            Dim dr As New DataRelation(String.Empty, FDc, SDc, False)
            ds.Relations.Add(dr)
            For Idx As Integer = 0 To First.Columns.Count - 1
                RtDt.Columns.Add(First.Columns(Idx).ColumnName, First.Columns(Idx).DataType)
            Next
            For Idx As Integer = 0 To Second.Columns.Count - 1
                If RtDt.Columns.Contains(Second.Columns(Idx).ColumnName) = False Then
                    RtDt.Columns.Add(Second.Columns(Idx).ColumnName, Second.Columns(Idx).DataType)
                Else
                    ' A clashing name gets a single "_Second" suffix, e.g. Id in both tables gives
                    ' Id and Id_Second. Column order stays First's columns then Second's, which
                    ' matches the concatenated cell arrays below.
                    RtDt.Columns.Add(Second.Columns(Idx).ColumnName & "_Second", Second.Columns(Idx).DataType)
                End If
            Next
            ' BeginLoadData suspends notifications, index maintenance and constraints while rows
            ' are loaded; EndLoadData restores them.
            RtDt.BeginLoadData()
            For Each MainDr As DataRow In ds.Tables(0).Rows
                Dim ChildDrs As DataRow() = MainDr.GetChildRows(dr)
                If ChildDrs IsNot Nothing AndAlso ChildDrs.Length > 0 Then
                    Dim MainCells As Object() = MainDr.ItemArray
                    For Each ChildDr As DataRow In ChildDrs
                        Dim ChildCells As Object() = ChildDr.ItemArray
                        Dim ColumnsArray(0 To MainCells.Length + ChildCells.Length - 1) As Object
                        Array.Copy(MainCells, 0, ColumnsArray, 0, MainCells.Length)
                        Array.Copy(ChildCells, 0, ColumnsArray, MainCells.Length, ChildCells.Length)
                        ' RtDt has no primary key, so LoadDataRow appends a new row each time, and
                        ' True marks it as accepted (Unchanged).
                        RtDt.LoadDataRow(ColumnsArray, True)
                    Next
                End If
            Next
            RtDt.EndLoadData()
        End Using
        Return RtDt
    End Function

    ''' <summary>
    ''' Left join on one key column compared as text: every dt1 row appears once, followed by the
    ''' non-key columns of a matching dt2 row, or empty cells when none matches. All result columns
    ''' are String, because Columns.Add with only a name creates string columns. If KeyColName is
    ''' not found in a table, its key index stays 0 and that table's first column is used.
    ''' </summary>
    Public Function MergeDataTable(dt1 As DataTable, dt2 As DataTable, ByVal KeyColName As String) As DataTable

        Dim longi As Integer = 0
        Dim longj As Integer = 0
        Dim longd2 As Integer = 0
        Dim dt1KeycolIdx As Integer = 0
        Dim dt2KeycolIdx As Integer = 0

        Dim TBL1 As New DataTable

        TBL1.TableName = dt1.TableName

        For longi = 0 To dt1.Columns.Count - 1

            If dt1.Columns(longi).ColumnName = KeyColName Then
                dt1KeycolIdx = longi
            End If
            TBL1.Columns.Add(dt1.Columns(longi).ColumnName)
        Next


        For longj = 0 To dt2.Columns.Count - 1

            If dt2.Columns(longj).ColumnName = KeyColName Then
                dt2KeycolIdx = longj
            Else

                TBL1.Columns.Add(dt2.Columns(longj).ColumnName)
            End If

        Next


        ' Rows are created up front so the loop below can address them by index; result row i
        ' corresponds to dt1 row i.
        For longi = 0 To dt1.Rows.Count - 1
            Dim DR As DataRow = TBL1.NewRow
            TBL1.Rows.Add(DR)
        Next


        For longi = 0 To dt1.Rows.Count - 1
            Dim dt2RowIdx As Integer = -1

            For longj = 0 To dt1.Columns.Count - 1

                TBL1.Rows(longi).Item(longj) = dt1.Rows(longi).Item(longj).ToString

            Next


            ' The scan does not stop at a match, so with duplicate keys in dt2 the last matching
            ' row wins.
            For longd2 = 0 To dt2.Rows.Count - 1
                If dt1.Rows(longi).Item(dt1KeycolIdx).ToString = dt2.Rows(longd2).Item(dt2KeycolIdx).ToString Then
                    dt2RowIdx = longd2
                End If
            Next

            If dt2RowIdx <> -1 Then


                ' The earlier For loop leaves longj at dt1.Columns.Count, so dt2 values fill the
                ' columns after dt1's. Example: dt1 has 3 columns and dt2 has Key, A, B with the
                ' key at index 0; A goes to column 3 and B to column 4.
                For longd2 = 0 To dt2.Columns.Count - 1
                    If longd2 <> dt2KeycolIdx Then
                        TBL1.Rows(longi).Item(longj) = dt2.Rows(dt2RowIdx).Item(longd2).ToString
                        longj = longj + 1
                    End If
                Next

            End If
        Next

        Return TBL1
    End Function

    ''' <summary>
    ''' Same pairing as the public Join, plus optional outer sides: includeLeftJoin keeps unmatched
    ''' left rows, includeRightJoin adds unmatched right rows, and both together give a full outer
    ''' join.
    ''' </summary>
    Private Function Join(ByVal left As DataTable, ByVal right As DataTable, _
      ByVal leftCols() As DataColumn, ByVal rightCols() As DataColumn, _
      ByVal includeLeftJoin As Boolean, ByVal includeRightJoin As Boolean) As DataTable

        Dim result As New DataTable("JoinResult")

        Using ds As New DataSet
            'Clone the left and right data tables into the dataset
            With ds.Tables
                .AddRange(New DataTable() {left.Copy, right.Copy})
            End With

            'Define the relationship
            'Create an array of the left data column for the relationship - this allows composite key values
            Dim leftDc(0 To leftCols.Length - 1) As DataColumn
            For i As Integer = 0 To leftCols.Length - 1
                leftDc(i) = ds.Tables(0).Columns(leftCols(i).ColumnName)
            Next

            'Create an array of the right data column
            Dim rightDc(0 To rightCols.Length - 1) As DataColumn
            For i As Integer = 0 To rightCols.Length - 1
                rightDc(i) = ds.Tables(1).Columns(rightCols(i).ColumnName)
            Next

            'Build the columns for the resulting table
            For i As Integer = 0 To left.Columns.Count - 1
                result.Columns.Add(left.Columns(i).ColumnName, _
                  left.Columns(i).DataType)
            Next
            For i As Integer = 0 To right.Columns.Count - 1
                Dim colName As String = right.Columns(i).ColumnName
                'Prevent duplicate column names - we will append _2 while the column exists
                While result.Columns.Contains(colName)
                    colName = colName & "_2"
                End While
                result.Columns.Add(colName, _
                  right.Columns(i).DataType)
            Next

            'Build the relationship
            Dim dr As New DataRelation("rLeft", leftDc, rightDc, False)
            ds.Relations.Add(dr)
            result.BeginLoadData()


            'In this first step we are going to find all the matching records with the left data table being the parent record
            For Each leftDr As DataRow In ds.Tables(0).Rows
                'Find all the matching rows
                Dim rightDrs As DataRow() = leftDr.GetChildRows(dr)
                If rightDrs IsNot Nothing AndAlso rightDrs.Length > 0 Then
                    'Handle the case when there are matching rows
                    Dim leftCells As Object() = leftDr.ItemArray
                    For Each rightDr As DataRow In rightDrs
                        'Create a combined cell array to create the result row
                        Dim rightCells As Object() = rightDr.ItemArray
                        Dim ColumnsArray(0 To leftCells.Length + rightCells.Length - 1) As Object
                        Array.Copy(leftCells, 0, ColumnsArray, 0, leftCells.Length)
                        Array.Copy(rightCells, 0, ColumnsArray, leftCells.Length, rightCells.Length)
                        'Load the new row
                        result.LoadDataRow(ColumnsArray, True)
                    Next
                Else
                    If includeLeftJoin Then
                        'Handle the case when there are no matching join records. Left records will be populated
                        Dim leftCells As Object() = leftDr.ItemArray
                        ' The array holds only the left cells, so the right-side columns of this
                        ' row are left at their default value.
                        Dim columnsArray(0 To leftCells.Length - 1) As Object
                        Array.Copy(leftCells, 0, columnsArray, 0, leftCells.Length)
                        result.LoadDataRow(columnsArray, True)
                    End If
                End If
            Next
            'At this point, the only records missing are those inthe right table
            If includeRightJoin Then
                'Define the relationship back to the parent
                Dim drRight As New DataRelation("rRight", rightDc, leftDc, False)
                ds.Relations.Add(drRight)
                For Each rightDr As DataRow In ds.Tables(1).Rows
                    Dim leftDrs As DataRow() = rightDr.GetChildRows(drRight)
                    If leftDrs Is Nothing OrElse leftDrs.Length = 0 Then
                        Dim rightCells As Object() = rightDr.ItemArray
                        Dim columnsArray(0 To result.Columns.Count - 1) As Object
                        ' Right cells go at the end of a full-width array; with 3 left and 2 right
                        ' columns they land at positions 3 and 4, and the Nothing entries in front
                        ' leave the left columns at their default.
                        Array.Copy(rightCells, 0, columnsArray, columnsArray.Length - rightCells.Length, rightCells.Length)
                        result.LoadDataRow(columnsArray, True)
                    End If
                Next
            End If
            result.EndLoadData()
        End Using

        Return result
    End Function

    ''' <summary>
    ''' Returns the values of one column in row order, DBNull cells included; ColumnIndex must be a
    ''' valid ordinal in dataTable.
    ''' </summary>
    Public Function DataSetToArrayList(ByVal ColumnIndex As Integer, ByVal dataTable As DataTable) As ArrayList


        Dim values As New ArrayList
        Dim DR As DataRow
        For Each DR In dataTable.Rows
            values.Add(DR.Item(ColumnIndex))
        Next

        Return values
    End Function


    ''' <summary>
    ''' Full outer join on one key column: each left row is kept, right rows whose key matches a
    ''' left key fill that row's right-side columns, and unmatched right rows are appended with
    ''' their key in the left key column. Columns are String and values are stored as text; a right
    ''' column whose name already exists on the left overwrites that column's value.
    ''' </summary>
    Public Function myJoinMethod(ByVal LeftTable As DataTable, ByVal RightTable As DataTable, ByVal LeftPrimaryColumn As String, ByVal RightPrimaryColumn As String) As DataTable

        'This function Join two given Datatables
        '======================================

        Dim strDSExpression As String

        Dim matchedRowIdx As Integer
        Dim newRowIdx As Integer
        Dim infToTransfer(), infSToTransfer() As DataColumn
        Dim ljDs As New DataSet()


        ljDs.Tables.Add(" ")


        Dim leftKeys As ArrayList, dtjoin As DataTable, drR() As DataRow, drJ As DataRow, dtColRs As DataColumn
        dtjoin = ljDs.Tables(0)

        ReDim infToTransfer(LeftTable.Columns.Count - 1) '  'gets number of columns in the dataset table
        LeftTable.Columns.CopyTo(infToTransfer, 0)

        For Each dc As DataColumn In infToTransfer

            If Not dtjoin.Columns.Contains(dc.ToString) Then
                dtjoin.Columns.Add(dc.ToString)
            End If
        Next dc

        ReDim infSToTransfer(RightTable.Columns.Count - 1) '  'gets number of columns in the dataset table
        RightTable.Columns.CopyTo(infSToTransfer, 0)

        For Each dc As DataColumn In infSToTransfer

            If Not dtjoin.Columns.Contains(dc.ToString) Then
                If dc.ToString <> RightPrimaryColumn Then
                    dtjoin.Columns.Add(dc.ToString)
                End If
            End If
        Next dc


        For Each dr As DataRow In LeftTable.Rows
            ' ImportRow copies values by column name, so left values land in their string columns
            ' while right-only columns stay empty.
            dtjoin.ImportRow(dr)
        Next


        leftKeys = DataSetToArrayList(LeftTable.Columns(LeftPrimaryColumn).Ordinal, LeftTable)


        For Each dr As DataRow In RightTable.Rows

            ' ArrayList.Contains compares boxed values with Object.Equals, so both key columns
            ' must hold the same .NET type; a boxed Integer 5 does not equal a boxed Long 5, and
            ' such a row takes the unmatched path.
            If leftKeys.Contains(dr(RightPrimaryColumn)) Then

                ' The filter compares the string key column with the key text; single quotes are
                ' doubled so a value containing ' stays a valid literal.
                strDSExpression = "[" & dtjoin.Columns(LeftPrimaryColumn).ColumnName & "]='" & dr(RightPrimaryColumn).ToString.Replace("'", "''") & "'"
                drR = dtjoin.Select(strDSExpression)
                ' Only the first selected row is updated, so when several left rows share a key
                ' the others get no right-side values; a later right row with the same key
                ' overwrites an earlier one.
                matchedRowIdx = dtjoin.Rows.IndexOf(drR(0))

                For Each dtColRs In RightTable.Columns

                    If dtColRs.ColumnName <> RightPrimaryColumn Then

                        dtjoin.Rows(matchedRowIdx).Item(dtColRs.ColumnName.ToString.Trim) = dr(dtColRs.ColumnName.ToString.Trim).ToString

                    End If
                Next

            Else

                ' Rows.Count taken before Add is the index the new row will receive.
                newRowIdx = dtjoin.Rows.Count
                drJ = dtjoin.NewRow
                ' The right row's key goes to the left key column.
                drJ(LeftPrimaryColumn) = dr(RightPrimaryColumn).ToString
                dtjoin.Rows.Add(drJ)


                For Each dtColRs In RightTable.Columns
                    If dtColRs.ColumnName <> RightPrimaryColumn Then

                        dtjoin.Rows(newRowIdx).Item(dtColRs.ColumnName.ToString.Trim) = dr(dtColRs.ColumnName.ToString.Trim).ToString

                    End If
                Next


            End If

        Next

        Return dtjoin


    End Function



End Class
End Namespace
