' The caller's part: open a connection under a key, then ask a DAL class for a branch's name
' and a customer's details.  Usage: dotnet run --project example -- <branch id> <customer id>
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONO.DAL_CustInfo

Module Program
    Sub Main(args As String())
        Dim strKey = "example"
        Dim objCon As New DAComCon()
        objCon.FuncCreateConnection(strKey, objCon.FuncGetConnString())
        Try
            Dim objDAL As New clsDAL_CustomerMaster()
            Dim strBranch = objDAL.Fn_sSelBrName(strKey, args(0))
            Console.WriteLine("Branch " & args(0) & ": " & If(strBranch(0) = "-1", strBranch(1), "not found"))
            Console.WriteLine("Customer " & args(1) & ": " & objDAL.FuncCUS_sSelCusDetl(strKey, args(0), args(1)))
        Finally
            objCon.FuncCloseConnection(strKey)
        End Try
    End Sub
End Module
