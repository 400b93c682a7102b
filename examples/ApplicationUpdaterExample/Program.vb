Imports System.Data.SqlServerCe
Imports ApplicationUpdater

' Makes a small table through the SQL Server Compact stand-in, reads each row into an object
' through p_SetDataFromSqlCeReader, prints the fields, then prints a number in bases 2 and 16.
' Usage: mono ApplicationUpdaterExample.exe [file.sdf] [number]
Module Program
    Public Class Version
        Public Module_ As String
        Public Major As Integer
        Public Released As DateTime
        Public Mandatory As Boolean
    End Class

    Sub Main(ByVal args() As String)
        Dim strFile As String = If(args.Length > 0, args(0), IO.Path.Combine(IO.Path.GetTempPath(), "updater-example.sdf"))
        Dim intNumber As Integer = If(args.Length > 1, CInt(args(1)), 2024)
        If IO.File.Exists(strFile) Then IO.File.Delete(strFile)

        Dim cn As New SqlCeConnection("Data Source=" & strFile)
        cn.Open()
        Call New SqlCeCommand("CREATE TABLE Version (Module nvarchar(30), Major int, Released datetime, Mandatory bit)", cn).ExecuteNonQuery()
        Call New SqlCeCommand("INSERT INTO Version VALUES ('Sales', 3, '2024-05-06 00:00:00', 1)", cn).ExecuteNonQuery()
        Call New SqlCeCommand("INSERT INTO Version VALUES ('Stock', 7, NULL, NULL)", cn).ExecuteNonQuery()

        Dim fn As New WinFunction
        Dim rd As SqlCeDataReader = New SqlCeCommand("SELECT * FROM Version", cn).ExecuteReader()
        While rd.Read()
            Dim v As New Version
            fn.p_SetDataFromSqlCeReader(v, rd)
            Console.WriteLine(v.Module_ & " v" & v.Major & " released " & v.Released.ToString("yyyy-MM-dd") & " mandatory " & v.Mandatory)
        End While
        rd.Close()
        cn.Close()

        Dim fmt As New WinFunction.BaseFormatter
        Console.WriteLine(String.Format(fmt, "{0} in base 2: {0:B2}, in base 16: {0:B16}", intNumber))
    End Sub
End Module
