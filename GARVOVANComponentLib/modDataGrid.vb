' Shared helpers for the grid and tree pop-ups. FillSchemaOnly returns a query's columns without
' rows. ShowMainForm creates a form by its type name and opens it as an MDI child.
' AutoSizeDataGridColumns widens each column of a bound grid to fit its header and the text of the
' rows on screen.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Data

Module modDataGrid

    ''' <summary>
    ''' EmptyWhenLoad's first load: runs cmd with every "SELECT" rewritten, matched
    ''' case-sensitively, as "SELECT TOP 0", so "SELECT ID, Description FROM T" gives the columns and
    ''' no rows. The command then gets its own text back, so the next click rewrites the original
    ''' again.
    ''' </summary>
    Friend Function FillSchemaOnly(ByVal cmd As SqlClient.SqlCommand) As DataTable
        Dim strCommandText As String = cmd.CommandText
        Dim dt As New DataTable
        cmd.CommandText = strCommandText.Replace("SELECT", "SELECT TOP 0")
        Dim adp As New SqlClient.SqlDataAdapter(cmd)
        adp.Fill(dt)
        cmd.CommandText = strCommandText
        Return dt
    End Function

    ''' <summary>
    ''' Go To Main of the grid and tree pop-ups: opens the form whose full type name is
    ''' m_strMainForm as an MDI child of m_objParentForm.
    ''' </summary>
    Friend Sub ShowMainForm(ByVal m_strMainForm As String, ByVal m_objParentForm As Form)
        Dim aFieldInfo() As Reflection.FieldInfo
        Dim asmblyDll As System.Reflection.Assembly
        Dim objFormName As Object
        Dim strAsmblyName As String
        Dim intIdx As Integer
        Try
            ' The assembly name is the text before the first dot, so "Sales.frmOrders" loads
            ' assembly "Sales".
            strAsmblyName = m_strMainForm.Split(CChar("."))(0)
            asmblyDll = System.Reflection.Assembly.Load(strAsmblyName)
            ' If no such type exists, CreateInstance returns Nothing, and the next line throws.
            objFormName = asmblyDll.CreateInstance(m_strMainForm)
            aFieldInfo = objFormName.GetType.GetFields()
            For intIdx = 0 To aFieldInfo.Length - 1
                ' Only a public field with this exact name gets the full type name; a form without
                ' one is opened anyway.
                If aFieldInfo(intIdx).Name = "strFormAssemblyName" Then
                    aFieldInfo(intIdx).SetValue(objFormName, m_strMainForm)
                    Exit For
                End If
            Next intIdx
            ' MdiParent and Show are reached by late binding, because the instance is typed
            ' Object.
            objFormName.MdiParent = m_objParentForm
            objFormName.Show()
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Sub AutoSizeDataGridColumns( _
            ByVal dgData As DataGrid, _
            ByVal strMappingName As String, _
            ByVal intPadding As Integer)
        Dim ex1 As New Exception("DataGrid must be databound")
        Dim ex2 As New Exception("DataSource must be DataSet or DataTable")
        Dim ex3 As New Exception("Invalid tablename in the DataSet")
        Dim dc As DataColumn
        Dim dr As DataRow
        Dim ds As DataSet = New DataSet
        Dim dt As DataTable
        Dim grCurrent As Graphics = Nothing
        Dim iRows As Integer
        Dim intWidth As Single
        Dim ts As New DataGridTableStyle
        ts.MappingName = strMappingName
        ' A style with this mapping name is added only if none exists; the lookups below then use
        ' whichever style is stored under that name.
        If Not dgData.TableStyles.Contains(ts.MappingName) Then
            dgData.TableStyles.Add(ts)
        End If
        Dim sizef As SizeF
        If dgData.DataSource Is Nothing Then Throw ex1
        If TypeOf (dgData.DataSource) Is DataSet Then
            ds = CType(dgData.DataSource, DataSet)
            ' For a DataSet, DataMember names the table to measure.
            dt = ds.Tables(dgData.DataMember)
        ElseIf TypeOf (dgData.DataSource) Is DataTable Then
            dt = CType(dgData.DataSource, DataTable)
        Else
            Throw ex2
        End If
        ' A table with no rows leaves the column widths unchanged.
        If dt.Rows.Count > 0 Then
            Try
                dgData.BeginInit()
                dr = dt.Rows(0)
                grCurrent = dgData.CreateGraphics()
                ' The padding is the width of intPadding "M" characters; for example, 2 adds the
                ' width of "MM" to every column.
                sizef = grCurrent.MeasureString(New String("M", intPadding), dgData.Font)
                intWidth = sizef.Width
                For Each dc In dt.Columns
                    Try
                        ' Column styles are looked up by the column's ordinal, so a style with
                        ' fewer column styles than the table has columns raises ex3. The outer
                        ' Catch then shows ex3 in a message box.
                        sizef = grCurrent.MeasureString(dgData.TableStyles(ts.MappingName).GridColumnStyles(dc.Ordinal).HeaderText, dgData.Font)
                        dgData.TableStyles(ts.MappingName).GridColumnStyles(dc.Ordinal).Width = (sizef.Width + intWidth)
                    Catch ex As ArgumentOutOfRangeException
                        Throw ex3
                    End Try
                Next
                ' Only rows 0 to VisibleRowCount - 2 are measured; for example, a count of 10
                ' measures rows 0 to 8.
                For iRows = 0 To dgData.VisibleRowCount - 2
                    For Each dc In dt.Columns
                        dr = dt.Rows(iRows)
                        sizef = grCurrent.MeasureString(dr.Item(dc.Ordinal).ToString, dgData.Font)
                        ' Math.Max means a column only ever grows, so it is never narrower than
                        ' its header.
                        dgData.TableStyles(ts.MappingName).GridColumnStyles(dc.Ordinal).Width = CInt(Math.Max(sizef.Width + intWidth, dgData.TableStyles(ts.MappingName).GridColumnStyles(dc.Ordinal).Width))
                    Next
                Next
            Catch ex As Exception
                MsgBox(ex.ToString)
            Finally
                ' EndInit pairs with the BeginInit above and runs even after an error.
                dgData.EndInit()
                grCurrent.Dispose()
            End Try
        End If
    End Sub

End Module
