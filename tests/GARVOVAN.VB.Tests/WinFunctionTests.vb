Imports System.Data.SqlClient
Imports System.Data.SqlServerCe
Imports ApplicationUpdater

Public Class WinFunctionTests
    ''' <summary>Fields in column order; J_Skip uses up column 2, Other's type is not filled, Extra lies past the last column.</summary>
    Public Class Row
        Public Name As String
        Public Qty As Integer
        Public J_Skip As String = "skip"
        Public Small As Byte
        Public Ratio As Single
        Public Total As Double
        Public Active As Boolean
        Public Amount As Decimal
        Public Created As DateTime
        Public Other As Long = 42
        Public Extra As String = "keep"
    End Class

    ''' <summary>For a one-column reader: J_Skip stands at the column count, Extra lies past it.</summary>
    Public Class NameOnly
        Public Name As String
        Public J_Skip As String
        Public Extra As String = "keep"
    End Class

    Private Const CREATE_TABLE As String = "CREATE TABLE Item (Name nvarchar(20), Qty int, Skip nvarchar(5), Small tinyint, Ratio real, Total float, Active bit, Amount numeric(18,2), Created datetime, Other bigint)"
    Private Const INSERT_ROWS As String = "INSERT INTO Item VALUES ('Bolt', 7, 'x', 3, 1.5, 2.25, 1, 9.75, '2024-05-06 07:08:09', 5); INSERT INTO Item VALUES (NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL)"

    Private Shared Sub AssertRows(ByVal rowFull As Row, ByVal rowNull As Row)
        Assert.AreEqual("Bolt", rowFull.Name)
        Assert.AreEqual(7, rowFull.Qty)
        Assert.AreEqual("skip", rowFull.J_Skip)
        Assert.AreEqual(CByte(3), rowFull.Small)
        Assert.AreEqual(1.5F, rowFull.Ratio)
        Assert.AreEqual(2.25, rowFull.Total)
        Assert.IsTrue(rowFull.Active)
        Assert.AreEqual(9.75D, rowFull.Amount)
        Assert.AreEqual(New DateTime(2024, 5, 6, 7, 8, 9), rowFull.Created)
        Assert.AreEqual(42L, rowFull.Other)
        Assert.AreEqual("keep", rowFull.Extra)

        Assert.AreEqual("", rowNull.Name)
        Assert.AreEqual(0, rowNull.Qty)
        Assert.AreEqual(CByte(0), rowNull.Small)
        Assert.AreEqual(0.0F, rowNull.Ratio)
        Assert.AreEqual(0.0, rowNull.Total)
        Assert.IsFalse(rowNull.Active)
        Assert.AreEqual(0D, rowNull.Amount)
        Assert.AreEqual(New DateTime(1900, 1, 1), rowNull.Created)
    End Sub

    ''' <summary>Copies the full row and the NULL row through the overload for the reader's type, then checks them.</summary>
    Private Shared Sub ReadRows(ByVal rd As Object)
        Dim rowFull As New Row, rowNull As New Row
        Dim fn As New WinFunction
        rd.Read()
        fn.p_SetDataFromSqlCeReader(rowFull, rd)
        rd.Read()
        fn.p_SetDataFromSqlCeReader(rowNull, rd)
        rd.Close()
        AssertRows(rowFull, rowNull)
    End Sub

    ''' <summary>A J_ field at the reader's column count does not let a later field read past the last column.</summary>
    Private Shared Sub ReadNameOnly(ByVal rd As Object)
        Dim row As New NameOnly
        rd.Read()
        Call New WinFunction().p_SetDataFromSqlCeReader(row, rd)
        rd.Close()
        Assert.AreEqual("Bolt", row.Name)
        Assert.AreEqual("keep", row.Extra)
    End Sub

    <Test> Public Sub FillsFieldsFromSqlCeReaderByPosition()
        Dim strFile As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".sdf")
        Dim cn As New SqlCeConnection("Data Source=" & strFile)
        cn.Open()
        For Each strSql As String In (CREATE_TABLE & "; " & INSERT_ROWS).Split(";"c)
            Call New SqlCeCommand(strSql, cn).ExecuteNonQuery()
        Next
        ReadRows(New SqlCeCommand("SELECT * FROM Item", cn).ExecuteReader())
        ReadNameOnly(New SqlCeCommand("SELECT Name FROM Item", cn).ExecuteReader())
        cn.Close()
    End Sub

    <Test> Public Sub FillsFieldsFromSqlClientReaderByPosition()
        Dim strCatalog As String = "Updater" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Using cn As New SqlConnection("Data Source=127.0.0.1," & Environment.GetEnvironmentVariable("GARVOVAN_SQL_PORT") & ";Initial Catalog=" & strCatalog & ";User ID=sa;Password=x")
            cn.Open()
            Call New SqlCommand(CREATE_TABLE & "; " & INSERT_ROWS, cn).ExecuteNonQuery()
            ReadRows(New SqlCommand("SELECT * FROM Item", cn).ExecuteReader())
            ReadNameOnly(New SqlCommand("SELECT Name FROM Item", cn).ExecuteReader())
        End Using
    End Sub

    <Test> Public Sub BaseFormatterWritesBinaryOctalAndHex()
        Dim fmt As New WinFunction.BaseFormatter
        Assert.AreEqual("101", String.Format(fmt, "{0:B2}", 5))
        Assert.AreEqual("100", String.Format(fmt, "{0:B8}", 64))
        Assert.AreEqual("ffffffff", String.Format(fmt, "{0:B16}", -1))
        Assert.AreEqual(String.Format("{0:N2}", 1234.5), String.Format(fmt, "{0:N2}", 1234.5))
        Assert.AreEqual("7", String.Format(fmt, "{0}", 7))
        Assert.Throws(Of ArgumentException)(Sub() String.Format(fmt, "{0:B3}", 5))
    End Sub
End Class
