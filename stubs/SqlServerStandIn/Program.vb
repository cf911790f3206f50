' Stand-in for Microsoft SQL Server (not the real thing): a TDS front on 127.0.0.1 that runs the client's
' T-SQL, rewritten, on PostgreSQL. Settings: STANDIN_PORT (1433), STANDIN_PG_HOST (127.0.0.1), STANDIN_PG_PORT (5432).
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Public Module Program

    Public Function Ustawienie(nazwa As String, domyslna As String) As String
        Dim v = Environment.GetEnvironmentVariable(nazwa)
        Return If(String.IsNullOrEmpty(v), domyslna, v)
    End Function

    Public Sub Main()
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance)
        Dim port = CInt(Ustawienie("STANDIN_PORT", "1433"))
        Dim nasluch As New TcpListener(IPAddress.Loopback, port)
        nasluch.Start()
        Console.WriteLine("SqlServerStandIn: 127.0.0.1:" & port & " -> PostgreSQL " &
                          Ustawienie("STANDIN_PG_HOST", "127.0.0.1") & ":" & Ustawienie("STANDIN_PG_PORT", "5432"))
        Do
            Dim klient = nasluch.AcceptTcpClient()
            klient.NoDelay = True
            Dim watek As New Thread(AddressOf New Sesja(klient).Obsluz) With {.IsBackground = True}
            watek.Start()
        Loop
    End Sub

End Module
