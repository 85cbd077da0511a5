Imports MySql.Data.MySqlClient

''' <summary>
''' Holds the MySQL plumbing: it loads connection settings from the registry, probes both databases
''' with them, and runs queries through the connection string held in PEG_Conn. The query helpers
''' first swap the [DEM_DB] and [PEG_DB] placeholders for the backtick-quoted names of the databases
''' in DEM_Conn and PEG_Conn. Because of this, one connection can reach tables in both databases.
''' Each helper opens its own connection from PEG_Conn's string. They all share one module-level
''' adapter and overwrite its command on every call.
''' </summary>
Module Project_Functions

    ''' <summary>
    ''' Shared by RETURN_TABLE and the other helpers below, so each call replaces the command left
    ''' by the previous one.
    ''' </summary>
    Private ReadOnly SQL_Adapter As New MySqlDataAdapter

#Region "Sub - Functions"

    Public Function SQL_Server_Settings_Load() As List(Of String)

        ' Seven slots: host, port, user, password, PEG database, DEM database and cloud flag. The
        ' flag defaults to "False". If reading the registry throws, the slots filled before the
        ' failure keep their values and the rest keep these defaults.
        Dim Table As New List(Of String)(New String() {"", "", "", "", "", "", "False"})

        Dim SQL_Reg_Path As String = Reg_Path & "\SQL Server"

        Try

            ' Every value goes through Fr_Decrypt_me with its own slot index, except "User" and
            ' the cloud flag, which are stored as read.
            Table.Item(0) = Fr_Decrypt_me(My.Computer.Registry.GetValue(SQL_Reg_Path, "Host", "").ToString, 0)
            Table.Item(1) = Fr_Decrypt_me(My.Computer.Registry.GetValue(SQL_Reg_Path, "Port", "").ToString, 1)
            Table.Item(2) = My.Computer.Registry.GetValue(SQL_Reg_Path, "User", "").ToString
            Table.Item(3) = Fr_Decrypt_me(My.Computer.Registry.GetValue(SQL_Reg_Path, "Password", "").ToString, 3)
            Table.Item(4) = Fr_Decrypt_me(My.Computer.Registry.GetValue(SQL_Reg_Path, "DataBase_Peg", "").ToString, 4)
            Table.Item(5) = Fr_Decrypt_me(My.Computer.Registry.GetValue(SQL_Reg_Path, "DataBase_Dem", "").ToString, 5)
            Table.Item(6) = My.Computer.Registry.GetValue(SQL_Reg_Path, "DataBase_Peg_Is_Cloud", "").ToString

        Catch ex As Exception
        End Try

        Return Table

    End Function ' * Load Back-Up Office Settings

    Public Function Check_SQL_Server_Connection(ByVal DB_Settings As List(Of String)) As List(Of String)

        ' Slot 0 gets the PEG connection string and slot 1 the DEM string, each only after its
        ' probe succeeds. Slot 2 becomes "True" only when both probes pass. Slot 3 becomes "True"
        ' when table p07 is absent.
        Dim Table As New List(Of String)(New String() {"", "", "False", "False"})

        Dim SQL_Adapter_Def As New MySqlDataAdapter

        Dim DB1_Connection_Txt As String = "DB1: Connection OK"
        Dim DB2_Connection_Txt As String = "DB2: Connection OK"

        Try

            Try

                Dim PEG As String = "User Id=" & DB_Settings.Item(2) & " ;Password=" & DB_Settings.Item(3) & "; Host=" & DB_Settings.Item(0) & "; Port=" & DB_Settings.Item(1) & "; Database=" & DB_Settings.Item(4) & "; Persist Security Info=True; Character Set=utf8;"
                Using PEG_Connection As New MySqlConnection(PEG)
                    PEG_Connection.Open()

                    ' If this probe throws, for example because a0 is missing, the catch below
                    ' replaces the OK text with the exception message, and slot 0 stays empty.
                    SQL_Adapter_Def.SelectCommand = New MySqlCommand("SELECT nr01 FROM a00 LIMIT 1", PEG_Connection)
                    SQL_Adapter_Def.SelectCommand.ExecuteScalar()

                    Table.Item(0) = PEG

                    SQL_Adapter_Def.SelectCommand = New MySqlCommand("SHOW TABLES LIKE 'p07'", PEG_Connection)
                    Dim Temp_Res As Object = SQL_Adapter_Def.SelectCommand.ExecuteScalar

                    ' SHOW TABLES LIKE returns no row when the table does not exist, so
                    ' ExecuteScalar gives Nothing and the slot becomes "True".
                    Table.Item(3) = If(Temp_Res Is Nothing, "True", "False")
                End Using

            Catch ex As Exception
                DB1_Connection_Txt = ex.Message
            End Try

            Try

                Dim DEM As String = "User Id=" & DB_Settings.Item(2) & " ;Password=" & DB_Settings.Item(3) & "; Host=" & DB_Settings.Item(0) & "; Port=" & DB_Settings.Item(1) & "; Database=" & DB_Settings.Item(5) & "; Persist Security Info=True; Character Set=utf8;"
                Using DEM_Connection As New MySqlConnection(DEM)

                    Dim Query As String = ""

                    ' The probe table depends on APP_NAME.
                    Select Case APP_NAME
                        Case "ERP Manager", "Syndromes Automation", "B2B Connector"
                            Query = "SELECT cur_ver FROM a0_ver WHERE nr01 = 1"
                        Case "Serial Number Generator"
                            Query = "SELECT nr01 FROM m0_apografh LIMIT 1"
                    End Select

                    DEM_Connection.Open()
                    SQL_Adapter_Def.SelectCommand = New MySqlCommand(Query, DEM_Connection)
                    SQL_Adapter_Def.SelectCommand.ExecuteScalar()

                    Table.Item(1) = DEM
                End Using

            Catch ex As Exception
                DB2_Connection_Txt = ex.Message
            End Try

            ' A text still equals its OK value only when no exception occurred in its block.
            Table.Item(2) = If(DB1_Connection_Txt = "DB1: Connection OK" And DB2_Connection_Txt = "DB2: Connection OK", "True", "False")

        Catch ex As Exception
        End Try

        Return Table

    End Function ' * Check SQL Server Connection

#End Region

#Region "Database Record Functions"

    Public Function RETURN_TABLE(ByVal Query As String, ByVal Return_Table_Name As String) As DataTable

        ' For example, if DEM_Conn.Database is dem1, "[DEM_DB].x" becomes "`dem1`.x". The query
        ' still runs on a PEG connection.
        Query = Replace(Query, "[DEM_DB]", "`" & DEM_Conn.Database & "`")
        Query = Replace(Query, "[PEG_DB]", "`" & PEG_Conn.Database & "`")

        Dim TMP_Table As New DataTable With {.TableName = Return_Table_Name}

        Dim PEG_Connection As New MySqlConnection(PEG_Conn.ConnectionString)

        SQL_Adapter.SelectCommand = New MySqlCommand(Query, PEG_Connection)
        ' Fill opens the closed connection itself and closes it again after loading the rows.
        SQL_Adapter.Fill(TMP_Table)

        Return TMP_Table

    End Function

    Public Function RETURN_SINGLE_VALUE_LONG(ByVal Query As String) As Long

        Query = Replace(Query, "[DEM_DB]", "`" & DEM_Conn.Database & "`")
        Query = Replace(Query, "[PEG_DB]", "`" & PEG_Conn.Database & "`")

        Using PEG_Connection As New MySqlConnection(PEG_Conn.ConnectionString)
            PEG_Connection.Open()

            SQL_Adapter.SelectCommand = New MySqlCommand(Query, PEG_Connection)
            Dim SQL_Ret_Value As Object = SQL_Adapter.SelectCommand.ExecuteScalar()

            PEG_Connection.Close()

            ' Returns -1 for no row or a NULL, such as MAX over an empty table, so a stored -1 and
            ' a missing value look the same.
            Return If(SQL_Ret_Value Is Nothing OrElse IsDBNull(SQL_Ret_Value), -1, CLng(SQL_Ret_Value))
        End Using

    End Function

    ''' <summary>
    ''' Has no catch, so failures reach the caller, unlike DATABASE_DELETE.
    ''' </summary>
    Public Sub DATABASE_UPDATE(ByVal Query As String)

        Query = Replace(Query, "[DEM_DB]", "`" & DEM_Conn.Database & "`")
        Query = Replace(Query, "[PEG_DB]", "`" & PEG_Conn.Database & "`")

        Using PEG_Connection As New MySqlConnection(PEG_Conn.ConnectionString)
            PEG_Connection.Open()

            SQL_Adapter.UpdateCommand = New MySqlCommand(Query, PEG_Connection)
            SQL_Adapter.UpdateCommand.ExecuteNonQuery()

            PEG_Connection.Close()
        End Using

    End Sub

    Public Sub DATABASE_DELETE(ByVal Query As String)

        Query = Replace(Query, "[DEM_DB]", "`" & DEM_Conn.Database & "`")
        Query = Replace(Query, "[PEG_DB]", "`" & PEG_Conn.Database & "`")

        Try

            Using PEG_Connection As New MySqlConnection(PEG_Conn.ConnectionString)
                PEG_Connection.Open()

                SQL_Adapter.DeleteCommand = New MySqlCommand(Query, PEG_Connection)
                SQL_Adapter.DeleteCommand.ExecuteNonQuery()

                PEG_Connection.Close()
            End Using

        Catch ex As Exception
            ' The exception is shown in a message box and swallowed, so the caller cannot tell
            ' that the delete failed.
            MsgBox("Σφάλμα κατά την εκτέλεση MySQL [Delete] Query." & vbNewLine & vbNewLine & "Σφάλμα: " & ex.Message, vbExclamation, "Μήνημα Σφάλματος")
        End Try

    End Sub

#End Region

End Module
