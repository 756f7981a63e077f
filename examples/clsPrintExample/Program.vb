' Loads a sample restaurant order into the SQL Server stand-in, prints its kitchen order ticket and its kitchen
' coupon through clsPrint as a POS application does, then shows the spool files the printing program would print.
' Usage: clsPrintExample.exe [connection string]
Module Program
    Function Main(args As String()) As Integer
        Dim con = If(args.Length > 0, args(0), "Data Source=127.0.0.1,1433;Initial Catalog=posbackoffice;User ID=sa;Password=x")
        Using db As New SqlClient.SqlConnection(con), cmd As New SqlClient.SqlCommand(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SampleData.sql")), db)
            db.Open()
            cmd.ExecuteNonQuery()
        End Using

        ' KOT number and memo on the KOT, table and memo on the coupon, coupon grouped by counter; KOT and coupon on.
        Dim posOptions = "<Options><OptID2377>57</OptID2377><OptID725>57</OptID725><OptID946>57</OptID946><OptID2361>57</OptID2361><OptID727>262</OptID727></Options>"
        Dim voucherOptions = "<Options><OptID472>57</OptID472><OptID466>57</OptID466></Options>"
        Dim spool = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Spool") & Path.DirectorySeparatorChar
        If Directory.Exists(spool) Then Directory.Delete(spool, True)
        Directory.CreateDirectory(spool)
        Printing.ServerLocation = spool
        Printing.MainDateDisplayFormat = "dd/MM/yyyy"
        Printing.MainTimeDisplayFormat = "HH:mm"

        Dim printer As New Printing
        printer.SetVariables(con, "POS1", posOptions, voucherOptions)
        If Not printer.PrintKOT(501.0001, con, "POS1", posOptions, voucherOptions, 1, 1, 1, 1, 1) Then Return 1
        Dim coupon = printer.PrintKOTCoupon(501.0001, con, "POS1", posOptions, voucherOptions, 1, "dd/MM/yyyy", "HH:mm")
        printer.MakePrintingFile("Kitchen", coupon, "GrillPrinter", 501, "C")

        Dim files = Directory.GetFiles(spool, "*.txt", SearchOption.AllDirectories).OrderBy(Function(f) f).ToArray()
        For Each f In files
            Console.WriteLine("----- " & f.Substring(spool.Length))
            Console.WriteLine(Regex.Replace(File.ReadAllText(f), ChrW(27) & "\|\d*[a-z]?[A-Z]", ""))   ' printer commands left out
        Next
        Return If(files.Length = 2, 0, 1)
    End Function
End Module
