' Stand-in for SQL Server: a TDS 7.4 listener on 127.0.0.1 that keeps each database as an
' SQLite file. Command line: port dataFolder login password.
Imports System.Net.Sockets

Module Program
  Function Main(args As String()) As Integer
    If args.Length <> 4 Then
      Console.Error.WriteLine("usage: SqlServerStub port dataFolder login password")
      Return 1
    End If
    Engine.Init(args(1))
    Engine.Login = args(2) : Engine.Password = args(3)
    Dim listener As New TcpListener(Net.IPAddress.Loopback, CInt(args(0)))
    listener.Start()
    Console.WriteLine("SQL Server stand-in on 127.0.0.1:" & args(0) & ", data in " & Engine.DataDir)
    Do
      Dim client = listener.AcceptTcpClient()
      Dim th As New Threading.Thread(Sub() Call New Engine().Session(client))
      th.IsBackground = True
      th.Start()
    Loop
  End Function
End Module
