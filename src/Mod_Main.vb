''' <summary>
''' Runs one command-line command and returns the exit code: 1 when the command is unknown or the
''' connection check fails, otherwise 0. The cipher commands print Fr_Encrypt_Me or Fr_Decrypt_me
''' output, and "settings" writes connection values to the registry under Reg_Path. The query
''' commands load those settings and check them, and only after a passing check assign the two
''' shared connection fields before calling a query helper.
''' </summary>
Module Mod_Main

    Public Const APP_NAME As String = "Syndromes Automation"
    Public ReadOnly Reg_Path As String = "HKEY_CURRENT_USER\Software\" & APP_NAME

    Public PEG_Conn As MySqlConnection
    Public DEM_Conn As MySqlConnection

#Region "Start"

    Public Function Main(ByVal Args As String()) As Integer

        ' An empty argument list becomes "", which falls through to the usage branch.
        Dim Command As String = If(Args.Length > 0, Args(0), "")

        Select Case Command
            Case "encrypt"
                ' Arguments are read by position without count checks, so a missing TEXT or ROTOR,
                ' or a ROTOR that CLng cannot convert, throws instead of returning 1.
                Console.WriteLine(Fr_Encrypt_Me(Args(1), CLng(Args(2))))
            Case "decrypt"
                Console.WriteLine(Fr_Decrypt_me(Args(1), CLng(Args(2))))
            Case "settings"
                Dim SQL_Reg_Path As String = Reg_Path & "\SQL Server"
                ' Every value except User goes through Fr_Encrypt_Me, each with its own rotor (0,
                ' 1, 3, 4, 5).
                My.Computer.Registry.SetValue(SQL_Reg_Path, "Host", Fr_Encrypt_Me(Args(1), 0))
                My.Computer.Registry.SetValue(SQL_Reg_Path, "Port", Fr_Encrypt_Me(Args(2), 1))
                My.Computer.Registry.SetValue(SQL_Reg_Path, "User", Args(3))
                My.Computer.Registry.SetValue(SQL_Reg_Path, "Password", Fr_Encrypt_Me(Args(4), 3))
                My.Computer.Registry.SetValue(SQL_Reg_Path, "DataBase_Peg", Fr_Encrypt_Me(Args(5), 4))
                My.Computer.Registry.SetValue(SQL_Reg_Path, "DataBase_Dem", Fr_Encrypt_Me(Args(6), 5))
            Case "check", "table", "value", "update", "delete"
                Dim Connection As List(Of String) = Check_SQL_Server_Connection(SQL_Server_Settings_Load())
                ' The status line prints for "check" and for any failed check, so a failing query
                ' command still shows why it exits with 1.
                If Command = "check" Or Connection.Item(2) <> "True" Then Console.WriteLine("Connection OK: " & Connection.Item(2) & ", p07: " & Connection.Item(3))
                If Connection.Item(2) <> "True" Then Return 1
                PEG_Conn = New MySqlConnection(Connection.Item(0))
                DEM_Conn = New MySqlConnection(Connection.Item(1))
                Select Case Command
                    Case "table"
                        For Each Row As DataRow In RETURN_TABLE(Args(1), "Table").Rows
                            Console.WriteLine(String.Join(vbTab, Row.ItemArray))
                        Next
                    Case "value"
                        Console.WriteLine(RETURN_SINGLE_VALUE_LONG(Args(1)))
                    Case "update"
                        DATABASE_UPDATE(Args(1))
                    Case "delete"
                        DATABASE_DELETE(Args(1))
                End Select
            Case Else
                Console.WriteLine("Usage: SyndromesAutomation.exe encrypt|decrypt TEXT ROTOR | settings HOST PORT USER PASSWORD PEG_DATABASE DEM_DATABASE | check | table|value|update|delete QUERY")
                Return 1
        End Select

        Return 0

    End Function ' * Run One Command

#End Region

End Module
