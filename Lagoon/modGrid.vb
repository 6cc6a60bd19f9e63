Option Explicit On 

Imports System.Windows.Forms
Imports System.Drawing.Graphics

Module modGrid


    ''' <summary>
    ''' Widens each visible column in the table style named strMappingName to fit its header and the
    ''' values of the rows on screen. It returns without changes when the grid has no data source,
    ''' the source is neither a DataSet nor a DataTable, no table is found, or the table has no rows.
    ''' </summary>
    Public Sub AutoSizeDataGridColumns(ByVal dgData As DataGrid, ByVal strMappingName As String, ByVal intPadding As Integer)
        'This function automatically sizes each column has to take into account both the header and the data in the column.

        Dim fHeaderWidth As Single = 0
        Dim dtCurrentRow As DataRow
        Dim dtTable As DataTable
        Dim gr As Drawing.Graphics
        Dim fColumnWidth As Single = 0
        Dim i As Integer = 0
        Dim fColumnPaddingWidth As Single = 0

        If dgData.DataSource Is Nothing Then Return
        Dim ts As New DataGridTableStyle

        Try
            ts.MappingName = strMappingName
            If Not dgData.TableStyles.Contains(ts.MappingName) Then
                dgData.TableStyles.Add(ts)
            End If

            If TypeOf dgData.DataSource Is DataSet Then
                ' For a DataSet, DataMember chooses which table is measured.
                dtTable = CType(dgData.DataSource, DataSet).Tables(dgData.DataMember)
            ElseIf TypeOf dgData.DataSource Is DataTable Then
                dtTable = CType(dgData.DataSource, DataTable)
            Else
                Return
            End If

        Catch ex As Exception
            If Err.Number Then ErrHandler(Err.Number, "DataSource must be DataTable", _
            System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
        End Try

        If dtTable Is Nothing OrElse dtTable.Rows.Count = 0 Then Return

        Try
            dgData.BeginInit()

            dtCurrentRow = dtTable.Rows.Item(0)

            gr = dgData.CreateGraphics


            ' With intPadding = 2, the padding is the measured width of "MM" in the grid font, and
            ' it is added to every column.
            fColumnPaddingWidth = gr.MeasureString(New String("M"c, intPadding), dgData.Font).Width

            ts = dgData.TableStyles.Item(ts.MappingName) 'Get a reference to the tablestyle in the grid, the one we added does not have columnstyles added yet.

            For Each dgColumn As DataGridColumnStyle In ts.GridColumnStyles
                ' Columns with zero width stay at zero.
                If dgColumn.Width <> 0 Then
                    Try
                        fHeaderWidth = gr.MeasureString(dgColumn.HeaderText, dgData.Font).Width
                        ' The header width replaces the earlier width, so a column can shrink
                        ' here. The row pass below only widens.
                        dgColumn.Width = CInt(fHeaderWidth + fColumnPaddingWidth)
                    Catch ex As ArgumentOutOfRangeException
                        If Err.Number Then ErrHandler(Err.Number, "Invalid Column", System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
                    End Try
                End If
            Next

            'Go through each row and test each column's width against the current column width
            For i = 0 To dgData.VisibleRowCount - 2
                dtCurrentRow = dtTable.Rows.Item(i)
                For Each dgColumn As DataGridColumnStyle In ts.GridColumnStyles
                    If dgColumn.Width <> 0 Then
                        fHeaderWidth = gr.MeasureString(dtCurrentRow(dgColumn.MappingName).ToString, dgData.Font).Width
                        ' A value measuring 80 with padding 20 against a width of 90 gives 100.
                        dgColumn.Width = CInt(Math.Max(fHeaderWidth + fColumnPaddingWidth, CType(dgColumn.Width, Single)))
                    End If
                Next
            Next

        Catch ex As Exception
            If Err.Number Then ErrHandler(Err.Number, Err.Description, System.Reflection.MethodInfo.GetCurrentMethod.Name.ToString)
        Finally
            ' EndInit pairs with BeginInit even when measuring fails, and the Graphics from
            ' CreateGraphics is released.
            dgData.EndInit()
            If Not gr Is Nothing Then gr.Dispose()
        End Try
    End Sub
End Module
